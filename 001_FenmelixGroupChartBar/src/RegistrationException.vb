''' <summary>
''' Signals a failed trial or registration check raised by clsLock.
''' </summary>
Public Class RegistrationException
	Inherits ApplicationException

	Public Sub New(ByVal message As String)
		MyBase.New(message)
	End Sub

End Class

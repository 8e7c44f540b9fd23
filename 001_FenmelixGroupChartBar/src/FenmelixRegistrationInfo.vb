''' <summary>
''' Holds a user name and registration code and checks whether the code matches the name. The code
''' must be non-null and exactly TotalDigits long. The name has its spaces removed and A to Z
''' lowered, is padded once with FillString if it is shorter than TotalDigits minus UselessDigits,
''' then cut to that length. Each kept character's code minus Offset contributes its last decimal
''' digit. Order is a comma list of one-based digit positions or "?"; the expected string takes
''' digits by those positions and is compared with the code's characters at the same places, with
''' "?" places ignored. Registered repeats this check on every read.
''' </summary>
Public Class FenmelixRegistrationInfo

	Private m_sUsername As String
	Private m_iDigits As Integer
	Private m_sCode As String
	Private m_iUselessDigits As Integer
	Private m_iOffset As Integer
	Private m_sOrder As String
	Private m_sFillString As String

	Public Sub New()
	End Sub

	Public Sub New(ByVal Offset As Integer, ByVal TotalDigits As Integer, ByVal UselessDigits As Integer, ByVal Order As String, ByVal FillString As String)
		m_iOffset = Offset
		m_iDigits = TotalDigits
		m_iUselessDigits = UselessDigits
		m_sFillString = FillString
		m_sOrder = Order
	End Sub

	Public Property Username() As String
		Get
			Return m_sUsername
		End Get
		Set(ByVal Value As String)
			m_sUsername = Value
		End Set
	End Property

	Public ReadOnly Property Registered() As Boolean
		Get
			Return CheckRegistration()
		End Get
	End Property

	Public Property RegCode() As String
		Get
			Return m_sCode
		End Get
		Set(ByVal Value As String)
			m_sCode = Value
		End Set
	End Property

	Private Function CheckRegistration() As Boolean
		Dim i, iUseful As Integer
		Dim c As Char
		Dim sExpected, sGiven As String
		Dim sOrder(), sDigits() As String
		Dim sName As String

		If m_sCode Is Nothing Then
			Return False
		ElseIf m_sCode.Length <> m_iDigits Then
			Return False
		Else
			Dim iCode As Integer

			For i = 0 To m_sUsername.Length - 1
				c = CChar(m_sUsername.Substring(i, 1))
				If c <> " " Then
					If Asc(c) > 64 AndAlso Asc(c) < 91 Then
						sName &= Chr(Asc(c) + 32)
					Else
						sName &= c
					End If
				End If
			Next

			iUseful = m_iDigits - m_iUselessDigits
			If sName.Length < iUseful Then sName &= m_sFillString
			sName = sName.Substring(0, iUseful)

			ReDim sDigits(iUseful - 1)
			For i = 0 To iUseful - 1
				iCode = Asc(sName.Substring(i, 1)) - m_iOffset
				sDigits(i) = iCode.ToString().Substring(iCode.ToString().Length - 1, 1)
			Next

			sOrder = m_sOrder.Split(","c)

			For i = 0 To sOrder.GetUpperBound(0)
				If sOrder(i) = "?" Then
					sExpected &= "?"
				Else
					sExpected &= sDigits(CInt(CDbl(sOrder(i)) - 1))
				End If
			Next

			For i = 0 To sOrder.GetUpperBound(0)
				If sOrder(i) = "?" Then
					sGiven &= "?"
				Else
					sGiven &= m_sCode.Substring(i, 1)
				End If
			Next

			Return sExpected = sGiven
		End If
	End Function

End Class

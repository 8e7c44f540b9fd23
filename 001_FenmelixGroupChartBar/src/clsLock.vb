' Tracks a trial period by keeping encrypted first-run and last-run timestamps in two current-user
' registry keys. The constructor checks and updates them each time a clsLock is created, and
' UsedDays counts the days between the two timestamps.
Imports Microsoft.Win32

Public Class clsLock

	Private m_sSoftwareCode As String
	Private m_sSoftwareName As String
	Private m_bLocked As String = CStr(True)
	Private sKey As String
	Private KeyLastRun As RegistryKey
	Private sKeyFirstRun As String
	Private KeyFirstRun As RegistryKey
	Private sFirstRunString As String
	Private sLastRunString As String

	Public Sub New(ByVal SoftwareName As String, ByVal SoftwareCode As String)
		m_sSoftwareCode = SoftwareCode
		m_sSoftwareName = SoftwareName
		sFirstRunString = Crypto.EncryptString("FirstRun" & m_sSoftwareCode)
		sLastRunString = Crypto.EncryptString("LastRun" & m_sSoftwareCode)
		sKey = "Software\Classes\Software\Microsoft\Windows\CurrentVersion\"
		KeyLastRun = Registry.CurrentUser.CreateSubKey(sKey)
		sKeyFirstRun = "Identities\{E125C281-A491-4334-86C6-1F129166342O}\Software\Microsoft\Windows\CurrentVersion"
		KeyFirstRun = Registry.CurrentUser.CreateSubKey(sKeyFirstRun)

		' A missing first-run value together with an existing last-run value, or the reverse,
		' throws; if both are missing, this is treated as the first run and both are written.
		If KeyFirstRun.GetValue(sFirstRunString) = "" Then
			If KeyLastRun.GetValue(sLastRunString) <> "" Then
				Throw New RegistrationException("An attempt was made to tamper with the trial version registry information.")
			End If
			WriteFirstRun()
			WriteCurrentDate()
		Else
			If KeyLastRun.GetValue(sLastRunString) <> "" Then
				Dim LastRun As DateTime = GetLastRunDate()
				' A stored last run later than now throws, so the date cannot move backwards;
				' otherwise the last run is moved to now.
				If DateTime.Compare(LastRun, Now) > 0 Then
					Throw New RegistrationException("The computer clock was set back.")
				End If
				WriteCurrentDate()
			Else
				Throw New RegistrationException("An attempt was made to tamper with the trial version registry information.")
			End If
		End If
	End Sub

	Public ReadOnly Property LastRunDate() As DateTime
		Get
			Return GetLastRunDate()
		End Get
	End Property

	Public ReadOnly Property UsedDays() As Integer
		Get
			' DateDiff by day counts calendar days crossed, so a first run on the 1st at 23:00 and
			' a last run on the 2nd at 01:00 give 1.
			Return CInt(DateDiff(DateInterval.Day, FirstRunDate, LastRunDate))
		End Get
	End Property

	Private Sub WriteCurrentDate()
		KeyLastRun.SetValue(sLastRunString, Crypto.EncryptString(Now.ToString()))
	End Sub

	Private Sub WriteFirstRun()
		KeyFirstRun.SetValue(sFirstRunString, Crypto.EncryptString(Now.ToString()))
	End Sub

	Public ReadOnly Property FirstRunDate() As DateTime
		Get
			Return CDate(Crypto.DecryptString(CStr(KeyFirstRun.GetValue(sFirstRunString))))
		End Get
	End Property

	Private Function GetLastRunDate() As DateTime
		If KeyLastRun.GetValue(sLastRunString) <> "" Then
			' If no last-run value is stored, the function returns the default DateTime.
			GetLastRunDate = CDate(Crypto.DecryptString(CStr(KeyLastRun.GetValue(sLastRunString))))
		End If
	End Function

	Public Property isLocked() As Boolean
		Get
			' The flag is stored as the text "True" or "False" and converted back to a Boolean on
			' each read.
			Return CBool(m_bLocked)
		End Get
		Set(ByVal Value As Boolean)
			m_bLocked = CStr(Value)
		End Set
	End Property

End Class

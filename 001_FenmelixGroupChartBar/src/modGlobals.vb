Imports Microsoft.Win32

''' <summary>
''' The plug-in's globals: its name, version, folder and registry key, the trial and registration
''' parameters, and the database that the host has open for the current user.
''' </summary>
Public Module modGlobals

	Public Const cAppName As String = "Group ChartBar"
	Public ReadOnly cAppVersion As String = GetType(modGlobals).Assembly.GetName().Version.ToString()
	' The folder of the plug-in assembly, where the user's manual ships.
	Public ReadOnly cAppPath As String = IO.Path.GetDirectoryName(GetType(modGlobals).Assembly.Location)
	Public Const cAppKey As String = "Software\Fenmelix\Group ChartBar"
	Public Const cSoftwareCode As String = "GCB05"
	Public Const cTrialDays As Integer = 30
	Public ExpReg As New FenmelixRegistrationInfo(37, 10, 2, "4,?,1,7,3,?,8,2,6,5", "fenmelixchartbar")
	Public Key As RegistryKey

	' The host keeps the open database's path and the logged-on user under this current-user key.
	Public Const cHostKey As String = "HKEY_CURRENT_USER\Software\Act\Session"
	Public sDatabasePath As String = ""
	Public sCurrentUserName As String = ""

	''' <summary>
	''' Reads the open database's path and the user name from the host's registry key; both are
	''' empty while the host has none.
	''' </summary>
	Public Sub Initialize_DBData()
		sDatabasePath = CStr(Registry.GetValue(cHostKey, "DatabasePath", ""))
		sCurrentUserName = CStr(Registry.GetValue(cHostKey, "UserName", ""))
	End Sub

	''' <summary>
	''' The folder separator that a path uses: "/" where it has one, else "\".
	''' </summary>
	Public Function GetFolderSeparator(ByVal Path As String) As String
		If Path.IndexOf("/") > -1 Then Return "/"
		Return "\"
	End Function

End Module

Imports Act.Framework
Imports Act.Framework.ComponentModel
Imports Act.Framework.Groups
Imports Fenmelix.Group_ChartBar
Imports Fenmelix.Group_ChartBar.CustomComponent
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Joins a GroupChartBar to a group list as the host does: the database path and user name in the
''' host's registry key, a logged-on database, the bar on a form, the group list connected. Every
''' dialog that opens is closed and its text kept. Dispose removes what the plug-in and the host
''' wrote to the registry.
''' </summary>
Public NotInheritable Class BarHost
	Implements IDisposable

	Public ReadOnly Form As New Form With {.ClientSize = New Size(300, 300)}
	Public ReadOnly Bar As New GroupChartBar With {.Bounds = New Rectangle(10, 10, 30, 200), .Minimum = -50}
	Public ReadOnly Framework As New ActFramework
	Public ReadOnly DialogTexts As New List(Of String)
	Private ReadOnly DatabasePath As String = IO.Path.GetTempFileName()
	Private WithEvents Closer As New Timer With {.Interval = 50}

	Public Sub New(ByVal Database As String, ByVal FieldName As String, Optional ByVal Monitor As Boolean = False, Optional ByVal Prepare As Action = Nothing)
		CleanRegistry()
		If Prepare IsNot Nothing Then Prepare()
		IO.File.WriteAllText(DatabasePath, Database)
		Registry.SetValue(cHostKey, "DatabasePath", DatabasePath)
		Registry.SetValue(cHostKey, "UserName", "Ann Tester")
		Framework.LogOn(DatabasePath, "Ann Tester")
		Bar.DoNotMonitorField = Not Monitor
		Bar.GroupFieldDescriptor = Framework.GetGroupField(FieldName)
		Bar.GroupListComponent = New GroupListComponent
		Form.Controls.Add(Bar)
		Closer.Start()
		Form.Show()
		Bar.GroupListComponent.Connect(Framework)
		Pump(5)
	End Sub

	Public ReadOnly Property Manager() As CurrencyManager
		Get
			Return CType(Form.BindingContext(Framework.Groups), CurrencyManager)
		End Get
	End Property

	Public Sub Pump(ByVal Times As Integer)
		For i As Integer = 1 To Times
			Application.DoEvents()
			Threading.Thread.Sleep(20)
		Next
	End Sub

	Private Sub Closer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Closer.Tick
		For Each Open As Form In Application.OpenForms
			If Open IsNot Form Then
				DialogTexts.Add(String.Join("|", Open.Controls.Cast(Of Control).Select(Function(C) C.Text)))
				OnDialog(Open)
				Exit For
			End If
		Next
	End Sub

	''' <summary>What is done with a dialog that opens; by default it is closed.</summary>
	Public OnDialog As Action(Of Form) = Sub(F) F.Close()

	' The trial's registry values, named the way clsLock names them.
	Public Shared ReadOnly FirstRunKey As String = "Identities\{E125C281-A491-4334-86C6-1F129166342O}\Software\Microsoft\Windows\CurrentVersion"
	Public Shared ReadOnly LastRunKey As String = "Software\Classes\Software\Microsoft\Windows\CurrentVersion\"
	Public Shared ReadOnly FirstRunName As String = Crypto.EncryptString("FirstRun" & cSoftwareCode)
	Public Shared ReadOnly LastRunName As String = Crypto.EncryptString("LastRun" & cSoftwareCode)

	Public Shared Sub WriteTrialDates(ByVal FirstRun As Date, ByVal LastRun As Date)
		If FirstRun <> Nothing Then Registry.CurrentUser.CreateSubKey(FirstRunKey).SetValue(FirstRunName, Crypto.EncryptString(FirstRun.ToString()))
		If LastRun <> Nothing Then Registry.CurrentUser.CreateSubKey(LastRunKey).SetValue(LastRunName, Crypto.EncryptString(LastRun.ToString()))
	End Sub

	Public Shared Sub CleanRegistry()
		Registry.CurrentUser.CreateSubKey(FirstRunKey).DeleteValue(FirstRunName, False)
		Registry.CurrentUser.CreateSubKey(LastRunKey).DeleteValue(LastRunName, False)
		Registry.CurrentUser.DeleteSubKeyTree("Software\Act\Session", False)
		Registry.CurrentUser.DeleteSubKeyTree(cAppKey, False)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Closer.Dispose()
		Form.Dispose()
		IO.File.Delete(DatabasePath)
		CleanRegistry()
	End Sub

End Class

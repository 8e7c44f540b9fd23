Imports Act.Framework
Imports Act.Framework.ComponentModel
Imports Act.Framework.Groups
Imports Fenmelix.Group_ChartBar
Imports Fenmelix.Group_ChartBar.CustomComponent
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Joins a GroupChartBar to a group list as the host does: the database path and user name in the
''' host's registry key, a logged-on database, the bar on a form, the group list connected. Dispose
''' removes what the plug-in and the host wrote to the registry.
''' </summary>
Public NotInheritable Class BarHost
	Implements IDisposable

	Public ReadOnly Form As New Form With {.ClientSize = New Size(300, 300)}
	Public ReadOnly Bar As New GroupChartBar With {.Bounds = New Rectangle(10, 10, 30, 200), .Minimum = -50}
	Public ReadOnly Framework As New ActFramework
	Public ReadOnly Dialogs As New DialogCloser
	Private ReadOnly DatabasePath As String = IO.Path.GetTempFileName()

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
		Form.Show()
		Bar.GroupListComponent.Connect(Framework)
		Pump(5)
	End Sub

	Public ReadOnly Property Manager() As CurrencyManager
		Get
			Return CType(Form.BindingContext(Framework.Groups), CurrencyManager)
		End Get
	End Property

	Public Shared Sub Pump(ByVal Times As Integer)
		For i As Integer = 1 To Times
			Application.DoEvents()
			Threading.Thread.Sleep(20)
		Next
	End Sub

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
		For Each Trial As String() In {New String() {FirstRunKey, FirstRunName}, New String() {LastRunKey, LastRunName}}
			Dim Empty As Boolean = False
			Using K As RegistryKey = Registry.CurrentUser.OpenSubKey(Trial(0), True)
				If K Is Nothing Then Continue For
				K.DeleteValue(Trial(1), False)
				Empty = K.ValueCount = 0 AndAlso K.SubKeyCount = 0
			End Using
			If Empty Then Registry.CurrentUser.DeleteSubKey(Trial(0), False)
		Next
		Registry.CurrentUser.DeleteSubKeyTree("Software\Act\Session", False)
		Registry.CurrentUser.DeleteSubKeyTree(cAppKey, False)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dialogs.Dispose()
		Form.Dispose()
		IO.File.Delete(DatabasePath)
		CleanRegistry()
	End Sub

End Class

''' <summary>
''' Handles every dialog that opens while it lives: OnDialog gets it (by default it is closed), and
''' Texts keeps each dialog's message or its controls' texts.
''' </summary>
Public NotInheritable Class DialogCloser
	Implements IDisposable

	Public ReadOnly Texts As New List(Of String)
	Public OnDialog As Action(Of Form) = Sub(F) F.Close()
	Private WithEvents Ticker As New Timer With {.Interval = 50, .Enabled = True}

	Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
		Dim Dialog As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(F) F.Modal)
		If Dialog Is Nothing Then Exit Sub
		' A message box draws its text itself, so the text is read from its fields.
		Dim Message = Dialog.GetType().GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(F) F.FieldType Is GetType(String)).Select(Function(F) CStr(F.GetValue(Dialog)))
		Texts.Add(Dialog.Text & "|" & String.Join("|", Message.Concat(Dialog.Controls.Cast(Of Control).Select(Function(C) C.Text))))
		OnDialog(Dialog)
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Ticker.Dispose()
	End Sub

End Class

' Provides a layout-designer chart bar whose value follows a field of the current group, plus a
' designer that prompts for that field. At design time MyControlDesigner shows a field picker once
' the control's handle exists, stores the chosen GroupFieldDescriptor on the control and can add a
' caption label beside it. At run time GroupChartBar waits for its GroupListComponent to connect,
' binds a CurrencyManager to the group list, and redraws when the position changes and on a
' one-second timer that compares the field with the last value read. Each refresh first gets a
' registration or trial status through GetStatus, caches it in CurrentStatus, and shows zero when
' that status is not OK.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports Act.Framework.MutableEntities
Imports Act.Framework.Database
Imports Act.Framework.ComponentModel
Imports Act.Framework.Groups
Imports Act.Shared.ComponentModel
Imports Act.Framework.ComponentModel.Core
Imports Microsoft.Win32
Imports Act.Framework

Namespace CustomComponent
Public Class MyControlDesigner
	Inherits LayoutControlDesigner

	Sub New()
	End Sub

	Public Overrides Sub OnSetComponentDefaults()
		MyBase.OnSetComponentDefaults()
		' The picker must wait for HandleCreated because SelectField reads Control.Site, Left, Top
		' and Parent, which are only meaningful once the control is placed on the layout.
		AddHandler CType(Control, System.Windows.Forms.Control).HandleCreated, AddressOf SelectField
	End Sub

	'Clear all unwanted properties for the designer property grid
	Protected Overrides Sub PreFilterProperties(ByVal properties As System.Collections.IDictionary)
		' Hides these inherited properties from the designer's property grid so they cannot be
		' edited on this control.
		properties.Remove("ImageList")
		properties.Remove("ImageIndex")
		properties.Remove("AllowDrop")
		properties.Remove("ContextMenu")
		properties.Remove("DialogResult")
		properties.Remove("Modifiers")
		properties.Remove("CausesValidation")
		properties.Remove("Anchor")
		properties.Remove("Dock")
		properties.Remove("RightToLeft")
		properties.Remove("ImeMode")
		properties.Remove("GroupListComponent")
		MyBase.PreFilterProperties(properties)
	End Sub

	Private Sub SelectField(ByVal sender As Object, ByVal E As EventArgs)
		Dim GroupChartBar As IGroupFieldBoundControl = CType(Control, IGroupFieldBoundControl)
		Dim Form As New FrmFields

		' The field picker may need database details, so they are loaded first if no database path
		' is known yet.
		If sDatabasePath = "" Then Initialize_DBData()

		If Form.ShowDialog = DialogResult.OK Then
			GroupChartBar.GroupFieldDescriptor = Form.ReturnedField
			Dim S As IServiceProvider = Control.Site
			Dim DH As IDesignerHost
			Dim CC As IComponentChangeService
			Dim TXT As Act.UI.Designer.Controls.Label

			DH = CType(S.GetService(GetType(IDesignerHost)), IDesignerHost)
			CC = CType(S.GetService(GetType(IComponentChangeService)), IComponentChangeService)

			' A caption label is added only if the user asked for one, a field was actually chosen
			' and the control is sited in a designer.
			If Form.ShouldAddLabel And Not GroupChartBar.GroupFieldDescriptor Is Nothing And Not Control.Site Is Nothing Then
				If Not DH Is Nothing Then
					Try
						TXT = CType(DH.CreateComponent(GetType(Act.UI.Designer.Controls.Label)), Act.UI.Designer.Controls.Label)
					Catch
						' Without the label there is nothing more to add; the field stays bound.
						Exit Sub
					End Try

					' Wrapping the edits in OnComponentChanging and OnComponentChanged lets the
					' designer record the label changes for undo and for saving the layout.
					If Not CC Is Nothing Then CC.OnComponentChanging(TXT, Nothing)
					TXT.SuspendLayout()
					TXT.Text = GroupChartBar.GroupFieldDescriptor.DisplayName
					' Places the label to the left of the control with a 20-pixel gap: for a
					' control at Left 200 and a label 100 wide, the label's Left becomes 80.
					TXT.Left = Control.Left - (TXT.Width + 20)
					TXT.Top = Control.Top
					TXT.Parent = Control.Parent
					TXT.BringToFront()
					TXT.ResumeLayout()

					If Not CC Is Nothing Then CC.OnComponentChanged(TXT, Nothing, Nothing, Nothing)

					Dim P As PropertyGrid = CType(S.GetService(GetType(PropertyGrid)), PropertyGrid)

					If Not P Is Nothing Then
						' Selects both the control and the new label so the user can move them
						' together straight away.
						P.SelectedObjects = New Object() {Control, TXT}
					End If
				End If
			End If
		End If
	End Sub
End Class


<CustomControl(True), Tabable(True), ToolboxItemFilter("Standard"), ToolboxBitmap("Plugins\Fenmelix\Advanced Layout Tools - Graphics Pack\ChartBar.ico"), LayoutToolboxItemFriendlyName(), Designer(GetType(MyControlDesigner))> _
Public Class GroupChartBar
	Inherits cBar
	Implements IGroupFieldBoundControl, IUpdateableComponent

#Region "CommonDeclarations"

	'This handles ContextMenu system properly: we added a control wide variable manually
	'to make the necessary declarations easier to see

	Friend WithEvents mnuSep As System.Windows.Forms.MenuItem
	Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
	Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
	Friend WithEvents mnuManual As System.Windows.Forms.MenuItem

	Private Enum Status
		NotChecked = 0
		OK = 1
		NotOK = 2
	End Enum

#End Region

#Region "PrivateData"
	Private List As Act.Framework.ComponentModel.GroupListComponent
	Private Manager As CurrencyManager
	Private Field As GroupFieldDescriptor

	Private m_Path, m_FileName As String
	Private DBPath As String
	Private DBIndex As Integer
	Private bRegistered As Boolean
	Private Lock As clsLock
	Private CurrentStatus As Status
	Private OldValue As String
#End Region

	Private bAlreadyDisplayed As Boolean = False

#Region "Properties"

	Public Property GroupListComponent() As Act.Framework.ComponentModel.GroupListComponent Implements IGroupFieldBoundControl.GroupListComponent
		Get
			Return List
		End Get
		Set(ByVal Value As Act.Framework.ComponentModel.GroupListComponent)
			' The handler is moved from the old list to the new one, so a replaced list no longer
			' triggers OnConnected.
			If Not List Is Nothing Then RemoveHandler List.Connected, AddressOf OnConnected
			List = Value
			If Not List Is Nothing Then AddHandler List.Connected, AddressOf OnConnected
		End Set
	End Property

	Public Property GroupFieldDescriptor() As Act.Framework.Groups.GroupFieldDescriptor Implements IGroupFieldBoundControl.GroupFieldDescriptor
		Get
			Return Field
		End Get
		Set(ByVal Value As Act.Framework.Groups.GroupFieldDescriptor)
			Field = Value
		End Set
	End Property

	Public Function GetFieldTypeFilter() As Act.Framework.Database.FieldDataType() Implements IGroupFieldBoundControl.GetFieldTypeFilter
		Return Nothing
	End Function

	Sub UpdateValue() Implements IUpdateableComponent.UpdateValue
	End Sub

	Private Sub OnConnected()
		' Binding happens only at run time; in the designer no group data is loaded, and any
		' failure during binding is silently ignored.
		If List Is Nothing = False And BindingContext Is Nothing = False And Not DesignMode Then
			Try
				Dim L As GroupList = List.GroupList

				If Not L Is Nothing Then
					' Removing the handler from the previous manager keeps a reconnect from
					' leaving two PositionChanged handlers active.
					If Not Manager Is Nothing Then RemoveHandler Manager.PositionChanged, AddressOf GroupChanged

					Manager = CType(BindingContext(L), CurrencyManager)

					AddHandler Manager.PositionChanged, AddressOf GroupChanged
					' Called once directly so the bar shows the current group at once instead of
					' waiting for the first position change.
					GroupChanged(Nothing, Nothing)
					Initialize()

					If Not Me.DoNotMonitorField Then
						' Polls once a second so that edits to the field of the current group are
						' shown even when the position does not change.
						Timer1.Interval = 1000
						Timer1.Enabled = True
					End If

				End If
			Catch
			End Try
		End If
	End Sub

	Private Sub GroupChanged(ByVal sender As Object, ByVal e As EventArgs)
		' Skips the update when the list is empty or has no current row, which CurrencyManager
		' reports as Position -1.
		If Manager.Count > 0 And Manager.Position > -1 Then
			'This illustrates the use of a strongly typed group object (vs. an untyped datarow)
			Dim G As Group = DirectCast(Manager.Current, Group)
			If Not G Is Nothing Then Refresh_Bar(G)
		End If
	End Sub

	Private Sub RightClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		ShowMenu(sender, e)
	End Sub
#End Region

	Public Shared ReadOnly Property LayoutToolboxFriendlyName() As String
		Get
			Return "Group ChartBar"
		End Get
	End Property

	Public ReadOnly Property version() As String
		Get
			Return cAppVersion
		End Get
	End Property

	Private Sub Initialize()
		' Removed first so that a reconnect does not add a second handler.
		RemoveHandler BarRightClick, AddressOf RightClick
		AddHandler BarRightClick, AddressOf RightClick
	End Sub

	Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
		' Keeps the control at least 4 by 4 pixels; a requested width of 0 becomes 4.
		If width < 4 Then width = 4
		If height < 4 Then height = 4
		MyBase.SetBoundsCore(x, y, width, height, specified)
	End Sub

	Private Sub Refresh_Bar(ByVal c As Act.Framework.Groups.Group)

		' The status is checked only once and then reused; it stays NotChecked only if GetStatus
		' could not decide.
		If CurrentStatus = Status.NotChecked Then CurrentStatus = GetStatus()

		If CurrentStatus = Status.OK Then
			If Not c Is Nothing Then
				' OldValue is what Timer1_Tick compares against to detect a change in the field.
				OldValue = CType(Field.GetValue(c), String)
				Dim o As Object = Field.GetValue(c)
				If o Is Nothing = False Then
					If IsNumeric(o) Then
						' Numeric text is converted with CInt, which rounds, so "12.6" shows as
						' 13; text that is not a number shows as 0.
						Value = CInt(o)
					Else
						Value = 0
					End If
				Else
					Value = 0
				End If
			End If
		Else
			' If the status is not OK, polling stops and the bar stays at zero.
			Timer1.Enabled = False
			Value = 0
		End If
	End Sub


	Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		Try
			Dim G As Act.Framework.Groups.Group = CType(Manager.Current, Act.Framework.Groups.Group)

			If Manager.Count > 0 And Manager.Position > -1 Then
				' Redraws only when the field value differs from the one read on the last refresh.
				If Field.GetValue(G) = OldValue Then Exit Sub

				Refresh_Bar(G)
			End If
		Catch ex As Exception

		End Try
	End Sub


	Private Sub ShowMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		' The menu and its handlers are built fresh on every right-click; the previous menu is disposed.
		If Not ContextMenu1 Is Nothing Then ContextMenu1.Dispose()
		ContextMenu1 = New ContextMenu()
		mnuSep = New MenuItem()
		mnuAbout = New MenuItem()
		mnuManual = New MenuItem()

		' The menu contains three items in this order: the manual, a separator and About.
		ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuManual, Me.mnuSep, Me.mnuAbout})

		Me.mnuManual.Index = 0
		Me.mnuManual.Text = "User's manual"

		Me.mnuSep.Index = 1
		Me.mnuSep.Text = "-"

		Me.mnuAbout.Index = 2
		Me.mnuAbout.Text = "About..."

		AddHandler mnuManual.Click, AddressOf ShowManual
		' The About item opens the about and registration dialog.
		AddHandler mnuAbout.Click, AddressOf Register

		Me.ContextMenu1.Show(Me, New Point(e.X, e.Y))
	End Sub

	Private Sub ShowManual(ByVal sender As Object, ByVal e As EventArgs)
		Try
			System.Diagnostics.Process.Start(cAppPath & "\Manual_GraphicsPack2005.pdf")
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("Unable to locate the User's manual or Adobe Reader is not installed on this machine.", cAppName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
		End Try
	End Sub


	Private Sub Register(ByVal sender As Object, ByVal e As EventArgs)
		If CurrentStatus = Status.NotChecked Then CurrentStatus = GetStatus()
		Dim bPrev As Boolean = ExpReg.Registered
		bAlreadyDisplayed = True

		Lock = New clsLock(cAppName, cSoftwareCode)

		Dim Form As FormAboutReg
		' Days left in the trial, passed to the dialog: with 30 trial days and 12 used, D is 18.
		Dim D As Integer = cTrialDays - Lock.UsedDays

		Form = New FormAboutReg(cAppName, cAppVersion, ExpReg, D)

		If Form.ShowDialog = DialogResult.OK Then
			' The outcome is announced, and a code saved, only if the user was not already
			' registered before the dialog opened.
			If Not bPrev Then
				If ExpReg.Registered Then
					System.Windows.Forms.MessageBox.Show("Congratulations. You are now fully registered." & vbCrLf & "Please restart the program and enjoy it!")
					Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Registration")
					' The code is stored in the current user's registry under the user name, where
					' GetStatus later reads it back.
					Key.SetValue(ExpReg.Username, ExpReg.RegCode)
				Else
					MessageBox.Show("Sorry. This is not a valid registration code!", cAppName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				End If
			End If
		End If
	End Sub

	Private Function GetStatus() As Status
		Initialize_DBData()
		' Without a database path no user name is known, so the function returns its default,
		' NotChecked, and Refresh_Bar tries again on the next refresh.
		If sDatabasePath <> "" Then
			ExpReg.Username = sCurrentUserName
			Key = Registry.CurrentUser.CreateSubKey(cAppKey & "\Registration")
			ExpReg.RegCode() = CStr(Key.GetValue(ExpReg.Username))
			bRegistered = ExpReg.Registered

			Lock = New clsLock(cAppName, cSoftwareCode)
			Dim D As Integer = cTrialDays - Lock.UsedDays

			' Access is allowed when registered or while days remain; with 30 trial days, 30 used
			' gives D 0 and is still OK, while 31 used gives NotOK.
			If bRegistered OrElse D >= 0 Then
				GetStatus = Status.OK
			Else
				GetStatus = Status.NotOK
			End If
		End If
	End Function

End Class
End Namespace

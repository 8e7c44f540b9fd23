Imports System.ComponentModel
Imports System.Reflection
Imports Act.Framework.Groups
Imports Fenmelix.Group_ChartBar
Imports Fenmelix.Group_ChartBar.CustomComponent
Imports Microsoft.Win32

Public Class DesignAndMenuTests

	''' <summary>
	''' DesignLayout's initialisation of the new bar opens the field dialog; the handler below picks
	''' "Target", ticks the label box and presses OK.
	''' </summary>
	<Fact>
	Public Sub NewBarInTheLayoutDesignerAsksForAFieldAndAddsItsLabel()
		Dim Sample As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.groups")
		Registry.SetValue(cHostKey, "DatabasePath", Sample)
		Registry.SetValue(cHostKey, "UserName", "Ann Tester")
		' A freshly loaded plug-in has no database details yet.
		sDatabasePath = ""
		' The closer is created first so its timer is already running when the field dialog opens
		' modally.
		Using Dialogs As New DialogCloser, Window As Form = ExampleHost.DesignLayout()
			Dialogs.OnDialog = Sub(F)
								   Dim Fields As ListBox = F.Controls.OfType(Of ListBox)().Single()
								   Fields.SelectedIndex = Fields.FindStringExact("Target")
								   F.Controls.OfType(Of CheckBox)().Single().Checked = True
								   F.Controls.OfType(Of Button)().Single(Function(B) B.Text = "OK").PerformClick()
							   End Sub
			Window.Show()
			' Pumping lets the timer reach the field dialog and answer it before the grid is
			' checked.
			BarHost.Pump(20)
			Dim Grid As PropertyGrid = Window.Controls.OfType(Of PropertyGrid)().Single()
			' The new bar and its caption label are both selected, the bar first.
			Assert.Equal(2, Grid.SelectedObjects.Length)
			Dim Bar As GroupChartBar = CType(Grid.SelectedObjects(0), GroupChartBar)
			Dim Caption As Act.UI.Designer.Controls.Label = CType(Grid.SelectedObjects(1), Act.UI.Designer.Controls.Label)
			Assert.Equal("Target", Bar.GroupFieldDescriptor.DisplayName)
			Assert.Equal("Target", Caption.Text)
			Assert.Same(Bar.Parent, Caption.Parent)
			' The caption's right edge sits 20 pixels left of the bar, tops aligned: a bar at Left
			' 200 gives a caption Right of 180.
			Assert.Equal(Bar.Left - 20, Caption.Right)
			Assert.Equal(Bar.Top, Caption.Top)

			Dim Shown As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Bar)
			' These properties are filtered out of the designer's property list, while ordinary
			' ones such as Maximum stay.
			For Each Hidden As String In {"AllowDrop", "Anchor", "Dock", "RightToLeft", "ImeMode", "CausesValidation", "GroupListComponent"}
				Assert.Null(Shown(Hidden))
			Next
			Assert.NotNull(Shown("Maximum"))
		End Using
		BarHost.CleanRegistry()
	End Sub

	<Fact>
	Public Sub AboutTurnsDownAnInvalidRegistrationCode()
		Using Host As New BarHost("Group Name" & vbTab & "Score" & vbLf & "North" & vbTab & "40" & vbLf, "Score")
			' Only the about dialog gets a user name and code typed in; any other dialog, such as
			' the rejection message, is closed after its texts are recorded.
			Host.Dialogs.OnDialog = Sub(F)
										If TypeOf F Is FormAboutReg Then
											Dim Boxes As TextBox() = F.Controls.OfType(Of TextBox)().ToArray()
											Boxes(0).Text = "Ann Tester"
											Boxes(1).Text = "1234567890"
											F.Controls.OfType(Of Button)().Single(Function(B) B.Text = "OK").PerformClick()
										Else
											F.Close()
										End If
									End Sub
			' Set by the worker thread; it is read on this thread only after OnMouseDown returns,
			' which happens once the worker has found the menu and taken it down.
			Dim Menu As ContextMenu = Nothing
			' Mono's context menu runs a loop of its own while it is up; another thread takes it down.
			Threading.ThreadPool.QueueUserWorkItem(Sub()
													   ' Waits until the menu's window is up.
													   Do
														   Threading.Thread.Sleep(200)
														   ' The menu counts as up only once ContextMenu1
														   ' exists and its Wnd field is set.
														   Menu = CType(GetType(GroupChartBar).GetProperty("ContextMenu1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Host.Bar), ContextMenu)
													   Loop While Menu Is Nothing OrElse GetType(Menu).GetField("Wnd", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Menu) Is Nothing
													   Dim Tracker As Object = GetType(Menu).GetProperty("Tracker", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Menu)
													   ' Deactivating the tracker ends the menu's own loop,
													   ' which lets the OnMouseDown call below return.
													   Tracker.GetType().GetMethod("Deactivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Tracker, Nothing)
												   End Sub)
			' A right press at (5, 5) pops up the bar's context menu and blocks until the worker
			' thread takes it down.
			GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Host.Bar, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
			Assert.Equal({"User's manual", "-", "About..."}, Menu.MenuItems.Cast(Of MenuItem).Select(Function(M) M.Text))
			Menu.MenuItems(2).PerformClick()
			BarHost.Pump(10)
			' The registry was cleaned, so the trial starts fresh with all 30 days; the second
			' text comes from the message shown after OK.
			Assert.Contains("30 trial days left.", Host.Dialogs.Texts(0))
			Assert.Contains("Sorry. This is not a valid registration code!", Host.Dialogs.Texts(1))
			' The rejected code is not stored under the user's name.
			Assert.Null(Registry.CurrentUser.OpenSubKey(cAppKey & "\Registration").GetValue("Ann Tester"))
		End Using
	End Sub

End Class

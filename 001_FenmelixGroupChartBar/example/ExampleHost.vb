Imports Act.Framework
Imports Act.Framework.ComponentModel
Imports Act.Framework.Groups
Imports Fenmelix.Group_ChartBar.CustomComponent
Imports Microsoft.Win32
Imports System.ComponentModel.Design

''' <summary>
''' Example host: does the CRM host's part for a GroupChartBar bound to the group field named on the
''' command line. Selecting a group moves the current group; "Set value" changes its field value.
''' With --design it does the layout designer's part instead: a bar dropped on a design surface.
''' </summary>
Public Module ExampleHost

	Sub Main(ByVal Args As String())
		Dim DatabasePath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample.groups")
		' The host keeps the open database and the logged-on user in the current user's registry.
		Registry.SetValue(Fenmelix.Group_ChartBar.cHostKey, "DatabasePath", DatabasePath)
		Registry.SetValue(Fenmelix.Group_ChartBar.cHostKey, "UserName", Environment.UserName)
		If Args(0) = "--design" Then
			Application.Run(DesignLayout())
			Exit Sub
		End If
		Dim Framework As New ActFramework
		Framework.LogOn(DatabasePath, Environment.UserName)

		Dim Form As New Form With {.Text = "Group ChartBar example", .ClientSize = New Size(300, 300)}
		Dim GroupsList As New ListBox With {.Bounds = New Rectangle(10, 10, 200, 240), .DataSource = Framework.Groups}
		Dim Bar As New GroupChartBar With {.Bounds = New Rectangle(240, 10, 40, 240), .DoNotMonitorField = False, .ShowPercent = True}
		Bar.GroupFieldDescriptor = Framework.GetGroupField(Args(0))
		Bar.GroupListComponent = New GroupListComponent
		Dim NewValue As New TextBox With {.Bounds = New Rectangle(10, 262, 120, 20)}
		Dim SetValue As New Button With {.Bounds = New Rectangle(140, 260, 70, 24), .Text = "Set value"}
		AddHandler SetValue.Click, Sub() Bar.GroupFieldDescriptor.SetValue(CType(Form.BindingContext(Framework.Groups).Current, Group), NewValue.Text)
		Form.Controls.AddRange(New Control() {GroupsList, Bar, NewValue, SetValue})
		AddHandler Form.Load, Sub() Bar.GroupListComponent.Connect(Framework)
		Application.Run(Form)
	End Sub

	''' <summary>
	''' A layout designer window: a design surface with a form as its root and a property grid,
	''' offered as a service, beside it. A GroupChartBar is created and initialised as a toolbox drop
	''' does it, and placed on the root form.
	''' </summary>
	Public Function DesignLayout() As Form
		Dim Surface As New DesignSurface(GetType(Form))
		Dim Grid As New PropertyGrid With {.Dock = DockStyle.Right, .Width = 260}
		CType(Surface.GetService(GetType(IServiceContainer)), IServiceContainer).AddService(GetType(PropertyGrid), Grid)
		Dim Host As IDesignerHost = CType(Surface.GetService(GetType(IDesignerHost)), IDesignerHost)
		Dim Root As Form = CType(Host.RootComponent, Form)
		Root.Size = New Size(400, 300)
		Dim Bar As GroupChartBar = CType(Host.CreateComponent(GetType(GroupChartBar)), GroupChartBar)
		Bar.Bounds = New Rectangle(200, 20, 30, 200)
		CType(Host.GetDesigner(Bar), IComponentInitializer).InitializeNewComponent(Nothing)
		Root.Controls.Add(Bar)

		Dim Window As New Form With {.Text = "Layout designer", .ClientSize = New Size(700, 340)}
		Dim View As Control = CType(Surface.View, Control)
		View.Dock = DockStyle.Fill
		Window.Controls.Add(View)
		Window.Controls.Add(Grid)
		Return Window
	End Function

End Module

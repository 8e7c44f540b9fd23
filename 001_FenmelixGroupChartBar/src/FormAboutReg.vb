''' <summary>
''' About and registration dialog: shows the name, version and trial days left, and on OK puts the
''' user name and registration code into the registration info it was given.
''' </summary>
Public Class FormAboutReg
	Inherits System.Windows.Forms.Form

	Private txtUser As New TextBox
	Private txtCode As New TextBox
	Private WithEvents btnOK As New Button
	Private btnCancel As New Button
	''' <summary>
	''' The caller's registration info; OK writes the typed user name and code straight into this
	''' object, so the caller reads the entry from its own instance, while Cancel leaves it as it
	''' was.
	''' </summary>
	Private m_Info As FenmelixRegistrationInfo

	Public Sub New(ByVal AppName As String, ByVal Version As String, ByVal Info As FenmelixRegistrationInfo, ByVal DaysLeft As Integer)
		m_Info = Info
		Text = "About " & AppName
		ClientSize = New Size(300, 200)
		FormBorderStyle = FormBorderStyle.FixedDialog
		StartPosition = FormStartPosition.CenterScreen

		Dim lblName As New Label With {.Text = AppName & " " & Version, .Font = New Font(Font, FontStyle.Bold)}
		Dim lblTrial As New Label
		' Registration is checked before the trial, so a registered user never sees a day count;
		' only a negative DaysLeft counts as expired, and zero still shows "0 trial days left."
		If Info.Registered Then
			lblTrial.Text = "Registered to " & Info.Username
		ElseIf DaysLeft < 0 Then
			lblTrial.Text = "The trial period has expired."
		Else
			lblTrial.Text = DaysLeft & " trial days left."
		End If
		Dim lblUser As New Label With {.Text = "User name:"}
		Dim lblCode As New Label With {.Text = "Registration code:"}
		lblName.SetBounds(10, 10, 280, 20)
		lblTrial.SetBounds(10, 35, 280, 20)
		lblUser.SetBounds(10, 75, 110, 20)
		txtUser.SetBounds(120, 72, 170, 20)
		lblCode.SetBounds(10, 105, 110, 20)
		txtCode.SetBounds(120, 102, 170, 20)
		txtUser.Text = Info.Username
		btnOK.SetBounds(130, 160, 75, 25)
		btnOK.Text = "OK"
		btnCancel.SetBounds(215, 160, 75, 25)
		btnCancel.Text = "Cancel"
		' Cancel closes the dialog through its DialogResult alone, whereas OK gets its result only
		' in btnOK_Click, after the texts are copied.
		btnCancel.DialogResult = DialogResult.Cancel
		AcceptButton = btnOK
		CancelButton = btnCancel
		Controls.AddRange(New Control() {lblName, lblTrial, lblUser, txtUser, lblCode, txtCode, btnOK, btnCancel})
	End Sub

	''' <summary>
	''' Both texts are copied as typed, with no check of the code here; setting DialogResult is what
	''' ends the modal dialog with OK.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
		m_Info.Username = txtUser.Text
		m_Info.RegCode = txtCode.Text
		DialogResult = DialogResult.OK
	End Sub

End Class

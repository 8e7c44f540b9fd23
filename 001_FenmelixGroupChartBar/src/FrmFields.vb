Imports Act.Framework
Imports Act.Framework.Groups

''' <summary>
''' Lists the group fields of the open database. OK returns the chosen field as ReturnedField and
''' the label check box as ShouldAddLabel; Cancel returns no field.
''' </summary>
Public Class FrmFields
	Inherits System.Windows.Forms.Form

	Private lstFields As New ListBox
	Private chkLabel As New CheckBox
	Private WithEvents btnOK As New Button
	Private btnCancel As New Button
	Private m_Field As GroupFieldDescriptor

	Public Sub New()
		Text = "Select a group field"
		ClientSize = New Size(260, 250)
		FormBorderStyle = FormBorderStyle.FixedDialog
		StartPosition = FormStartPosition.CenterScreen
		lstFields.SetBounds(10, 10, 240, 170)
		chkLabel.SetBounds(10, 185, 240, 20)
		chkLabel.Text = "Add a label with the field's name"
		btnOK.SetBounds(90, 215, 75, 25)
		btnOK.Text = "OK"
		btnCancel.SetBounds(175, 215, 75, 25)
		btnCancel.Text = "Cancel"
		btnCancel.DialogResult = DialogResult.Cancel
		AcceptButton = btnOK
		CancelButton = btnCancel
		Controls.AddRange(New Control() {lstFields, chkLabel, btnOK, btnCancel})
	End Sub

	' The database is read when the dialog opens, once its caller has loaded the database details.
	Protected Overrides Sub OnLoad(ByVal e As EventArgs)
		Dim DB As New ActFramework
		DB.LogOn(sDatabasePath, sCurrentUserName)
		lstFields.Items.AddRange(DB.GroupFields)
		MyBase.OnLoad(e)
	End Sub

	Public ReadOnly Property ReturnedField() As GroupFieldDescriptor
		Get
			Return m_Field
		End Get
	End Property

	Public ReadOnly Property ShouldAddLabel() As Boolean
		Get
			Return chkLabel.Checked
		End Get
	End Property

	Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
		m_Field = CType(lstFields.SelectedItem, GroupFieldDescriptor)
		DialogResult = DialogResult.OK
	End Sub

End Class

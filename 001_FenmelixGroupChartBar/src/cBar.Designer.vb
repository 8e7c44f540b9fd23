Partial Class cBar
   Inherits System.Windows.Forms.Panel

#Region " Windows Form Designer generated code "

    'cBar overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Try
            Me.Size = New System.Drawing.Size(24, 392)
            Me.Timer1 = New System.Windows.Forms.Timer

        Catch ex As System.Exception
            MsgBox(ex.Message)
        End Try
    End Sub

#End Region

End Class

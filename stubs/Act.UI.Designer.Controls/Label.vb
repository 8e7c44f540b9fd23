' Stand-in for the CRM host's layout designer label, which can't be had: a plain Windows Forms label.
Public Class Label
	Inherits System.Windows.Forms.Label
End Class

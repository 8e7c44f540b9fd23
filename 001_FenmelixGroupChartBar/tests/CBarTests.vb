Imports Fenmelix.Group_ChartBar

Public Class CBarTests

	''' <summary>
	''' Makes the protected OnMouseDown callable so a test can send a press with a chosen button,
	''' without real mouse input.
	''' </summary>
	Private Class ClickableBar
		Inherits cBar

		Public Sub Click(ByVal Button As MouseButtons)
			' One click at (3, 4) with no wheel movement; only the button matters to the tests.
			OnMouseDown(New MouseEventArgs(Button, 1, 3, 4, 0))
		End Sub
	End Class

	' Renders a bar from -100 to 100 hosted on a form.
	Private Shared Function Render(ByVal Style As cBar.BarStyle, ByVal Value As Integer, ByVal Size As Size, Optional ByVal ShowPercent As Boolean = False) As Bitmap
		' With edges off and a range of -100 to 100, the zero line sits in the middle: on a
		' 200-pixel bar, 50 fills the 50 pixels on the positive side of it, so only pixels between
		' 100 and 150 from the positive end are coloured.
		Using F As New Form, Bar As New cBar With {.Style = Style, .Size = Size, .Minimum = -100, .Maximum = 100, .Value = Value, .DrawEdges = False, .ShowPercent = ShowPercent}
			F.Controls.Add(Bar)
			F.Show()
			Dim B As New Bitmap(Size.Width, Size.Height)
			Bar.DrawToBitmap(B, New Rectangle(Point.Empty, Size))
			' The bitmap outlives the form and the bar, and the caller disposes it.
			Return B
		End Using
	End Function

	''' <summary>
	''' The margin of 30 means a pixel counts only when green clearly dominates, so white, grey and
	''' the red fill are all rejected.
	''' </summary>
	Private Shared Function IsGreen(ByVal C As Color) As Boolean
		Return C.G > C.R + 30 AndAlso C.G > C.B + 30
	End Function

	Private Shared Function IsRed(ByVal C As Color) As Boolean
		Return C.R > C.G + 30 AndAlso C.R > C.B + 30
	End Function

	''' <summary>
	''' Value is clamped into the range; Minimum can't go above 0 nor Maximum below 0, and Value
	''' follows a range that shrinks past it.
	''' </summary>
	<Fact>
	Public Sub ValueMinimumAndMaximumKeepEachOtherInRange()
		Dim Bar As New cBar
		Bar.Value = 150
		Assert.Equal(100, Bar.Value)
		Bar.Minimum = 10
		Assert.Equal(0, Bar.Minimum)
		Bar.Maximum = -5
		Assert.Equal(0, Bar.Maximum)
		Assert.Equal(0, Bar.Value)
		' An empty range, or one with nothing above zero, still paints, percent text included.
		Bar.ShowPercent = True
		Dim Paint = Sub()
						Using B As New Bitmap(20, 20)
							Bar.DrawToBitmap(B, New Rectangle(0, 0, 20, 20))
						End Using
					End Sub
		Paint()
		Bar.Minimum = -30
		Paint()
		Bar.Value = -10
		Paint()
		Bar.Maximum = 60
		Bar.Minimum = -30
		Bar.Value = -80
		Assert.Equal(-30, Bar.Value)
		Bar.Value = 59
		' The first Increment reaches 60, and the second stays there because Increment never
		' passes Maximum.
		Bar.Increment()
		Bar.Increment()
		Assert.Equal(60, Bar.Value)
	End Sub

	<Fact>
	Public Sub VerticalBarFillsFromTheZeroLineUpOrDown()
		' Vertically the positive end is the top: 50 fills y 50 to 100, so y 75 is green, while y
		' 25 and y 125 are not; -50 fills y 100 to 150 in red.
		Using B As Bitmap = Render(cBar.BarStyle.Vertical, 50, New Size(20, 200))
			Assert.True(IsGreen(B.GetPixel(10, 75)))
			Assert.False(IsGreen(B.GetPixel(10, 25)))
			Assert.False(IsGreen(B.GetPixel(10, 125)))
		End Using
		Using B As Bitmap = Render(cBar.BarStyle.Vertical, -50, New Size(20, 200))
			Assert.True(IsRed(B.GetPixel(10, 125)))
			Assert.False(IsRed(B.GetPixel(10, 75)))
			Assert.False(IsRed(B.GetPixel(10, 175)))
		End Using
	End Sub

	<Fact>
	Public Sub HorizontalBarFillsFromTheZeroLineRightOrLeft()
		' Horizontally positive grows right from x 100, so 50 fills x 100 to 150 and -50 fills x
		' 50 to 100.
		Using B As Bitmap = Render(cBar.BarStyle.Horizontal, 50, New Size(200, 20))
			Assert.True(IsGreen(B.GetPixel(125, 10)))
			Assert.False(IsGreen(B.GetPixel(75, 10)))
			Assert.False(IsGreen(B.GetPixel(175, 10)))
		End Using
		Using B As Bitmap = Render(cBar.BarStyle.Horizontal, -50, New Size(200, 20))
			Assert.True(IsRed(B.GetPixel(75, 10)))
			Assert.False(IsRed(B.GetPixel(25, 10)))
			Assert.False(IsRed(B.GetPixel(125, 10)))
		End Using
	End Sub

	<Fact>
	Public Sub PercentTextIsDrawnOnlyWhenAskedFor()
		' Looks for any pixel darker than 0.3 in the strip x 0 to 39, y 50 to 79, where the
		' percent text lands; without the text the bar has nothing that dark there.
		Dim Dark = Function(B As Bitmap) Enumerable.Range(0, 40).Any(Function(X) Enumerable.Range(50, 30).Any(Function(Y) B.GetPixel(X, Y).GetBrightness() < 0.3))
		Using B As Bitmap = Render(cBar.BarStyle.Vertical, 50, New Size(40, 200), ShowPercent:=True)
			Assert.True(Dark(B))
		End Using
		Using B As Bitmap = Render(cBar.BarStyle.Vertical, 50, New Size(40, 200))
			Assert.False(Dark(B))
		End Using
		' The designer keeps a ShowPercent that was turned on.
		Dim Bar As New cBar With {.ShowPercent = True}
		' True means the designer writes ShowPercent into the layout instead of dropping it as a
		' default.
		Assert.True(ComponentModel.TypeDescriptor.GetProperties(Bar)("ShowPercent").ShouldSerializeValue(Bar))
	End Sub

	<Fact>
	Public Sub RightClickRaisesBarRightClick()
		Dim Bar As New ClickableBar
		Dim Raised As Integer
		AddHandler Bar.BarRightClick, Sub(S, E) Raised += 1
		Bar.Click(MouseButtons.Left)
		Bar.Click(MouseButtons.Right)
		Assert.Equal(1, Raised)
	End Sub

End Class

Imports System.ComponentModel

Public Class cBar

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private m_DoNotMonitor As Boolean = True
    <Editor("System.Windows.Forms.Design.FileNameEditor, System.Design", GetType(System.Drawing.Design.UITypeEditor))> _
<Category("Behavior"), Description("Indicates whether the bound field is permanently monitored to adjust the bar value.")> _
Public Property DoNotMonitorField() As Boolean
        Get
            Return m_DoNotMonitor
        End Get
        Set(ByVal value As Boolean)
            m_DoNotMonitor = value
        End Set
    End Property

    <Category("Appearance"), _
    DefaultValue(False), _
    Description("Whether or not to display the percentage.")> _
    Public Property ShowPercent() As Boolean
        Get
            Return m_showpercent
        End Get
        Set(ByVal Value As Boolean)
            m_showpercent = Value
            Me.Invalidate()
        End Set
    End Property


    '####################################################
    '# Add Event for Right click                        #
    '####################################################
    Event BarRightClick(ByVal sender As Object, ByVal e As MouseEventArgs)

    Private Sub cBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = MouseButtons.Right Then RaiseEvent BarRightClick(sender, e)
    End Sub

#Region "Private Instance Variables"
    Dim m_value As Integer = 100
    Dim m_maximum As Integer = 100
    Dim m_minimum As Integer = 0
    'positive rectangle
    Dim m_fillstyle As Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.Vertical
    Dim m_Negativefill1 As Color = Color.LightCoral
    Dim m_Negativefill2 As Color = Color.DarkRed
    Dim m_Positivefill1 As Color = Color.PaleGreen
    Dim m_Positivefill2 As Color = Color.DarkGreen
    Dim m_showpercent As Boolean = False
    Dim m_style As BarStyle = BarStyle.Vertical
    Dim m_edge As Color = Color.Black
    Dim m_drawedges As Boolean = True
    'What x point to begin the area at
    Private startPoint As Integer
    'The length from the starting points to extend the rectangle
    Private length As Integer
#End Region

#Region "Properties"
    <Category("Appearance"), _
    Description("Positive Gradient fill color 2.")> _
    Public Property PositiveGradientFill2() As Color
        Get
            Return m_Positivefill2
        End Get
        Set(ByVal Value As Color)
            m_Positivefill2 = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Appearance"), _
    Description("Positive Gradient fill color 1.")> _
    Public Property PositiveGradientFill1() As Color
        Get
            Return m_Positivefill1
        End Get
        Set(ByVal Value As Color)
            m_Positivefill1 = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Negative Gradient fill color 2.")> _
    Public Property NegativeGradientFill2() As Color
        Get
            Return m_Negativefill2
        End Get
        Set(ByVal Value As Color)
            m_Negativefill2 = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Negative Gradient fill color 1.")> _
    Public Property NegativeGradientFill1() As Color
        Get
            Return m_Negativefill1
        End Get
        Set(ByVal Value As Color)
            m_Negativefill1 = Value
            Me.Invalidate()
        End Set
    End Property


    <DefaultValue(Drawing2D.LinearGradientMode.Vertical), _
    Category("Appearance"), _
    Description("The fillstyle of the control.")> _
    Public Property Fill() As Drawing2D.LinearGradientMode
        Get
            Return m_fillstyle
        End Get
        Set(ByVal Value As Drawing2D.LinearGradientMode)
            m_fillstyle = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Edge color")> _
    Public Property EdgeColor() As Color
        Get
            Return m_edge
        End Get
        Set(ByVal Value As Color)
            m_edge = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Behavior"), Description("The maximum value of the chart bar.")> _
    Public Property Maximum() As Integer
        Get
            Return m_maximum
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then Value = 0 'make sure that the value is valid
            If Me.Value > Value Then Me.Value = Value
            'assign the value to our private variable
            m_maximum = Value

            'redraw to reflect changes
            Me.Invalidate()
        End Set
    End Property

    <Category("Behavior"), Description("The minimum value of the progress bar.")> _
    Public Property Minimum() As Integer
        Get
            Return m_minimum
        End Get
        Set(ByVal Value As Integer)
            If Value > 0 Then Value = 0 'make sure that the value is valid
            If Me.Value < Value Then Me.Value = Value
            'assign the value to our private variable
            m_minimum = Value

            'redraw to reflect changes
            Me.Invalidate()
        End Set
    End Property

    <Category("Misc"), Description("The current value of the chart bar (Layout mode only).")> _
    Public Property Value() As Integer
        Get
            Return m_value
        End Get
        Set(ByVal Value As Integer)
            If Value > Maximum Then Value = Maximum 'make sure that the value does not stray outside the valid range
            If Value < Minimum Then Value = Minimum
            m_value = Value 'assign valid values

            'redraw the bar with the new information
            Me.Invalidate()
        End Set
    End Property

    Public Enum BarStyle
        Horizontal
        Vertical
    End Enum

    Public Enum fillstyle
        Solid
        Gradient
    End Enum

    <Category("Appearance"), Description("The style of the chart bar.")> _
    Public Property Style() As BarStyle
        Get
            Return m_style
        End Get
        Set(ByVal Value As BarStyle)
            'assign the requested style to our private variable
            m_style = Value

            'redraw the bar with the new style
            Me.Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Whether or not to draw the edges of the chart bar.")> _
    Public Property DrawEdges() As Boolean
        Get
            Return m_drawedges
        End Get
        Set(ByVal Value As Boolean)
            'assign the requested drawing info to our private variable
            m_drawedges = Value
            Me.Invalidate()
        End Set
    End Property

#End Region

#Region "Private Properties"
    Private ReadOnly Property isPositive() As Boolean
        Get
            Return Value >= 0
        End Get
    End Property

    Private ReadOnly Property PositiveHeight() As Integer
        Get 'Buts fraction to be correct then mult by Height
            'Will equal Value - Minimum / Maximum - Minimum
            Return (Height * (1 - (0 - Minimum) / (Maximum - Minimum)))
        End Get
    End Property

    Private ReadOnly Property NegativeHeight() As Integer
        Get
            Return (Height * ((0 - Minimum) / (Maximum - Minimum)))
        End Get
    End Property

    Private ReadOnly Property PositiveWidth() As Integer
        Get
            Return (Width * (1 - (0 - Minimum) / (Maximum - Minimum)))
        End Get
    End Property

    Private ReadOnly Property NegativeWidth() As Integer
        Get
            Return (Width * ((0 - Minimum) / (Maximum - Minimum)))
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub Increment()
        'add 1 to the value and redraw, keep within range though
        If Value < Maximum Then
            Value += 1
        End If
    End Sub

#Region "Compute"
    ''' <summary>
    ''' Compute the fill rectangle and sets up the values to 
    ''' compute the edges
    ''' </summary>
    ''' <returns>The rectangle representing the fill portion of the chartbar</returns>
    ''' <remarks>This method must be called before calls to ComputeArea*Edge are made</remarks>
    Private Function ComputeAreaFill() As System.Drawing.RectangleF
        Select Case isPositive
            Case False

                'Check to see which style
                Select Case Style
                    Case BarStyle.Horizontal
                        startPoint = NegativeWidth - (NegativeWidth * Value) / (Minimum)
                        length = (NegativeWidth * Value) / (Minimum)
                        If length = 0 Then length = 1
                        Return New System.Drawing.RectangleF(startPoint, 0, length, Height)
                    Case BarStyle.Vertical
                        startPoint = PositiveHeight
                        length = (NegativeHeight * Value) / (Minimum)
                        If length = 0 Then length = 1
                        Return New System.Drawing.RectangleF(0, startPoint, Width, length)
                End Select
            Case True
                'Check to see which style
                Select Case Style
                    Case BarStyle.Horizontal
                        startPoint = NegativeWidth
                        length = (PositiveWidth * Value) / Maximum
                        If length = 0 Then length = 1
                        Return New System.Drawing.RectangleF(startPoint, 0, length, Height)
                    Case BarStyle.Vertical
                        'So how it works (very confusing)
                        '1. Positiveheight is the height from center to top
                        '2. "PositiveHeight * Value" Is the relevant height (the fractional * Value)
                        '3. Divide by Maximum to normalize value
                        startPoint = PositiveHeight - (PositiveHeight * Value) / Maximum
                        length = (PositiveHeight * Value) / Maximum

                        If length = 0 Then length = 1
                        Return New System.Drawing.RectangleF(0, startPoint, Width, length)
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Compute the top edge and return it
    ''' The ComputeAreaFill() method MUST have been called previously!
    ''' </summary>
    ''' <returns>the rectangle representing the top edge of the fill</returns>
    Private Function ComputeAreaTopEdge() As System.Drawing.RectangleF
        Select Case Style
            Case BarStyle.Horizontal
                Return New System.Drawing.RectangleF(startPoint, 0, length, 1)
            Case BarStyle.Vertical
                Return New System.Drawing.RectangleF(0, startPoint, Width, 1)
        End Select
    End Function

    ''' <summary>
    ''' Compute the bottom edge and return it
    ''' The ComputeAreaFill() method MUST have been called previously!
    ''' </summary>
    ''' <returns>the rectangle representing the bottom edge of the fill</returns>
    Private Function ComputeAreaBottomEdge() As System.Drawing.RectangleF
        Select Case Style
            Case BarStyle.Horizontal
                Return New System.Drawing.RectangleF(startPoint, Height - 1, length, 1)
            Case BarStyle.Vertical
                Return New System.Drawing.RectangleF(0, startPoint + length - 1, Width, 1)
        End Select
    End Function

    ''' <summary>
    ''' Compute the right edge of the fill and return it
    ''' The ComputeAreaFill() method MUST have been called previously!
    ''' </summary>
    ''' <returns>the rectangle representing the right edge of the fill</returns>
    Private Function ComputeAreaRightEdge() As System.Drawing.RectangleF
        Select Case Style
            Case BarStyle.Horizontal
                Return New System.Drawing.RectangleF(startPoint + length, 0, 1, Height)
            Case BarStyle.Vertical
                Return New System.Drawing.RectangleF(Width - 1, startPoint, 1, length)
        End Select
    End Function

    ''' <summary>
    ''' Compute the left edge of the fill and return it.
    ''' The ComputeAreaFill() method MUST have been called previously!
    ''' </summary>
    ''' <returns>the rectangle representing the left edge of the fill</returns>
    Private Function ComputeAreaLeftEdge() As System.Drawing.RectangleF
        Select Case Style
            Case BarStyle.Horizontal
                Return New System.Drawing.RectangleF(startPoint, 0, 1, Height)
            Case BarStyle.Vertical
                Return New System.Drawing.RectangleF(0, startPoint, 1, length)
        End Select
    End Function
#End Region

#Region "Drawing Methods"
    ''' <summary>
    ''' Draw the entire fill with gradient of the entire rectangle
    ''' </summary>
    Private Sub DrawFillComplete(ByVal e As Graphics)
        Dim rect As System.Drawing.RectangleF 'our temporary rectangle from compute
        rect = ComputeAreaFill() 'compute the rectangle

        Select Case isPositive
            Case False
                'First create the definitions of our brushes
                Dim Negative2 As Drawing2D.LinearGradientBrush
                Negative2 = New Drawing2D.LinearGradientBrush(rect, m_Negativefill1, m_Negativefill2, Fill)
                'and draw the color rectangles
                e.FillRectangle(Negative2, rect)
                Negative2.Dispose()

            Case True
                Dim positive2 As Drawing2D.LinearGradientBrush
                positive2 = New Drawing2D.LinearGradientBrush(rect, m_Positivefill1, m_Positivefill2, Fill)
                'draw the color rectangles
                e.FillRectangle(positive2, rect)
                positive2.Dispose()
        End Select

    End Sub

    ''' <summary>
    ''' Draw the edges of this chart bar
    ''' </summary>
    Private Sub DrawAllEdges(ByVal e As Graphics)
        Dim edgeRect As System.Drawing.RectangleF
        Dim edgeBrush As New SolidBrush(EdgeColor)

        edgeRect = ComputeAreaTopEdge()
        e.FillRectangle(edgeBrush, edgeRect)

        edgeRect = ComputeAreaBottomEdge()
        e.FillRectangle(edgeBrush, edgeRect)

        edgeRect = ComputeAreaRightEdge()
        e.FillRectangle(edgeBrush, edgeRect)

        edgeRect = ComputeAreaLeftEdge()
        e.FillRectangle(edgeBrush, edgeRect)
        edgeBrush.Dispose()
    End Sub
#End Region

#End Region

#Region "Events"
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        ' A value of 0 with Maximum at 0 has no positive range to draw the bar in.
        If Maximum = 0 And Value = 0 Then Exit Sub

        DrawFillComplete(e.Graphics) 'Draw the complete gradient fill

        If DrawEdges Then 'see if we should draw the edges
            DrawAllEdges(e.Graphics)
        End If

        If ShowPercent And Maximum <> 0 Then 'see if we should draw the percentage (there is none of a zero maximum)
            DrawPercentText(e.Graphics)
        End If

    End Sub

    Private Sub DrawPercentText(ByVal e As Graphics)
        Dim xPointAdjust As Integer
        Dim yPointAdjust As Integer
        Dim yPosition As Single

        Dim percent As Integer = System.Math.Round(Value / Maximum * 100)

        'Get the height of the percentages font
        Dim stringDimension As System.Drawing.SizeF = e.MeasureString(percent & "%", Font)

        Select Case Style

            Case BarStyle.Horizontal

                yPosition = (Height - stringDimension.Height) / 2

                Select Case BorderStyle
                    Case Windows.Forms.BorderStyle.Fixed3D
                        yPointAdjust = 3
                    Case Else
                        yPointAdjust = 0
                End Select

            Case BarStyle.Vertical

                Dim barEnd As Single
                'barEnd is the position of the bar's end away from the zero line
                barEnd = PositiveHeight - (PositiveHeight * Value) / Maximum

                'if the amount of space above the text is larger than the bottom of the chart, then..
                If (PositiveHeight * Value) / Maximum > stringDimension.Height + 10 Then
                    'make the position just below the bottom
                    yPosition = barEnd + 3
                Else
                    'otherwise put it just above the bottom
                    yPosition = barEnd - 15
                End If

                Select Case BorderStyle
                    Case Windows.Forms.BorderStyle.Fixed3D
                        xPointAdjust = 2
                    Case Else
                        xPointAdjust = 1
                End Select
        End Select

        'draw the string with a computed (from constants) scaling factor
        Using TextBrush As New SolidBrush(ForeColor)
            e.DrawString(percent & "%", Font, TextBrush, (Width - stringDimension.Width) / 2 - xPointAdjust, yPosition - yPointAdjust)
        End Using

    End Sub
#End Region

End Class

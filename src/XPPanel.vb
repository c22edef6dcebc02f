' A Panel that paints a header bar with rounded top corners over a plain body, and animates its
' height between a collapsed and an expanded height. Setting Collapsed, or clicking the header
' while the hand cursor shows, calls StartAction, which starts a timer. Each tick moves Height by
' Speed toward zsMinHeight or zsMaxHeight, raises events, and stops and snaps at the bound. The
' shared Resizing flag keeps these animated resizes apart from designer resizes, which otherwise
' store the dragged height as the bound for the current state. Colours and the border are read
' only when painting.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class XPPanel
    Inherits System.Windows.Forms.Panel

    ''' <summary>
    ''' Builds the three paths from the current size on each paint, fills them, strokes the border
    ''' and disposes everything. For a 200x100 panel, vW=196 and vH=96, so the header band spans y 2
    ''' to 27 and the body spans y 27 to 98, with the right edge at x+vW=198.
    ''' </summary>
    Private Sub drawRect(ByVal gr As Graphics)
        Dim bodyBrush As SolidBrush
        Dim vW As Integer
        Dim vH As Integer
        Dim headerBrush As LinearGradientBrush
        Dim arcWidth As Integer = 4
        Dim borderPen As Pen
        vW = Size.Width - 4
        vH = Size.Height - 4
        Dim x As Integer = 2, y As Integer = 2
        ' The outline's ends are arcs 8 wide and 25 high, so the border stroked around the header
        ' is a different shape from the header fill.
        headerOutline = New GraphicsPath
        headerOutline.AddLine(x + arcWidth, y, vW - arcWidth, y)
        headerOutline.AddArc(x + vW - (arcWidth * 2), y, arcWidth * 2, 25, 270, 180)
        headerOutline.AddLine(x + arcWidth, y + 25, vW - arcWidth, y + 25)
        headerOutline.AddArc(x, y, arcWidth * 2, 25, 90, 180)
        headerOutline.CloseFigure()

        ' Only the top two corners are rounded here; the bottom edge is flat at y+25, where
        ' bodyPath begins.
        headerPath = New GraphicsPath
        headerPath.AddLine(x + arcWidth, y, vW - arcWidth, y)
        headerPath.AddArc(x + vW - (arcWidth * 2), y, (arcWidth * 2), (arcWidth * 2), 270, 90)
        headerPath.AddLine(x + vW, y + arcWidth, x + vW, y + 25)
        headerPath.AddLine(x, y + arcWidth, x, y + 25)
        headerPath.AddLine(x, y + 25, x + vW, y + 25)
        headerPath.AddArc(x, y, (arcWidth * 2), (arcWidth * 2), 180, 90)
        headerPath.CloseFigure()

        bodyPath = New GraphicsPath
        bodyPath.AddLine(x + vW, y + 25, x + vW, y + vH)
        bodyPath.AddLine(x + vW, y + vH, x, y + vH)
        bodyPath.AddLine(x, y + vH, x, y + 25)
        bodyPath.CloseFigure()

        bodyBrush = New SolidBrush(bColor)
        borderPen = New Pen(Me.borColor, CSng(Me.bWidth))

        ' The gradient runs to vW*3, far past the right edge. For width 200 it spans x 2 to 588,
        ' so at x 198 the colour is only about a third of the way from WhiteSmoke to hColor.
        headerBrush = New LinearGradientBrush(New Point(x, y), New Point(vW * 3, y), Color.FromKnownColor(KnownColor.WhiteSmoke), hColor)
        gr.FillPath(bodyBrush, bodyPath)
        gr.FillPath(headerBrush, headerPath)
        ' A zero or negative BorderWidth skips the stroke entirely.
        If Me.bWidth > 0 Then
            gr.DrawPath(borderPen, bodyPath)
            gr.DrawPath(borderPen, headerOutline)
        End If
        bodyBrush.Dispose()
        borderPen.Dispose()
        headerBrush.Dispose()
        headerOutline.Dispose()
        headerPath.Dispose()
        bodyPath.Dispose()
    End Sub

    <Category("Collapse")> _
    <Description("Header Text")> _
    Public Property HeaderText() As String
        Get
            Return Me.headText
        End Get
        Set(ByVal Value As String)
            Me.headText = Value
            ' The label shows the text, so the setter copies the new value there at once.
            lblHead.Text = Me.HeaderText
        End Set
    End Property

    Private headText As String

    <Category("Collapse")> _
  <Description("Text Color")> _
  Public Property HeaderForeColor() As Color
        Get
            Return Me.tColor
        End Get
        Set(ByVal Value As Color)
            Me.tColor = Value
            lblHead.ForeColor = Value
        End Set
    End Property
    Private hColor As Color = Color.Silver
    Private bColor As Color = Color.FromKnownColor(KnownColor.InactiveCaptionText)
    Private fn As Font = New Font("Verdana", 8, FontStyle.Bold)
    Private tColor As Color = Color.Black
    <Category("Collapse")> _
    <Description("Text Hover Color")> _
    Public Property HeaderHoverColor() As Color
        Get
            Return Me.tHColor
        End Get
        Set(ByVal Value As Color)
            Me.tHColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Applied to the label only while the pointer is inside the header band; see the MouseMove
    ''' handler.
    ''' </summary>
    Private tHColor As Color = Color.Gray

    <Category("Collapse")> _
<Description("Height of expanded panel")> _
    Public Property MaxHeight() As Integer
        Get
            Return Me.zsMaxHeight
        End Get
        Set(ByVal Value As Integer)
            ' Neither resizes the panel nor re-clamps Speed. The new bound is used by the next
            ' animation.
            Me.zsMaxHeight = Value
        End Set
    End Property

    <Category("Collapse")> _
       <Description("Collapsing/Expanding Speed")> _
       Public Property Speed() As Integer
        Get
            Return Me.zsSpeed
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 1 through max minus min. With the defaults 100 and 29, a value of 500
            ' becomes 71 and a value of 0 becomes 1.
            If Value < 1 Then Value = 1
            If Value > Me.zsMaxHeight - Me.zsMinHeight Then Value = Me.zsMaxHeight - Me.zsMinHeight
            Me.zsSpeed = Value
        End Set
    End Property

    <Description("Indicates whether the panel is collapsed")> _
    <Category("Collapse")> _
    Public Property Collapsed() As Boolean
        Get
            Return Me.zsCollapsed
        End Get
        Set(ByVal Value As Boolean)
            ' The animation starts only on a real change; setting the current value again starts
            ' nothing. The arrow shows down when collapsed and up when expanded.
            If Value <> Me.zsCollapsed Then
                Me.zsCollapsed = Value
                StartAction()
            End If
            If Me.zsCollapsed Then
                picArrow.Image = My.Resources.down
            Else
                picArrow.Image = My.Resources.up
            End If
        End Set
    End Property
    <Category("Collapse")> _
    <Description("Header Background Color")> _
    Public Property HeaderBackgroundColor() As Color
        Get
            Return Me.hColor
        End Get
        Set(ByVal Value As Color)
            ' The colour, border width and border colour setters don't invalidate the control, so
            ' a change appears at the next repaint.
            Me.hColor = Value
        End Set
    End Property
    <Description("Body Background Color")> _
    <Category("Collapse")> _
    Public Property BodyBackgroundColor() As Color
        Get
            Return Me.bColor
        End Get
        Set(ByVal Value As Color)
            Me.bColor = Value
        End Set
    End Property
    <Description("Border Width")> _
<Category("Collapse")> _
    Public Property BorderWidth() As Double
        Get
            Return Me.bWidth
        End Get
        Set(ByVal Value As Double)
            Me.bWidth = Value
        End Set
    End Property
    Private bWidth As Double = 0.25
    <Category("Collapse")> _
    <Description("Border Color")> _
    Public Property BorderColor() As Color
        Get
            Return Me.borColor
        End Get
        Set(ByVal Value As Color)
            Me.borColor = Value
        End Set
    End Property
    Private borColor As Color = Color.White
    Private WithEvents picArrow As PictureBox
    Private WithEvents lblHead As Label
    ''' <summary>
    ''' These paths hold valid objects only during drawRect, which creates and disposes them.
    ''' </summary>
    Private headerOutline As GraphicsPath, bodyPath As GraphicsPath, headerPath As GraphicsPath
    Private Sub Gradient_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Me.drawRect(e.Graphics)
        ' The arrow is repositioned on each paint, keeping it 25 pixels from the right edge after
        ' any resize.
        picArrow.Left = Me.Width - 25
    End Sub

    ''' <summary>
    ''' This is the collapsed height. It bounds the animation and the Speed clamp, and is
    ''' overwritten by design-mode resizes of a collapsed panel.
    ''' </summary>
    Private zsMinHeight As Integer = 29
    Private zsMaxHeight As Integer = 100
    Private zsSpeed As Integer = 10
    Private zsCollapsed As Boolean
    Private inc As Integer = 1
    Public Event ActionStarted()
    Public Event ActionStopped()
    Public Event ActionTick()
    ''' <summary>
    ''' Stays True from StartAction until the timer reaches a bound, so the Resize handler ignores
    ''' height changes made by the animation.
    ''' </summary>
    Public Resizing As Boolean = False
    Friend WithEvents Timer1 As Timer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The direction comes from Collapsed: a collapsed panel shrinks, an expanded one grows.
    ''' </summary>
    Public Sub StartAction()
        If Me.zsCollapsed Then
            inc = -1
        Else
            inc = 1
        End If
        ' Calling this while the animation is running only changes the direction. The height
        ' continues from its current value.
        Me.Timer1.Start()
        Resizing = True
        RaiseEvent ActionStarted()
    End Sub
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Expanding from 29 with Speed 10 gives 39, 49 … 99, then 109. On the next tick 109 ≥ 100,
        ' so the timer stops and Height is set to 100. Collapsing from 100 goes 90 … 30, then 20,
        ' and is then set back to 29.
        If inc < 0 And Me.Height <= zsMinHeight Then
            Me.Timer1.Stop()
            Me.Height = zsMinHeight
            ' ActionStopped fires before Resizing is cleared. The snap to the bound above raises
            ' Resize while Resizing is still True, so that resize isn't stored as a new bound.
            RaiseEvent ActionStopped()
            Me.Resizing = False
        ElseIf inc > 0 And Me.Height >= zsMaxHeight Then
            Me.Timer1.Stop()
            Me.Height = zsMaxHeight
            RaiseEvent ActionStopped()
            Me.Resizing = False
        Else
            Me.Height += (inc * zsSpeed)
            RaiseEvent ActionTick()
        End If
    End Sub

    Public Sub New()
        Me.components = New System.ComponentModel.Container
        ' The timer is owned by the components container and ticks every 10 ms.
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1.Interval = 10
        ' The minimum height is 0, so the collapse steps may briefly go below zsMinHeight.
        Me.MinimumSize = New Size(100, 0)
        Me.picArrow = New PictureBox
        Me.picArrow.BackColor = Color.Transparent
        Me.picArrow.SizeMode = PictureBoxSizeMode.AutoSize
        Me.picArrow.Top = 6
        Me.picArrow.Image = My.Resources.up
        lblHead = New Label
        lblHead.Width = Me.Width - 20
        ' HeaderText is still Nothing here. The label gets real text only through the HeaderText
        ' setter.
        lblHead.Text = Me.HeaderText
        lblHead.Left = 10
        lblHead.Top = 8
        lblHead.ForeColor = Color.Black
        lblHead.BackColor = Color.Transparent
        lblHead.Font = fn
        Me.Controls.Add(picArrow)
        Me.Controls.Add(lblHead)
        ' User painting with double buffering lets drawRect repaint the whole control on every
        ' animation step.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        Me.UpdateStyles()
        Me.SuspendLayout()
        Me.ResumeLayout(False)

    End Sub
    Private Sub zsPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        lblHead.Width = Me.Width - 20
        ' In the designer, a drag outside an animation becomes the bound for the current state.
        ' Dragging an expanded panel to 150 sets MaxHeight to 150. A collapsed panel dragged above
        ' zsMaxHeight is cut back to it, and that nested Resize stores the cut height as
        ' zsMinHeight.
        If Me.DesignMode And Not Me.Resizing Then
            If Me.zsCollapsed Then
                Me.zsMinHeight = Me.Height
                If Me.Height > Me.zsMaxHeight Then Me.Height = Me.zsMaxHeight
            Else
                Me.zsMaxHeight = Me.Height
                If Me.Height < zsMinHeight Then Me.Height = zsMinHeight
            End If
        End If
        ' The drawn shape depends on the size, so the panel is repainted after every resize.
        Me.Refresh()
    End Sub
    Private Sub zsPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click, picArrow.Click, lblHead.Click
        ' MouseMove sets the hand cursor only inside the header band, so clicks on the body never
        ' toggle the panel.
        If Me.Cursor = Cursors.Hand Then Me.Collapsed = Not Me.Collapsed
    End Sub

    Private Sub zsPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove, picArrow.MouseMove, lblHead.MouseMove
        ' Matches the header band drawn by drawRect. For the label and the arrow, e.Location is in
        ' that child's own coordinates.
        Dim r As New Rectangle(2, 2, Me.Width - 4, 25)
        If e.Location.X > r.Left And e.Location.X < r.Right And e.Location.Y > r.Top And e.Location.Y < r.Bottom Then
            Me.Cursor = Cursors.Hand
            If Me.Collapsed Then
                picArrow.Image = My.Resources.down_over
            Else
                picArrow.Image = My.Resources.up_over
            End If
            lblHead.ForeColor = tHColor
        Else
            Me.Cursor = Cursors.Default
            If Me.Collapsed Then
                picArrow.Image = My.Resources.down
            Else
                picArrow.Image = My.Resources.up
            End If
            lblHead.ForeColor = tColor
        End If
    End Sub

    ''' <summary>
    ''' Leaving the panel for a child raises this handler, but the child's MouseMove then reapplies
    ''' the hover look.
    ''' </summary>
    Private Sub zsPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, picArrow.MouseLeave, lblHead.MouseLeave
        If Me.Collapsed Then
            picArrow.Image = My.Resources.down
        Else
            picArrow.Image = My.Resources.up
        End If
        lblHead.ForeColor = tColor
    End Sub

End Class

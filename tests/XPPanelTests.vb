''' <summary>
''' Exercises XPPanel inside a real, shown form, with a fresh form and panel built for each test and
''' released in Dispose. Protected input handlers are reached by reflection through Raise and
''' MoveOver, with y=10 landing in the header and y=60 in the body. Collapse and expand run while
''' PumpWhile keeps the message loop turning, and painted output is sampled through Pixel.
''' </summary>
Public Class XPPanelTests
    Implements IDisposable

    Private ReadOnly form As New Form
    Private ReadOnly panel As New Global.XPPanel.XPPanel

    Public Sub New()
        form.Controls.Add(panel)
        ' Showing the form and pumping once creates the handles and lays out the controls before
        ' any test reads sizes or colors.
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private ReadOnly Property HeaderLabel As Label
        Get
            ' Single throws unless the panel holds exactly one Label, so a missing or duplicated
            ' header label fails every test that uses it.
            Return panel.Controls.OfType(Of Label)().Single()
        End Get
    End Property

    Private Shared Sub Raise(target As Control, name As String, e As EventArgs)
        ' The method is looked up on Control but invoked on the target, so the panel's or label's
        ' own override of the handler is the one that runs.
        GetType(Control).GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {e})
    End Sub

    Private Shared Sub MoveOver(target As Control, x As Integer, y As Integer)
        Raise(target, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
    End Sub

    Private Sub PumpWhile(condition As Func(Of Boolean))
        ' The ten-second deadline keeps a stalled animation from hanging the run; the test's later
        ' asserts then report the failure.
        Dim deadline As Date = Date.Now.AddSeconds(10)
        Do
            Application.DoEvents()
        Loop While condition() AndAlso Date.Now < deadline
    End Sub

    Private Function Pixel(x As Integer, y As Integer) As Color
        ' DrawToBitmap paints the panel off-screen, so pixels can be read without depending on
        ' what the screen shows.
        Using bmp As New Bitmap(panel.Width, panel.Height)
            panel.DrawToBitmap(bmp, New Rectangle(0, 0, panel.Width, panel.Height))
            Return bmp.GetPixel(x, y)
        End Using
    End Function

    <Fact>
    Public Sub HeaderTextAndColorReachTheLabel()
        panel.HeaderText = "Details"
        panel.HeaderForeColor = Color.Red
        Assert.Equal("Details", HeaderLabel.Text)
        Assert.Equal(Color.Red, HeaderLabel.ForeColor)
    End Sub

    <Fact>
    Public Sub HoverOverTheHeaderOnly()
        panel.HeaderForeColor = Color.Black
        panel.HeaderHoverColor = Color.Red
        ' The label receives coordinates relative to itself, so (15, 10) over the label must also
        ' count as hovering the header.
        For Each target As Control In {panel, HeaderLabel}
            MoveOver(target, 15, 10)
            Assert.Equal(Cursors.Hand, panel.Cursor)
            Assert.Equal(Color.Red, HeaderLabel.ForeColor)
            MoveOver(panel, 15, 60)
            Assert.Equal(Cursors.Default, panel.Cursor)
            Assert.Equal(Color.Black, HeaderLabel.ForeColor)
        Next
        MoveOver(panel, 15, 10)
        ' Leaving while the header is hovered must restore the normal header color.
        Raise(panel, "OnMouseLeave", EventArgs.Empty)
        Assert.Equal(Color.Black, HeaderLabel.ForeColor)
    End Sub

    <Fact>
    Public Sub ClickTogglesOnlyOnTheHeader()
        MoveOver(panel, 15, 60)
        Raise(panel, "OnClick", EventArgs.Empty)
        Assert.False(panel.Collapsed)
        MoveOver(panel, 15, 10)
        Raise(panel, "OnClick", EventArgs.Empty)
        Assert.True(panel.Collapsed)
    End Sub

    <Fact>
    Public Sub CollapseAndExpandRunBetweenTheBounds()
        Dim events As New List(Of String)
        AddHandler panel.ActionStarted, Sub() events.Add("started")
        AddHandler panel.ActionTick, Sub() events.Add("tick")
        AddHandler panel.ActionStopped, Sub() events.Add("stopped")
        panel.MaxHeight = 120
        ' Speed is expected to be clamped to 1..91: 0 reads back as 1 and 1000 as 91.
        panel.Speed = 0
        Assert.Equal(1, panel.Speed)
        panel.Speed = 1000
        Assert.Equal(91, panel.Speed)
        panel.Speed = 10

        panel.Collapsed = True
        ' Resizing turns true as soon as Collapsed is set, and the height changes only while
        ' messages are pumped.
        Assert.True(panel.Resizing)
        PumpWhile(Function() panel.Resizing)
        ' Distinct keeps first-seen order, so this requires started before any tick and tick
        ' before stopped; Last rules out events after stopped.
        Assert.Equal({"started", "tick", "stopped"}, events.Distinct())
        Assert.Equal("stopped", events.Last())
        Assert.Equal(29, panel.Height)

        panel.Collapsed = False
        PumpWhile(Function() panel.Resizing)
        Assert.Equal(120, panel.Height)
    End Sub

    <Fact>
    Public Sub ReversingMidwayEndsExpanded()
        panel.Collapsed = True
        ' Waits until the height has moved off its starting 100, so the reversal happens
        ' mid-animation.
        PumpWhile(Function() panel.Height = 100)
        panel.Collapsed = False
        PumpWhile(Function() panel.Resizing)
        Assert.False(panel.Collapsed)
        Assert.Equal(100, panel.Height)
    End Sub

    <Fact>
    Public Sub ResizeWidensTheLabelAndSetsBoundsAtDesignTime()
        panel.Width = 300
        ' The header label is expected to be the panel width minus 20: 300 gives 280.
        Assert.Equal(280, HeaderLabel.Width)

        ' With DesignMode true, a Height set while expanded should become MaxHeight, and one set
        ' while collapsed should become the collapsed height.
        panel.Site = New DesignSite
        panel.Height = 150
        Assert.Equal(150, panel.MaxHeight)
        panel.Collapsed = True
        PumpWhile(Function() panel.Resizing)
        panel.Height = 50
        panel.Collapsed = False
        PumpWhile(Function() panel.Resizing)
        Assert.Equal(150, panel.Height)
        panel.Collapsed = True
        PumpWhile(Function() panel.Resizing)
        Assert.Equal(50, panel.Height)
    End Sub

    <Fact>
    Public Sub PaintingShowsHeaderColorAndBorder()
        panel.HeaderBackgroundColor = Color.Red
        Dim tint As Color = Pixel(panel.Width - 5, 15)
        Assert.True(tint.R > tint.B)
        panel.HeaderBackgroundColor = Color.Blue
        tint = Pixel(panel.Width - 5, 15)
        Assert.True(tint.B > tint.R)

        panel.BorderColor = Color.Red
        panel.BorderWidth = 2
        ' A 2-pixel border covers the row at Height-2; with width 0 that row must show something
        ' else.
        Assert.Equal(Color.Red.ToArgb(), Pixel(100, panel.Height - 2).ToArgb())
        panel.BorderWidth = 0
        Assert.NotEqual(Color.Red.ToArgb(), Pixel(100, panel.Height - 2).ToArgb())
    End Sub

    Private Class DesignSite
        Implements ISite

        Public ReadOnly Property Component As IComponent Implements ISite.Component
        Public ReadOnly Property Container As IContainer Implements ISite.Container
        Public Property Name As String Implements ISite.Name

        Public ReadOnly Property DesignMode As Boolean Implements ISite.DesignMode
            Get
                Return True
            End Get
        End Property

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Nothing
        End Function
    End Class
End Class

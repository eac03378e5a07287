''' <summary>
''' Tests NetResize's form-level services on a HostForm or a bare MDI parent: focus-change
''' reporting, the licence notice shown with the host, centring, restoring, fading and resolution
''' scaling, the gradient background, MDI child handling and detaching. Each test builds its own
''' form inside Using, and the FormTest base closes whatever stays open (such as the notice) and
''' fails the test on any handler exception. Checks that depend on window messages call Show and
''' then Pump, so the message loop runs before the assertions read state.
''' </summary>
Public Class FormTests
    Inherits FormTest

    <Fact>
    Public Sub FocusRaisesControlChangeFocus()
        Using f As New HostForm()
            Dim focused As New List(Of Control)
            ' Records every control that ControlChangeFocus reports, in the order reported.
            AddHandler f.NetResize1.ControlChangeFocus, Sub(s, e) focused.Add(e.Control)
            f.Show()
            Pump()
            ' Showing a form can put focus on its first control, so anything reported during Show
            ' is dropped before the two focus calls under test.
            focused.Clear()

            f.Button1.Focus()
            f.TextBox1.Focus()
            Pump()
            ' Exactly two entries are expected, and TextBox1 is reported itself even though it
            ' sits inside Panel1, so the nested control is named rather than its container.
            Assert.Equal(New Control() {f.Button1, f.TextBox1}, focused)
        End Using
    End Sub

    <Fact>
    Public Sub ShowingTheFormShowsTheLicenceNotice()
        Using f As New HostForm()
            f.Show()
            Pump()
            ' OpenForm scans Application.OpenForms by type, and Nothing here means no notice was
            ' shown.
            Dim notice As AboutForm = OpenForm(Of AboutForm)()
            Assert.NotNull(notice)
            ' The expected text comes from the file version of the assembly that defines
            ' NetResize, so the test follows whatever version the build stamps.
            Dim version As String = Diagnostics.FileVersionInfo.GetVersionInfo(GetType(NetResize).Assembly.Location).FileVersion
            Assert.Equal("Version " & version, notice.LabVersion.Text)
            ' The host form stays usable behind the notice.
            Assert.True(f.Enabled)

            ' Clicking OK must close the notice; the following check finds no AboutForm left open.
            notice.ButOK.PerformClick()
            Pump()
            Assert.Null(OpenForm(Of AboutForm)())
        End Using
    End Sub

    <Fact>
    Public Sub FormHelpersPlaceAndFadeTheForm()
        Using f As New HostForm()
            Dim area As Rectangle = Screen.FromControl(f).WorkingArea
            f.NetResize1.FormCenter()
            ' Compares the form's centre with the working area's centre; the tolerance of one
            ' allows for integer halving, e.g. a width of 401 gives 401 \ 2 = 200.
            Assert.InRange(f.Left + f.Width \ 2 - area.Width \ 2, -1, 1)
            Assert.InRange(f.Top + f.Height \ 2 - area.Height \ 2, -1, 1)

            Dim saved As Size = f.Size
            f.Size = New Size(700, 500)
            ' FormRestore must return the size saved before the change to 700x500.
            f.NetResize1.FormRestore()
            Assert.Equal(saved, f.Size)

            f.Show()
            Pump()
            ' The fades are checked with no Pump in between, so each call finishes before
            ' returning: a fade-out leaves the form hidden but back at Opacity 1.0, and a fade-in
            ' leaves it shown and fully opaque.
            f.NetResize1.FormFadeSpeed = 1
            f.NetResize1.FormFadeOut()
            Assert.False(f.Visible)
            Assert.Equal(1.0, f.Opacity)
            f.NetResize1.FormFadeIn()
            Assert.True(f.Visible)
            Assert.Equal(1.0, f.Opacity)
        End Using
    End Sub

    <Fact>
    Public Sub FormPlacementArithmetic()
        Using parent As New Form() With {.IsMdiContainer = True, .Size = New Size(1000, 700)}
            Dim child As New Form() With {.MdiParent = parent, .Size = New Size(400, 300)}
            Dim n As New NetResize(child)
            n.FormCenter()
            ' Centring uses the parent's full Size: (1000 − 400) / 2 = 300 and (700 − 300) / 2 =
            ' 200.
            Assert.Equal(New Point(300, 200), child.Location)

            Dim screenBounds As Rectangle = Screen.FromControl(child).Bounds
            n.ChangeFormResolution(800, 600)
            ' The size is scaled by screen size over design resolution; on a 1920x1080 screen, 400
            ' * 1920 \ 800 = 960 and 300 * 1080 \ 600 = 540.
            Assert.Equal(New Size(400 * screenBounds.Width \ 800, 300 * screenBounds.Height \ 600), child.Size)

            ' Speeds below 1 are stored as 1, so both 0 and -5 read back as 1.
            n.FormFadeSpeed = 0
            Assert.Equal(1, n.FormFadeSpeed)
            n.FormFadeSpeed = -5
            Assert.Equal(1, n.FormFadeSpeed)

            ' The original size becomes the minimum when the state is saved again.
            n.OriginalMinimumSize = True
            ' Assigning OriginalFormClientRectangle saves the state again, and with
            ' OriginalMinimumSize set this makes the restore size the minimum size.
            n.OriginalFormClientRectangle = Rectangle.Empty
            Assert.Equal(child.RestoreBounds.Size, child.MinimumSize)
        End Using
    End Sub

    <Fact>
    Public Sub GradientPaintsTheBackground()
        ' The bitmap matches the paint rectangle, so the gradient covers the whole image.
        Using f As New HostForm(), bitmap As New Bitmap(400, 300), g As Graphics = Graphics.FromImage(bitmap)
            f.NetResize1.GradientStartColor = Color.Red
            f.NetResize1.GradientEndColor = Color.Blue
            f.NetResize1.GradientMode = Drawing2D.LinearGradientMode.Vertical
            f.NetResize1.GradientEnabled = True

            ' Calling OnPaint through reflection with a Graphics over the bitmap captures the
            ' background painting without showing the form.
            Raise(f, "OnPaint", New PaintEventArgs(g, New Rectangle(0, 0, 400, 300)))
            ' Vertical mode runs from the start colour at the top to the end colour at the bottom;
            ' sampling two pixels in from each edge with loose thresholds allows for blending.
            Dim top As Color = bitmap.GetPixel(200, 2)
            Dim bottom As Color = bitmap.GetPixel(200, 297)
            Assert.True(top.R > 200 AndAlso top.B < 50)
            Assert.True(bottom.B > 200 AndAlso bottom.R < 50)
        End Using
    End Sub

    <Fact>
    Public Sub MdiChildIsShownAndSelected()
        Using parent As New Form() With {.IsMdiContainer = True, .Size = New Size(800, 600)}
            parent.Show()
            Pump()
            Dim first As New Form() With {.MdiParent = parent}
            Dim second As New Form() With {.MdiParent = parent}
            ' The children are created hidden; ShowForm must make each one visible.
            NetResize.ShowForm(first)
            NetResize.ShowForm(second)
            Pump()
            Assert.True(first.Visible)
            Assert.True(second.Visible)

            ' After second was shown last, first is behind it, so SelectForm has to bring it
            ' forward as the active child.
            NetResize.SelectForm(first)
            Pump()
            Assert.Same(first, parent.ActiveMdiChild)
        End Using
    End Sub

    <Fact>
    Public Sub DetachAndDisposeReleaseTheControls()
        Using f As New HostForm()
            Dim focused As New List(Of Control)
            AddHandler f.NetResize1.ControlChangeFocus, Sub(s, e) focused.Add(e.Control)
            ' Detaching clears ParentForm and the stored originals (read as Point.Empty), and a
            ' later resize leaves Button1 at its designer bounds.
            f.NetResize1.ParentControl = Nothing
            Assert.Null(f.NetResize1.ParentForm)
            Assert.Equal(Point.Empty, f.NetResize1.OriginalControlLocation(f.Button1))
            f.ClientSize = New Size(800, 600)
            Assert.Equal(New Rectangle(40, 30, 80, 24), f.Button1.Bounds)

            f.Show()
            Pump()
            f.Button1.Focus()
            ' No focus change is reported once the component is detached.
            Assert.Empty(focused)

            f.NetResize1.Dispose()
            Assert.True(f.NetResize1.IsDisposed)
        End Using
    End Sub

End Class

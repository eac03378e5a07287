''' <summary>
''' Tests NetResize's proportional layout: when the host's client size changes, each control's
''' bounds and font are scaled from stored originals by the width and height ratios against the base
''' size, and nested children follow their container's client area. Other tests cover when a pass
''' runs at all (during initialisation, while minimised, while disabled), docked containers,
''' per-control settings, exclusion lists, veto events, controls added or removed at run time, and
''' the composited style of the extended mode. Each test sets ClientSize and reads bounds straight
''' away, so a pass runs synchronously from the size change.
''' </summary>
Public Class LayoutTests
    Inherits FormTest

    <Fact>
    Public Sub ControlsFollowTheClientSize()
        Using f As New HostForm()
            Dim events As New List(Of String)
            ' The four handlers log the names of the form-level events so their order within a
            ' single pass can be checked.
            AddHandler f.NetResize1.BeforeFormResize, Sub(s, e) events.Add("BeforeFormResize")
            AddHandler f.NetResize1.BeforeFormResizing, Sub(s, e) events.Add("BeforeFormResizing")
            AddHandler f.NetResize1.AfterFormResizing, Sub(s, e) events.Add("AfterFormResizing")
            AddHandler f.NetResize1.AfterFormResize, Sub(s, e) events.Add("AfterFormResize")

            ' Against the 400x300 base, 800 / 400 gives a width ratio of 2.0 and 450 / 300 a
            ' height ratio of 1.5; the font ratio follows the smaller one, 1.5.
            f.ClientSize = New Size(800, 450)
            ' One size change raises each of the four events once, in this order.
            Assert.Equal({"BeforeFormResize", "BeforeFormResizing", "AfterFormResizing", "AfterFormResize"}, events)
            Assert.Equal(2.0F, f.NetResize1.CurrentRatioWidth)
            Assert.Equal(1.5F, f.NetResize1.CurrentRatioHeight)
            Assert.Equal(1.5F, f.NetResize1.CurrentRatioFont)
            ' Button1 (40, 30, 80, 24) becomes (80, 45, 160, 36) under ratios of 2.0 and 1.5.
            Assert.Equal(New Rectangle(80, 45, 160, 36), f.Button1.Bounds)
            ' Panel1 (200, 100, 160, 120) becomes (400, 150, 320, 180), and because its client
            ' area grows by the same ratios, TextBox1 (10, 10, 100, 20) becomes (20, 15, 200, 30).
            Assert.Equal(New Rectangle(400, 150, 320, 180), f.Panel1.Bounds)
            ' The child follows its panel's own client area.
            Assert.Equal(New Rectangle(20, 15, 200, 30), f.TextBox1.Bounds)

            ' Going back to the base size gives the exact designer bounds, because each pass
            ' scales from the stored originals rather than the current bounds, so rounding does
            ' not build up.
            f.ClientSize = New Size(400, 300)
            Assert.Equal(New Rectangle(40, 30, 80, 24), f.Button1.Bounds)
            Assert.Equal(New Rectangle(200, 100, 160, 120), f.Panel1.Bounds)
            Assert.Equal(New Rectangle(10, 10, 100, 20), f.TextBox1.Bounds)
        End Using
    End Sub

    <Fact>
    Public Sub HostedAtRunTime()
        Using f As New Form()
            Dim button As New Button() With {.Bounds = New Rectangle(40, 30, 80, 24)}
            f.Controls.Add(button)
            ' This constructor attaches at once with no BeginInit/EndInit and sets the form's
            ' outer Size to 500x400; the client size at that point becomes the base.
            Dim n As New NetResize(f, 500, 400)
            Assert.Same(f, n.ParentForm)
            Assert.Equal(New Size(500, 400), f.Size)

            ' Doubling the client size doubles the button: (40, 30, 80, 24) becomes (80, 60, 160,
            ' 48).
            f.ClientSize = New Size(f.ClientSize.Width * 2, f.ClientSize.Height * 2)
            Assert.Equal(New Rectangle(80, 60, 160, 48), button.Bounds)
        End Using
    End Sub

    <Fact>
    Public Sub ResizePassesOnlyWhenAllowed()
        Using f As New Form()
            Dim components As New System.ComponentModel.Container()
            Dim n As New NetResize(components)
            Dim button As New Button() With {.Bounds = New Rectangle(40, 30, 80, 24)}
            ' Between BeginInit and EndInit no pass runs, whatever size changes happen.
            CType(n, System.ComponentModel.ISupportInitialize).BeginInit()
            n.ParentControl = f
            f.Controls.Add(button)
            f.ClientSize = New Size(400, 300)
            ' Nothing moves before EndInit.
            f.ClientSize = New Size(800, 600)
            Assert.Equal(New Rectangle(40, 30, 80, 24), button.Bounds)
            ' The originals are taken here, at the current client size of 800x600, not at the
            ' 400x300 set earlier.
            CType(n, System.ComponentModel.ISupportInitialize).EndInit()

            ' A minimized window is skipped.
            f.WindowState = FormWindowState.Minimized
            f.ClientSize = New Size(1600, 1200)
            Assert.Equal(New Rectangle(40, 30, 80, 24), button.Bounds)
            f.WindowState = FormWindowState.Normal

            ' Disabled, the ratios are kept but nothing moves until it is enabled again.
            n.Enabled = False
            f.ClientSize = New Size(1200, 900)
            Assert.Equal(New Rectangle(40, 30, 80, 24), button.Bounds)
            n.Enabled = True
            ' Enabling again runs a pass at once: 1200 / 800 = 1.5 and 900 / 600 = 1.5 against the
            ' size at EndInit, so (40, 30, 80, 24) becomes (60, 45, 120, 36).
            Assert.Equal(New Rectangle(60, 45, 120, 36), button.Bounds)
            ' The Using covers only the form, so the container is disposed here to release
            ' NetResize.
            components.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub DockedChildrenNarrowTheClientArea()
        Using f As New Form(), n As New NetResize()
            Dim host As New Panel() With {.Size = New Size(800, 600)}
            host.Controls.Add(New Panel() With {.Dock = DockStyle.Left, .Width = 200})
            host.Controls.Add(New Panel() With {.Dock = DockStyle.Top, .Height = 50})
            host.Controls.Add(New Panel() With {.Dock = DockStyle.Right, .Width = 100})
            host.Controls.Add(New Panel() With {.Dock = DockStyle.Bottom, .Height = 30})
            host.Controls.Add(New Panel() With {.Dock = DockStyle.Fill})
            ' Each edge-docked panel takes its width or height off the area: x = 200, y = 50,
            ' width = 800 − 200 − 100 = 500 and height = 600 − 50 − 30 = 520; the Fill panel does
            ' not narrow it.
            Assert.Equal(New Rectangle(200, 50, 500, 520), n.GetClientArea(host, New Rectangle(0, 0, 800, 600), False))
            ' With no control, the given rectangle comes back unchanged.
            Assert.Equal(New Rectangle(0, 0, 800, 600), n.GetClientArea(Nothing, New Rectangle(0, 0, 800, 600), False))

            ' A panel docked to the left keeps its children's horizontal place and size.
            Dim side As New Panel() With {.Dock = DockStyle.Left, .Width = 100, .Name = "Side"}
            Dim button As New Button() With {.Bounds = New Rectangle(10, 8, 60, 24)}
            side.Controls.Add(button)
            f.ClientSize = New Size(400, 300)
            f.Controls.Add(side)
            ' Attaches with the 400x300 client size as the base.
            Dim hosted As New NetResize(f)
            f.ClientSize = New Size(800, 600)
            Assert.Equal(New Rectangle(0, 0, 100, 600), side.Bounds)
            ' Docking gives the side panel the full new height of 600 and keeps its width of 100;
            ' inside it the button keeps x = 10 and width = 60 but doubles vertically, from 8 to
            ' 16 and from 24 to 48.
            Assert.Equal(New Rectangle(10, 16, 60, 48), button.Bounds)
        End Using
    End Sub

    <Fact>
    Public Sub PerControlSettingsOverrideTheDefaults()
        Using f As New HostForm()
            Assert.True(f.NetResize1.CanExtend(f.Button1))
            ' The host form itself does not count as extendable, while a child button does.
            Assert.False(f.NetResize1.CanExtend(f))
            ' HostForm never sets AutoEllipsis, so the True read here comes from attaching the
            ' label.
            Assert.True(f.Label1.AutoEllipsis)
            Assert.True(f.NetResize1.GetResizeTextBoxMultiline(f.TextBox1))

            f.NetResize1.SetResizeControl(f.Button1, False)
            f.NetResize1.SetResizeFont(f.Label1, False)
            f.NetResize1.SetResizeChildren(f.Panel1, False)
            ' Replaces Label1's stored original (designer value (40, 80)); the pass then scales
            ' (50, 90) to (100, 180).
            f.NetResize1.OriginalControlLocation(f.Label1) = New Point(50, 90)
            Assert.False(f.NetResize1.GetResizeControl(f.Button1))
            Assert.False(f.NetResize1.GetResizeFont(f.Label1))
            Assert.False(f.NetResize1.GetResizeChildren(f.Panel1))

            f.ClientSize = New Size(800, 600)
            Assert.Equal(New Rectangle(40, 30, 80, 24), f.Button1.Bounds)
            Assert.Equal(New Point(100, 180), f.Label1.Location)
            ' With font resizing off, the label's font stays at its unscaled size while its
            ' location is still scaled.
            Assert.Equal(8.25F, f.Label1.Font.Size)
            ' With child resizing off for Panel1, TextBox1 keeps its location and width even
            ' though Panel1 itself doubles to 320x240.
            Assert.Equal(New Point(10, 10), f.TextBox1.Location)
            Assert.Equal(100, f.TextBox1.Width)
            Assert.Equal(New Size(320, 240), f.Panel1.Size)
        End Using
    End Sub

    <Fact>
    Public Sub ExcludedControlsKeepTheirBounds()
        Using f As New HostForm()
            ' Excluding Panel1 with erAll keeps both the panel and its TextBox at their designer
            ' bounds, while the sibling Button1 still doubles.
            f.NetResize1.ExcludedResizeCtrl(f.Panel1, NetResize.ExcludedResizeEnum.erAll) = True
            f.ClientSize = New Size(800, 600)
            Assert.Equal(New Rectangle(200, 100, 160, 120), f.Panel1.Bounds)
            Assert.Equal(New Rectangle(10, 10, 100, 20), f.TextBox1.Bounds)
            Assert.Equal(New Rectangle(80, 60, 160, 48), f.Button1.Bounds)
        End Using
    End Sub

    <Fact>
    Public Sub ExclusionListsTakeChildrenAndLetThemGo()
        Using f As New HostForm()
            Dim n As NetResize = f.NetResize1
            n.ExcludedResizeCtrl(f.Panel1, NetResize.ExcludedResizeEnum.erAll) = True
            ' Adding Panel1 with erAll also puts its child TextBox1 into the control exclusion
            ' list.
            Assert.True(n.ExcludedResizeCtrl(f.TextBox1, NetResize.ExcludedResizeEnum.erAll))
            ' ExcludedResize needs both lists.
            Assert.False(n.ExcludedResize(f.Panel1, NetResize.ExcludedResizeEnum.erAll))
            n.ExcludedResizeFont(f.Panel1, NetResize.ExcludedResizeEnum.erAll) = True
            ' Once Panel1 is in the font list as well, ExcludedResize reports it as excluded.
            Assert.True(n.ExcludedResize(f.Panel1, NetResize.ExcludedResizeEnum.erAll))

            ' Removal takes the children out of both lists.
            n.ExcludedResize(f.Panel1, NetResize.ExcludedResizeEnum.erAll) = False
            Assert.False(n.ExcludedResizeCtrl(f.TextBox1, NetResize.ExcludedResizeEnum.erAll))
            Assert.False(n.ExcludedResizeFont(f.TextBox1, NetResize.ExcludedResizeEnum.erAll))

            ' erChildren leaves the control itself out.
            n.ExcludedResizeFont(f.Panel1, NetResize.ExcludedResizeEnum.erChildren) = True
            ' With erChildren, only Panel1's children enter the font list and the panel itself
            ' does not.
            Assert.False(n.ExcludedResizeFont(f.Panel1, NetResize.ExcludedResizeEnum.erChildren))
            Assert.True(n.ExcludedResizeFont(f.TextBox1, NetResize.ExcludedResizeEnum.erChildren))
        End Using
    End Sub

    <Fact>
    Public Sub BeforeControlResizeCanVetoAndAfterReports()
        Using f As New HostForm()
            Dim after As New Dictionary(Of Control, AfterControlResizeEventArgs)
            AddHandler f.NetResize1.BeforeControlResize,
                Sub(s, e)
                    ' The two vetoes are independent: Button1 keeps its bounds but not its font
                    ' scaling, and Label1 keeps its font but its bounds still scale.
                    If e.Control Is f.Button1 Then e.CtrlResize = False
                    If e.Control Is f.Label1 Then e.FontResize = False
                End Sub
            AddHandler f.NetResize1.AfterControlResize, Sub(s, e) after(e.Control) = e

            f.ClientSize = New Size(800, 600)
            Assert.Equal(New Rectangle(40, 30, 80, 24), f.Button1.Bounds)
            ' Label1 (40, 80, 100, 20) doubled at 800x600 gives (80, 160, 200, 40).
            Assert.Equal(New Rectangle(80, 160, 200, 40), f.Label1.Bounds)
            Assert.Equal(8.25F, f.Label1.Font.Size)
            ' AfterControlResize reports each control's flags as left by the veto, along with the
            ' pass's ratios, here 600 / 300 = 2.0 for height.
            Assert.False(after(f.Button1).CtrlResize)
            Assert.True(after(f.Button1).FontResize)
            Assert.False(after(f.Label1).FontResize)
            Assert.Equal(2.0F, after(f.Label1).RatioHeight)
        End Using
    End Sub

    <Fact>
    Public Sub ControlsAddedAtRunTimeAreAttached()
        Using f As New HostForm()
            Dim button As New Button() With {.Name = "Button2", .Bounds = New Rectangle(10, 200, 50, 20)}
            f.Controls.Add(button)
            f.ClientSize = New Size(800, 600)
            ' A control added after attaching is attached too: its bounds at add time, (10, 200,
            ' 50, 20), become its original and are doubled.
            Assert.Equal(New Rectangle(20, 400, 100, 40), button.Bounds)

            f.Controls.Remove(button)
            ' Removing the control detaches it: its stored original size reads as Size.Empty, and
            ' the next pass leaves it where it was.
            Assert.Equal(Size.Empty, f.NetResize1.OriginalControlSize(button))
            f.ClientSize = New Size(400, 300)
            Assert.Equal(New Rectangle(20, 400, 100, 40), button.Bounds)
        End Using
    End Sub

    <Fact>
    Public Sub ChangesBeforeLoadBecomeTheOriginals()
        Using f As New HostForm()
            f.Button1.Location = New Point(60, 30)
            f.ClientSize = New Size(800, 600)
            ' Before the form loads, moving Button1 updates its original, so (60, 30) doubles to
            ' (120, 60).
            Assert.Equal(New Point(120, 60), f.Button1.Location)

            ' Once the form is loaded, only NetResize places the controls.
            f.Show()
            f.Button1.Location = New Point(5, 5)
            f.NetResize1.Refresh()
            ' After Show, a manual move is not taken as a new original, so Refresh puts the button
            ' back at the doubled stored original.
            Assert.Equal(New Point(120, 60), f.Button1.Location)
        End Using
    End Sub

    <Fact>
    Public Sub ExtendedModeHoldsTheCompositedStyleDuringAPass()
        ' The extended window style bit that this test checks on Panel1.
        Const WS_EX_COMPOSITED As Integer = &H2000000
        Using f As New HostForm()
            f.Show()
            Pump()
            Dim composited As Boolean = False
            AddHandler f.NetResize1.BeforeFormResizing,
                Sub(s, e) composited = (NativeMethods.GetWindowLong(f.Panel1.Handle, -20).ToInt32() And WS_EX_COMPOSITED) <> 0

            f.ClientSize = New Size(800, 600)
            Assert.True(composited)
            ' The style is present during the pass and cleared again once the pass ends.
            Assert.Equal(0, NativeMethods.GetWindowLong(f.Panel1.Handle, -20).ToInt32() And WS_EX_COMPOSITED)
            Assert.Equal(New Rectangle(80, 60, 160, 48), f.Button1.Bounds)

            ' A pass that is not enabled leaves the hosts composited; the next pass still takes
            ' them back.
            f.NetResize1.Enabled = False
            f.ClientSize = New Size(600, 450)
            f.NetResize1.Enabled = True
            Assert.Equal(0, NativeMethods.GetWindowLong(f.Panel1.Handle, -20).ToInt32() And WS_EX_COMPOSITED)

            ' Standard mode never sets the style, and the layout still returns exactly to the
            ' designer bounds.
            f.NetResize1.ResizeMode = NetResize.ResizeModeEnum.rmStandard
            f.ClientSize = New Size(400, 300)
            Assert.False(composited)
            Assert.Equal(New Rectangle(40, 30, 80, 24), f.Button1.Bounds)
        End Using
    End Sub

End Class

''' <summary>
''' Checks how NetResize scales fonts and control sizes on a hosted form as the client size, the
''' font scale percent and the DPI settings change. Most tests build a HostForm, change its client
''' size and compare font and item sizes with fixed expected values. Two tests use a bare NetResize
''' and call its scaling helpers directly. The last test shows the form and answers the font scale
''' dialog from an Application.Idle handler, opening it both by method and by key press.
''' </summary>
Public Class FontTests
    Inherits FormTest

    <Fact>
    Public Sub FontsFollowTheSmallerRatio()
        Using f As New HostForm()
            f.ClientSize = New Size(800, 450)
            ' The expected value is the unscaled 8.25 times 1.5, rounded to 12.38.
            Assert.Equal(12.38F, f.Button1.Font.Size)

            f.NetResize1.FontScalePercent = 50
            ' At 50 percent only half the growth is kept: 8.25 times 1.25 gives 10.31.
            Assert.Equal(10.31F, f.Button1.Font.Size)

            f.ClientSize = New Size(400, 300)
            Assert.Equal(8.25F, f.Button1.Font.Size)
        End Using
    End Sub

    <Fact>
    Public Sub TabsAndBorderlessBoxesScaleTheirOwnWay()
        Using f As New HostForm()
            Dim tabs As New TabControl() With {.Name = "Tabs", .Bounds = New Rectangle(10, 150, 180, 100), .SizeMode = TabSizeMode.Fixed, .ItemSize = New Size(60, 20)}
            tabs.TabPages.Add("One")
            Dim plain As New TextBox() With {.Name = "Plain", .Bounds = New Rectangle(200, 10, 80, 20), .Multiline = True}
            Dim borderless As New TextBox() With {.Name = "Borderless", .Bounds = New Rectangle(200, 40, 80, 20), .Multiline = True, .BorderStyle = BorderStyle.None}
            f.Controls.AddRange(New Control() {tabs, plain, borderless})

            f.ClientSize = New Size(800, 450)
            ' The fixed item size 60 by 20 scales by its own width and height factors, 2 and 1.5,
            ' giving 120 by 30.
            Assert.Equal(New Size(120, 30), tabs.ItemSize)
            Assert.Equal(12.38F, plain.Font.Size)
            ' A borderless multiline box gets a smaller font than a bordered one at the same size.
            Assert.True(borderless.Font.Size < plain.Font.Size)
            ' A fractional width factor scales the tab width as it is, not rounded.
            f.ClientSize = New Size(600, 450)
            Assert.Equal(New Size(90, 30), tabs.ItemSize)
        End Using
    End Sub

    <Fact>
    Public Sub DpiFactorScalesFontsAtTheDesignSize()
        Using f As New HostForm()
            Dim factor As Single = f.NetResize1.DPIFontFactor
            f.NetResize1.DPIDesignValue = f.NetResize1.DPIDesignValue * 2
            ' Doubling the design DPI value doubles the factor, and fonts follow it without a
            ' resize.
            Assert.Equal(factor * 2, f.NetResize1.DPIFontFactor)
            Assert.Equal(8.25F * factor * 2, f.Button1.Font.Size)
            ' The text box in the panel keeps its own original, not the font it inherits.
            Assert.Equal(8.25F * factor * 2, f.TextBox1.Font.Size)

            f.NetResize1.DPIAutoResize = False
            ' Switching DPI resizing off puts the fonts back at their unscaled size.
            Assert.Equal(8.25F, f.Button1.Font.Size)
            Assert.Equal(8.25F, f.TextBox1.Font.Size)
        End Using
    End Sub

    <Fact>
    Public Sub ScaledValuesGrowByThePercentAndRound()
        Using n As New NetResize()
            Assert.Equal(15.0F, n.ScaleValue(10, 1.5F))
            ' 3 times 1.333 is 3.999, which comes back rounded to 4.
            Assert.Equal(4.0F, n.ScaleValue(3, 1.333F))
            ' DblToInt drops the fraction toward zero, so 2.7 gives 2 and -2.7 gives -2.
            Assert.Equal(2, n.DblToInt(2.7))
            Assert.Equal(-2, n.DblToInt(-2.7))

            n.FontScalePercent = 50
            ' At 50 percent only half the growth is added: 10 plus half of 5 gives 12.5.
            Assert.Equal(12.5F, n.ScaleValue(10, 1.5F))
            ' Shrinking is not touched by the percent.
            Assert.Equal(5.0F, n.ScaleValue(10, 0.5F))

            ' Only 0 to 100 is taken.
            n.FontScalePercent = 150
            n.FontScalePercent = -1
            ' Out-of-range assignments are ignored, and the earlier 50 stays.
            Assert.Equal(50, n.FontScalePercent)
        End Using
    End Sub

    <Fact>
    Public Sub ScaledFontIsNothingWhenThereIsNothingToChange()
        Using n As New NetResize(), font As New Font(FontFamily.GenericSansSerif, 8.25F)
            ' Nothing comes back for a missing font, a size that is zero, negative or NaN, or an
            ' unchanged size.
            Assert.Null(n.GetScaledFont(Nothing, 10))
            Assert.Null(n.GetScaledFont(font, 0))
            Assert.Null(n.GetScaledFont(font, -1))
            Assert.Null(n.GetScaledFont(font, Single.NaN))
            Assert.Null(n.GetScaledFont(font, 8.25F))

            n.DisableFontsCache = True
            Dim first As Font = n.GetScaledFont(font, 12)
            Assert.Equal(12.0F, first.Size)
            Assert.Equal(font.Style, first.Style)
            ' With the cache off, each call builds a new Font object.
            Assert.NotSame(first, n.GetScaledFont(font, 12))
        End Using
    End Sub

    <Fact>
    Public Sub GridAndListFollowTheirSwitches()
        Using f As New HostForm()
            Dim grid As New DataGridView() With {.Name = "Grid", .Bounds = New Rectangle(10, 150, 150, 100)}
            grid.Columns.Add("Name", "Name")
            Dim list As New ListView() With {.Name = "List", .Bounds = New Rectangle(200, 10, 150, 80), .View = View.Details}
            list.Columns.Add("Item", 80)
            f.Controls.AddRange(New Control() {grid, list})
            Dim cellFont As Single = grid.DefaultCellStyle.Font.Size

            f.NetResize1.DataGridViewAutoResize = True
            f.NetResize1.ListViewAutoResizeCols = ColumnHeaderAutoResizeStyle.None
            f.NetResize1.ListViewAutoResize = True
            f.ClientSize = New Size(800, 600)
            Assert.Equal(cellFont * 2, grid.DefaultCellStyle.Font.Size)
            ' With the ListView resize style None, the 80 wide column is scaled by the width
            ' factor to 160 instead of being fitted to its content.
            Assert.Equal(160, list.Columns(0).Width)
            Assert.Equal(16.5F, list.Font.Size)
        End Using
    End Sub

    <Fact>
    Public Sub FontScaleDialogSetsThePercent()
        Using f As New HostForm()
            f.Show()
            Pump()
            Dim opened As New List(Of Double)
            Dim onIdle As EventHandler =
                Sub(s, e)
                    ' FontScaleShowDialog waits while the dialog is open, and this handler drives
                    ' the dialog during that wait; until the dialog is visible it does nothing.
                    Dim dialog As FontScaleDialog = OpenForm(Of FontScaleDialog)()
                    If dialog Is Nothing OrElse Not dialog.Visible Then Return
                    opened.Add(dialog.Opacity)
                    dialog.TrkScale.Value = 50
                    dialog.ButOK.PerformClick()
                End Sub
            AddHandler Application.Idle, onIdle

            f.NetResize1.FontScaleShowDialog()
            Assert.Equal(50, f.NetResize1.FontScalePercent)

            f.NetResize1.FontScalePercent = 100
            f.NetResize1.FontScaleDialogGlassed = False
            ' Ctrl+Shift+Z matches the default shortcut held in _fontScaleShortcutKeys.
            Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Shift Or Keys.Z))
            Assert.Equal(50, f.NetResize1.FontScalePercent)

            f.NetResize1.FontScaleDialogEnabled = False
            Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Shift Or Keys.Z))
            RemoveHandler Application.Idle, onIdle
            ' Only two openings are recorded: 0.9 opacity with the glass effect, then 1.0 without
            ' it. The disabled dialog never opens.
            Assert.Equal({0.9, 1.0}, opened)
        End Using
    End Sub

End Class

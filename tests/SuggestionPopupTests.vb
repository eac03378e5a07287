''' <summary>
''' Tests the suggestion list for multiline text boxes that use completion. TypeInto puts such a box
''' on a shown form, types into it and raises a key-up, after which a SuggestionPopup is found among
''' the open forms. Key handling runs through the box's OnKeyDown and OnKeyUp, called by reflection.
''' Closing on another application's activation is tested by sending WM_ACTIVATEAPP straight to the
''' popup's WndProc. The same checks are applied to an AutoCompleteDropDown attached to a plain
''' form.
''' </summary>
Public Class SuggestionPopupTests
    Inherits FormTest

    ''' <summary>
    ''' Adds a multiline box with completion to a shown form and types text into it.
    ''' </summary>
    Private Shared Function TypeInto(f As Form, entries As String(), text As String) As TextBox
        ' Multiline with Suggest and a custom source is the combination IsAutoCompleteCompatible
        ' accepts.
        Dim box As New TextBox() With {.Name = "Completing", .Multiline = True, .Bounds = New Rectangle(10, 150, 150, 40),
                                       .AutoCompleteMode = AutoCompleteMode.Suggest, .AutoCompleteSource = AutoCompleteSource.CustomSource}
        box.AutoCompleteCustomSource.AddRange(entries)
        f.Controls.Add(box)
        ' The form has to be shown and its messages pumped before Focus can move focus to the box.
        f.Show()
        Pump()
        box.Focus()
        box.Text = text
        ' The text is set directly and the list is then refreshed through a key-up, raised here
        ' with an ordinary letter key.
        Raise(box, "OnKeyUp", New KeyEventArgs(Keys.A))
        Pump()
        Return box
    End Function

    ''' <summary>
    ''' Hands the popup the message a window gets when another application takes activation. The
    ''' list is then closed: Return goes to the box, and the next key opens the list again.
    ''' </summary>
    Private Shared Sub AssertClosedByAnotherApplication(popup As Form, box As TextBox)
        Const WM_ACTIVATEAPP As Integer = &H1C
        ' With wParam zero, WM_ACTIVATEAPP tells the window that its application is losing
        ' activation.
        popup.GetType().GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(popup, New Object() {Message.Create(popup.Handle, WM_ACTIVATEAPP, IntPtr.Zero, IntPtr.Zero)})
        Assert.False(popup.Visible)
        Dim enter As New KeyEventArgs(Keys.Return)
        Raise(box, "OnKeyDown", enter)
        ' With the list closed, Return is not suppressed, so the box handles it itself.
        Assert.False(enter.SuppressKeyPress)
        Raise(box, "OnKeyUp", New KeyEventArgs(Keys.A))
        Assert.True(popup.Visible)
    End Sub

    <Fact>
    Public Sub TypingListsTheMatchingEntries()
        Using f As New HostForm()
            TypeInto(f, {"apple", "apricot", "banana"}, "ap")
            Dim popup As SuggestionPopup = OpenForm(Of SuggestionPopup)()
            Assert.True(popup.Visible)
            ' Prefix matching on "ap" keeps apple and apricot but not banana, and the first match
            ' is preselected.
            Assert.Equal({"apple", "apricot"}, popup.Lst.Items.Cast(Of String)())
            Assert.Equal(0, popup.Lst.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub KeysMoveWithinTheListAndClose()
        Using f As New HostForm()
            ' Thirty entries, "a01" to "a30", all of which match "a".
            Dim entries As String() = Enumerable.Range(1, 30).Select(Function(i) "a" & i.ToString("00")).ToArray()
            Dim box As TextBox = TypeInto(f, entries, "a")
            Dim popup As SuggestionPopup = OpenForm(Of SuggestionPopup)()
            Dim list As ListBox = popup.Lst
            ' The number of rows the list shows at once, which the paging steps are measured
            ' against.
            Dim rows As Integer = list.Height \ list.ItemHeight
            Dim press As Action(Of Keys) = Sub(k) Raise(box, "OnKeyDown", New KeyEventArgs(k))

            ' Up at the first entry stays at 0, and Down moves one row.
            press(Keys.Up)
            Assert.Equal(0, list.SelectedIndex)
            press(Keys.Down)
            Assert.Equal(1, list.SelectedIndex)
            press(Keys.PageDown)
            ' From index 1, one PageDown lands on index rows; three more stop at the last entry,
            ' 29, and Down there stays at 29.
            Assert.Equal(rows, list.SelectedIndex)
            For i As Integer = 1 To 3
                press(Keys.PageDown)
            Next
            Assert.Equal(29, list.SelectedIndex)
            press(Keys.Down)
            Assert.Equal(29, list.SelectedIndex)
            press(Keys.PageUp)
            ' From 29, one PageUp lands on 29 − rows − 1, and two more stop at 0.
            Assert.Equal(29 - rows - 1, list.SelectedIndex)
            press(Keys.PageUp)
            press(Keys.PageUp)
            Assert.Equal(0, list.SelectedIndex)

            ' Escape is handled on key-up and closes the list; the next key-up opens it again.
            Raise(box, "OnKeyUp", New KeyEventArgs(Keys.Escape))
            Assert.False(popup.Visible)

            box.Text = "a"
            Raise(box, "OnKeyUp", New KeyEventArgs(Keys.A))
            Assert.True(popup.Visible)
            Dim enter As New KeyEventArgs(Keys.Return)
            Raise(box, "OnKeyDown", enter)
            ' Return while the list is open is suppressed, so no line break reaches the box, and
            ' the list closes.
            Assert.True(enter.SuppressKeyPress)
            Assert.False(popup.Visible)

            box.Text = "a"
            Raise(box, "OnKeyUp", New KeyEventArgs(Keys.A))
            AssertClosedByAnotherApplication(popup, box)
        End Using
    End Sub

    <Fact>
    Public Sub DropDownOfTheSecondPartTakesTheChosenEntry()
        Using f As New Form()
            Dim box As TextBox = TypeInto(f, {"apple", "apricot", "banana"}, "ap")
            ' Attaches the drop-down to a box on a plain form; the key-up after it lists the
            ' matches in the drop-down.
            Dim dropDown As New AutoCompleteUi.AutoCompleteDropDown(box)
            Raise(box, "OnKeyUp", New KeyEventArgs(Keys.A))
            Assert.Equal({"apple", "apricot"}, dropDown.Suggestions.Items.Cast(Of String)())

            Raise(box, "OnKeyDown", New KeyEventArgs(Keys.Down))
            ' Down moves to the second match, and Return writes "apricot" into the box and closes
            ' the drop-down.
            Raise(box, "OnKeyDown", New KeyEventArgs(Keys.Return))
            Assert.False(dropDown.Visible)
            Assert.Equal("apricot", box.Text)

            Raise(box, "OnKeyUp", New KeyEventArgs(Keys.A))
            AssertClosedByAnotherApplication(dropDown, box)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyMultilineBoxesWithoutScrollBarsAreServed()
        Using box As New TextBox() With {.Multiline = True, .AutoCompleteMode = AutoCompleteMode.Suggest}
            ' A box qualifies when it is multiline, has no scroll bars and uses a mode other than
            ' None; a single-line box fails even with Append.
            Assert.True(SuggestionPopup.IsAutoCompleteCompatible(box))
            box.ScrollBars = ScrollBars.Vertical
            Assert.False(SuggestionPopup.IsAutoCompleteCompatible(box))
            box.ScrollBars = ScrollBars.None
            box.AutoCompleteMode = AutoCompleteMode.None
            Assert.False(SuggestionPopup.IsAutoCompleteCompatible(box))
            box.AutoCompleteMode = AutoCompleteMode.Append
            box.Multiline = False
            Assert.False(SuggestionPopup.IsAutoCompleteCompatible(box))
        End Using
    End Sub

End Class

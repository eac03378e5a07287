' Shows a list of auto-complete suggestions below or above a text box and keeps it in step with
' typing. Key-up events in the box go to ContinueFilter, which calls FillDropDown. FillDropDown
' gathers matches through GetMatchingItems and GetMatchingSystemItems from the file system,
' registry lists or the box's custom source, then sizes and places the list with ResizeDropDown
' and shows it owned by the box's form. Key-down events move the selection or pick a row. Changes
' to the box or its form (move, resize, focus loss, disabling, hiding, font) call CloseUp. The
' flags IsVisible, IsClosed, IsSettingText and m_IsChangingVisibility are shared by all handlers
' and stop work after closing or a nested fill or close.
Imports System.IO
Imports System.Runtime.InteropServices

Friend Class AutoCompleteDropDown
    ''' <summary>
    ''' Window message numbers checked in WndProc: the application activation change and the
    ''' non-client activation that paints the frame as active or inactive.
    ''' </summary>
    Private Const WM_ACTIVATEAPP As Integer = &H1C
    Private Const WM_NCACTIVATE As Integer = &H86
    ''' <summary>
    ''' When fewer than this many rows fit below the box and there is more room above it,
    ''' ResizeDropDown places the list above instead.
    ''' </summary>
    Private Const MinVisibleItems As Integer = 3
    ''' <summary>
    ''' Caps the list height at this many rows, however many items there are.
    ''' </summary>
    Private Const MaxVisibleItems As Integer = 15
    ''' <summary>
    ''' Set once the form has closed or been disposed; most handlers check it so they don't act on
    ''' the box afterwards.
    ''' </summary>
    Private IsClosed As Boolean = False
    ''' <summary>
    ''' Tracks whether the list is shown: FillDropDown sets it after Show, and CloseUp clears it
    ''' before Hide.
    ''' </summary>
    Private IsVisible As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles m_TextBox clauses attach when a box is assigned and
    ''' detach when the field is set to Nothing.
    ''' </summary>
    Private WithEvents m_TextBox As TextBox = Nothing
    ''' <summary>
    ''' Matches for the current pass: GetMatchingItems refills it and FillDropDown copies it into
    ''' the Suggestions items.
    ''' </summary>
    Private TextBoxAutoCompleteList As List(Of String) = New List(Of String)()
    ''' <summary>
    ''' Guard for FillDropDown; while it is True, a nested call does nothing.
    ''' </summary>
    Private IsSettingText As Boolean = False
    ''' <summary>
    ''' Guard for CloseUp, so events raised by Hide or by focus changes during a close return at
    ''' once.
    ''' </summary>
    Private m_IsChangingVisibility As Boolean = False
    ''' <summary>
    ''' Text saved when the box's window handle is destroyed and written back when a new handle is
    ''' created.
    ''' </summary>
    Private m_SavedText As String = Nothing

    ''' <summary>
    '''  Retrieves a bit mask representing the currently available disk drives.
    ''' </summary>
    ''' <returns>
    ''' Returns a 32-bit value. Each bit that is set represents a valid drive number
    ''' (bit 0 represents drive A:\, bit 1 represents drive B:\, and so on).
    ''' </returns>
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function GetLogicalDrives() As Integer
    End Function

    ''' <summary>
    ''' Assigning the box to the WithEvents field hooks up all of its handlers below.
    ''' </summary>
    Public Sub New(ByVal txtbox As TextBox)
        InitializeComponent()
        Me.m_TextBox = txtbox
    End Sub

    ''' <summary>
    ''' Double-clicking a row copies its first line into the box, puts the caret after the last
    ''' character, and closes the list with focus returned to the box.
    ''' </summary>
    Private Sub Suggestions_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles Suggestions.DoubleClick
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            If Me.Suggestions.SelectedIndex > -1 Then
                Me.m_TextBox.Text = GetTextForIndex(Me.Suggestions.SelectedIndex)
                Me.m_TextBox.SelectionStart = Me.m_TextBox.Text.Length + 1
            End If

            CloseUp(True)
        End If
    End Sub

    ''' <summary>
    ''' With the list itself focused, unmodified Enter or Space picks the selected row as a
    ''' double-click does. The key press is suppressed so no newline or space is typed. With no
    ''' selection the list just closes.
    ''' </summary>
    Private Sub Suggestions_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Suggestions.KeyDown
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Space Then
                    e.Handled = True
                    e.SuppressKeyPress = True

                    If Me.Suggestions.SelectedIndex > -1 Then
                        Me.m_TextBox.Text = GetTextForIndex(Me.Suggestions.SelectedIndex)
                        Me.m_TextBox.SelectionStart = Me.m_TextBox.Text.Length + 1
                    End If

                    CloseUp(True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A disposed text box closes the drop-down form with it.
    ''' </summary>
    Private Sub m_TextBox_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.Disposed
        If Not Me.IsClosed Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Disabling the box closes the list without refocusing, since a disabled box can't take focus.
    ''' </summary>
    Private Sub m_TextBox_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.EnabledChanged
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            If Not Me.m_TextBox.Enabled Then
                CloseUp(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' While the list shows, the box keeps the keyboard focus, and these keys move the list
    ''' selection; Handled stops them from also acting on the caret.
    ''' </summary>
    Private Sub m_TextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_TextBox.KeyDown
        If Not Me.IsClosed Then
            If Me.IsVisible Then
                If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                    Select Case e.KeyCode
                        Case Keys.Enter
                            If e.KeyCode = Keys.Enter Then
                                e.Handled = True
                                e.SuppressKeyPress = True

                                ' Enter with a selection copies the row's first line into the box;
                                ' with no selection it only closes the list.
                                If Me.Suggestions.SelectedIndex > -1 Then
                                    Me.m_TextBox.Text = GetTextForIndex(Me.Suggestions.SelectedIndex)
                                    Me.m_TextBox.SelectionStart = Me.m_TextBox.Text.Length + 1
                                End If

                                CloseUp(True)
                            End If
                            Exit Select

                        Case Keys.Up
                            e.Handled = True
                            e.SuppressKeyPress = False
                            ' Up stops at the first row; Down below stops at the last row.
                            If Me.Suggestions.SelectedIndex > 0 Then
                                Suggestions.SelectedIndex -= 1
                            End If
                            Exit Select

                        Case Keys.Down
                            e.Handled = True
                            e.SuppressKeyPress = False
                            If Me.Suggestions.SelectedIndex < Me.Suggestions.Items.Count - 1 Then
                                Suggestions.SelectedIndex += 1
                            End If
                            Exit Select

                        Case Keys.PageUp
                            e.Handled = True
                            e.SuppressKeyPress = False
                            If Me.Suggestions.SelectedIndex > 0 Then
                                ' A page is the number of whole rows that fit, less one; \ binds
                                ' tighter than -. For example, Height 150 and ItemHeight 15 give
                                ' 150 \ 15 - 1 = 9, so PageUp from row 4 targets -5 and is clamped
                                ' to row 0.
                                Dim index As Integer = Me.Suggestions.SelectedIndex - Me.Suggestions.Height \ Me.Suggestions.ItemHeight - 1
                                If index < 0 Then
                                    index = 0
                                End If

                                Me.Suggestions.SelectedIndex = index
                            End If
                            Exit Select

                        Case Keys.PageDown
                            e.Handled = True
                            e.SuppressKeyPress = False
                            If Me.Suggestions.SelectedIndex < Me.Suggestions.Items.Count - 1 Then
                                ' Uses the same page size downward: from row 3 with 9 rows per
                                ' page the target is 12, cut to Items.Count - 1 when the list is
                                ' shorter.
                                Dim index As Integer = Me.Suggestions.SelectedIndex + Me.Suggestions.Height \ Me.Suggestions.ItemHeight - 1
                                If index > Me.Suggestions.Items.Count - 1 Then
                                    index = Me.Suggestions.Items.Count - 1
                                End If

                                Me.Suggestions.SelectedIndex = index
                            End If
                            Exit Select
                    End Select
                End If
            ElseIf e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                ' With the list hidden, Alt+Down opens it with every candidate (showAll) and
                ' without appending text (noAppend).
                Select Case e.KeyCode
                    Case Keys.Down
                        ' Focus returns False when the box can't take focus, and then nothing
                        ' opens.
                        If Me.m_TextBox.Focus() Then
                            e.Handled = True
                            e.SuppressKeyPress = False
                            Me.FillDropDown(True, True)
                        End If
                        Exit Select
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moving the box would leave the list misplaced, so the list closes instead of following it.
    ''' </summary>
    Private Sub m_TextBox_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.LocationChanged
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            CloseUp(True)
        End If
    End Sub

    ''' <summary>
    ''' The list stays open when focus went to the list itself, such as when a row is clicked before
    ''' a double-click.
    ''' </summary>
    Private Sub m_TextBox_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.LostFocus
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            If Not Suggestions.Focused Then
                CloseUp(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A read-only box can't take a suggestion, so the list closes without refocusing.
    ''' </summary>
    Private Sub m_TextBox_ReadOnlyChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.ReadOnlyChanged
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            If Me.m_TextBox.ReadOnly Then
                CloseUp(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A resized box would no longer match the list's width and position, so the list closes.
    ''' </summary>
    Private Sub m_TextBox_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.SizeChanged
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            CloseUp(True)
        End If
    End Sub

    Private Sub m_TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.TextChanged
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            ' Clearing the text closes the list.
            If Me.m_TextBox Is Nothing OrElse Me.m_TextBox.Text.Length = 0 Then
                CloseUp(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hiding the box closes the list without refocusing.
    ''' </summary>
    Private Sub m_TextBox_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.VisibleChanged
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            If Not Me.m_TextBox.Visible Then
                CloseUp(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The list stays drawn as active while it is showing. When the frame is told to paint inactive
    ''' (WParam 0), a repaint as active is posted back. When another application takes activation
    ''' (WM_ACTIVATEAPP with WParam 0), the list is closed up without taking the focus back.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base handling runs first, so each message keeps its normal effect and the steps
        ' below only add to it.
        MyBase.WndProc(m)

        If Me.IsVisible Then
            If m.Msg = WM_NCACTIVATE Then
                If m.WParam.Equals(IntPtr.Zero) Then
                    ' PostMessage queues the message, so the repaint as active comes after the
                    ' current message has been processed.
                    NativeMethods.PostMessage(Me.Handle, WM_NCACTIVATE, New IntPtr(1), IntPtr.Zero)
                End If
            ElseIf m.Msg = WM_ACTIVATEAPP Then
                If m.WParam.Equals(IntPtr.Zero) Then
                    If Not Me.IsClosed Then
                        CloseUp(False)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' True lets Show display the list without activating it, so the box's form stays active and
    ''' the box keeps the caret while the user types.
    ''' </summary>
    Protected Overrides Readonly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Converts client coordinates of hWnd to screen coordinates with the native call; when the
    ''' call returns 0 the input point comes back unchanged.
    ''' </summary>
    Private Function ClientPointToScreen(ByVal hWnd As IntPtr, ByVal x As Integer, ByVal y As Integer) As Point
        Dim result As Point
        Dim pt As Point = New Point()
        pt.X = x
        pt.Y = y
        If NativeMethods.ClientToScreen(hWnd, pt) <> 0 Then
            result = New Point(pt.X, pt.Y)
        Else
            result = New Point(x, y)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Rebuilds and shows the list: showAll lists every candidate whatever the text, and noAppend
    ''' stops auto-appending in the box. When there is no text and no showAll, no match, or Append
    ''' mode, an open list closes and a closed one stays closed.
    ''' </summary>
    Private Sub FillDropDown(ByVal showAll As Boolean, ByVal noAppend As Boolean)
        If Not Me.IsSettingText Then
            Me.IsSettingText = True

            If showAll OrElse Me.m_TextBox.Text.Length > 0 Then

                ' Find items matching the criteria...
                GetMatchingItems(showAll, noAppend)

                ' Check if the list contains any matching items to show.
                If TextBoxAutoCompleteList.Count > 0 AndAlso Me.m_TextBox.AutoCompleteMode <> AutoCompleteMode.Append Then
                    ' BeginUpdate and EndUpdate wrap the refill so the list redraws once.
                    Suggestions.BeginUpdate()
                    Suggestions.Font = m_TextBox.Font

                    Suggestions.Items.Clear()
                    ' Items must be in place before ResizeDropDown, which sizes the list from the
                    ' item count and the measured item text in this font.
                    Suggestions.Items.AddRange(TextBoxAutoCompleteList.ToArray())

                    ' Resize the list window for the items.
                    ResizeDropDown()

                    ' Select the first potential item.
                    Suggestions.SelectedIndex = 0
                    Suggestions.EndUpdate()

                    If Not Me.IsVisible Then
                        If (Not Me.m_TextBox Is Nothing) Then

                            Dim parentForm As Form = m_TextBox.FindForm()
                            If Not parentForm Is Nothing Then
                                ' The move and resize events of the box's form, and of its MDI
                                ' parent for an MDI child, close the list; CloseUp removes the
                                ' same handlers.
                                AddHandler parentForm.LocationChanged, New EventHandler(AddressOf form_LocationChanged)
                                AddHandler parentForm.SizeChanged, New EventHandler(AddressOf form_SizeChanged)
                                If parentForm.IsMdiChild Then
                                    AddHandler parentForm.MdiParent.LocationChanged, New EventHandler(AddressOf form_LocationChanged)
                                    AddHandler parentForm.MdiParent.SizeChanged, New EventHandler(AddressOf form_SizeChanged)
                                End If
                            End If

                            ' Shown owned by the box's form, so it stays above that form; with
                            ' ShowWithoutActivation the focus stays in the box.
                            Me.Show(Me.m_TextBox.FindForm())

                            Me.IsVisible = True
                            If Me.m_TextBox.IsHandleCreated Then
                                ' A window property, named by a resource string, is set on the
                                ' box's handle while the list shows; CloseUp and FormClosed remove
                                ' it.
                                NativeMethods.SetProp(Me.m_TextBox.Handle, ResourceStrings.ReadString(106), New IntPtr(1))
                            End If
                        End If
                    End If

                    If Me.IsVisible Then
                        ' Focus goes back to the box after each fill, so typing continues there.
                        Me.m_TextBox.Focus()
                    End If
                ElseIf Me.IsVisible Then
                    ' No items to show so close up...
                    CloseUp(True)
                End If
            ElseIf Me.IsVisible Then
                ' There is no text typed in, so close up...
                CloseUp(True)
            End If

            ' Cleared at the end so the next fill can run.
            Me.IsSettingText = False
        End If
    End Sub
    ''' <summary>
    ''' Fills TextBoxAutoCompleteList for the box's AutoCompleteSource and sorts it. In Append or
    ''' SuggestAppend mode it may also complete the box's text with the first match. When
    ''' IsDropDownEnabled is False nothing changes, and the list keeps what it held.
    ''' </summary>
    Private Sub GetMatchingItems(ByVal showAll As Boolean, ByVal noAppend As Boolean)
        If IsDropDownEnabled(Me.m_TextBox) Then
            Me.TextBoxAutoCompleteList.Clear()
            Dim source As AutoCompleteSource = Me.m_TextBox.AutoCompleteSource
            ' With showAll the search text is empty, and every item matches because any string
            ' starts with "". Otherwise the text is upper-cased once here, and IsMatch relies on
            ' that.
            Dim strSearchText As String = If(showAll, String.Empty, Me.m_TextBox.Text.ToUpperInvariant())

            ' Combined sources are expanded into their parts; AllUrl covers only the history and
            ' recently-used lists.
            If source = AutoCompleteSource.AllSystemSources Then
                GetMatchingSystemItems(AutoCompleteSource.FileSystem, strSearchText)
                GetMatchingSystemItems(AutoCompleteSource.HistoryList, strSearchText)
                GetMatchingSystemItems(AutoCompleteSource.RecentlyUsedList, strSearchText)
            ElseIf source = AutoCompleteSource.AllUrl Then
                GetMatchingSystemItems(AutoCompleteSource.HistoryList, strSearchText)
                GetMatchingSystemItems(AutoCompleteSource.RecentlyUsedList, strSearchText)
            Else
                GetMatchingSystemItems(source, strSearchText)
            End If

            ' Sorted with the default string comparer, so items from several sources are
            ' interleaved and the first row is the first in sort order, not the first found.
            TextBoxAutoCompleteList.Sort()

            If (Not showAll) Then
                If TextBoxAutoCompleteList.Count > 0 Then
                    If (Me.m_TextBox.AutoCompleteMode = AutoCompleteMode.Append OrElse Me.m_TextBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend) Then
                        ' noAppend is True after Backspace, Delete or Cancel, and for Alt+Down.
                        ' No text is appended then, so a deleted suffix is not put straight back.
                        If (Not noAppend) Then
                            ' Fill the content with the first potential and
                            ' Select the added characters.
                            Dim startPos As Integer = Me.m_TextBox.Text.Length
                            ' For example, typed "c:\wi" (length 5) with first match "C:\Windows"
                            ' makes the text "C:\Windows" with the casing of the match. Characters
                            ' 5 to 9 ("ndows") are selected, so the next keystroke replaces them.
                            Me.m_TextBox.Text = GetTextWithoutNewLine(TextBoxAutoCompleteList(0))
                            Me.m_TextBox.SelectionStart = startPos
                            Me.m_TextBox.SelectionLength = Me.m_TextBox.Text.Length - startPos
                        End If
                    End If
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Adds the entries of one source that start with searchText, ignoring case. An exception from
    ''' a source, such as a missing or unreadable folder, is swallowed, and the items added before
    ''' it stay in the list.
    ''' </summary>
    Private Sub GetMatchingSystemItems(ByVal textBoxAutocompleteSource As AutoCompleteSource, ByVal searchText As String)
        Try
            Select Case textBoxAutocompleteSource

                Case AutoCompleteSource.FileSystem
                    If String.IsNullOrEmpty(searchText) Then
                        ' With an empty search (showAll), the root of the drive holding the system
                        ' folder is listed: "C:\Windows\system32" gives "C:\" through Left(MyPath,
                        ' 3).
                        Dim MyPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.System)

                        TextBoxAutoCompleteList.AddRange(Directory.GetFileSystemEntries(Strings.Left(MyPath, 3)))
                    Else
                        ' Typed text is searched only when it looks like a path on a present drive
                        ' or a UNC path. For example "C:\Pro" gives folder "C:\" and pattern
                        ' "Pro*", and each result is checked again with IsMatch against the whole
                        ' upper-cased text.
                        If IsPath(Me.m_TextBox.Text) Then
                        Dim folder As String = Path.GetDirectoryName(Me.m_TextBox.Text)
                        Dim searchname As String = Path.GetFileName(Me.m_TextBox.Text)
                        Dim fileItems As String() = Directory.GetFileSystemEntries(folder, searchname & "*")
                        For Each fileItem As String In fileItems
                            If IsMatch(fileItem, searchText) Then
                                TextBoxAutoCompleteList.Add(fileItem)
                            End If
                        Next
                        End If
                    End If

                ' Works as the FileSystem case but lists directories only.
                Case AutoCompleteSource.FileSystemDirectories
                    If String.IsNullOrEmpty(searchText) Then
                        Dim MyPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.System)

                        TextBoxAutoCompleteList.AddRange(Directory.GetDirectories(Strings.Left(MyPath, 3)))
                    Else
                        If IsPath(Me.m_TextBox.Text) Then
                        Dim folder As String = Path.GetDirectoryName(Me.m_TextBox.Text)
                        Dim searchname As String = Path.GetFileName(Me.m_TextBox.Text)
                        Dim fileItems As String() = Directory.GetDirectories(folder, searchname & "*")
                        For Each fileItem As String In fileItems
                            If IsMatch(fileItem, searchText) Then
                                TextBoxAutoCompleteList.Add(fileItem)
                            End If
                        Next
                        End If
                    End If

                Case AutoCompleteSource.HistoryList
                    ' Reads the data of every value under this key in the current user's registry;
                    ' with an empty search every entry matches.
                    Dim values As String() = GetRegistryEntries("Software\Microsoft\Internet Explorer\TypedURLs")
                    For Each value As String In values
                        If IsMatch(value, searchText) Then
                            TextBoxAutoCompleteList.Add(value)
                        End If
                    Next

                Case AutoCompleteSource.RecentlyUsedList
                    ' The key path comes from a resource string, and its values are filtered the
                    ' same way.
                    Dim values As String() = GetRegistryEntries(ResourceStrings.ReadString(251))
                    For Each value As String In values
                        If IsMatch(value, searchText) Then
                            TextBoxAutoCompleteList.Add(value)
                        End If
                    Next

                Case AutoCompleteSource.CustomSource
                    ' Walk the custom list, skipping non-matching items.
                    For Each value As String In Me.m_TextBox.AutoCompleteCustomSource
                        If IsMatch(value, searchText) Then
                            TextBoxAutoCompleteList.Add(value)
                        End If
                    Next

                Case AutoCompleteSource.FileSystem Or AutoCompleteSource.HistoryList

            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Upper-cases the item text and tests it against a prefix that must already be upper-case:
    ''' "Apple" matches "AP" but not "ap".
    ''' </summary>
    Private Function IsMatch(ByVal itemText As String, ByVal searchText As String) As Boolean
        Dim upperText As String = itemText.ToUpperInvariant()

        Return upperText.StartsWith(searchText)
    End Function
    ''' <summary>
    ''' True for text of the form X:\ whose drive letter, read from the box's text, is A to Z and
    ''' present in GetRootDrives. Otherwise it is True for anything Uri parses as UNC, such as
    ''' \\server\share. A parse failure or any other text gives False.
    ''' </summary>
    Private Function IsPath(ByVal value As String) As Boolean
        If value.Length >= 3 AndAlso Mid(value, 2, 1) = ":" AndAlso Mid(value, 3, 1) = "\" Then
            Dim driveLetter As String = Mid(Me.m_TextBox.Text, 1, 1).ToUpperInvariant()
            If "ABCDEFGHIJKLMNOPQRSTUVWXYZ".Contains(driveLetter) Then
                Dim drives As String() = GetRootDrives()
                Return GetIndexInList(drives, driveLetter) <> -1
            End If
        Else
            Try
                ' Check for a UNC filepath
                Dim uri As New Uri(value)
                Return uri.IsUnc
            Catch ex As Exception
            End Try
        End If

        Return False
    End Function
    ''' <summary>
    ''' Returns the data of each value under subKey in the order GetValueNames reports them. A
    ''' missing key gives zero names, so result(-1) is an empty array, and a value that can't be
    ''' read gives an empty string.
    ''' </summary>
    Private Function GetRegistryEntries(ByVal subKey As String) As String()
        Dim valueNames As String() = GetRegistryValueNames(subKey)
        Dim result(valueNames.Length - 1) As String
        For index As Integer = 0 To valueNames.Length - 1
            result(index) = GetRegistryValue(subKey, valueNames(index))
        Next
        Return result
    End Function
    ''' <summary>
    ''' Opens the key read-only (False) and returns the value converted with CStr. It returns
    ''' String.Empty when the key or value is missing or the read throws. The Finally block closes
    ''' the keys on every path, including the early Return.
    ''' </summary>
    Private Function GetRegistryValue(ByVal subKey As String, ByVal valueName As String) As String

        Dim currentUser As Microsoft.Win32.RegistryKey = Nothing  ' Read-only
        Dim openedKey As Microsoft.Win32.RegistryKey = Nothing

        Dim result As String = String.Empty
        Try
            currentUser = Microsoft.Win32.Registry.CurrentUser
            If Not currentUser Is Nothing Then
                openedKey = currentUser.OpenSubKey(subKey, False)
                If Not openedKey Is Nothing Then
                    result = CStr(openedKey.GetValue(valueName, String.Empty))
                    Return result
                End If
            End If
        Catch ex As Exception
        Finally
            If Not openedKey Is Nothing Then
                openedKey.Close()
                openedKey = Nothing
            End If

            If Not currentUser Is Nothing Then
                currentUser.Close()
                currentUser = Nothing
            End If
        End Try

        Return result
    End Function
    ''' <summary>
    ''' Follows the same pattern as GetRegistryValue and returns the value names, or an empty array
    ''' when the key is missing or the read throws.
    ''' </summary>
    Private Function GetRegistryValueNames(ByVal subKey As String) As String()
        Dim currentUser As Microsoft.Win32.RegistryKey = Nothing  ' Read-only
        Dim openedKey As Microsoft.Win32.RegistryKey = Nothing

        Dim result As String() = New String() {}
        Try
            currentUser = Microsoft.Win32.Registry.CurrentUser
            openedKey = currentUser.OpenSubKey(subKey, False)
            If Not openedKey Is Nothing Then
                result = openedKey.GetValueNames()
            End If

            Return result
        Catch ex As Exception
        Finally
            If Not openedKey Is Nothing Then
                openedKey.Close()
                openedKey = Nothing
            End If

            If Not currentUser Is Nothing Then
                currentUser.Close()
                currentUser = Nothing
            End If
        End Try

        Return result
    End Function

    Private Function GetRootDrives() As String()
        ' count starts at -1 so the first drive found lands at index 0; ReDim Preserve grows the
        ' array by one for each set bit.
        Dim count As Integer = -1
        Dim result As String() = New String() {}
        Dim bitMask As Integer = GetLogicalDrives()

        ' Bits 0 to 25 stand for the letters A to Z. For example, mask 12 (binary 1100) gives
        ' {"C", "D"}.
        For i As Integer = 0 To 25
            If (2 ^ i And bitMask) = 2 ^ i Then
                count += 1
                ReDim Preserve result(count)
                result(count) = Chr(65 + i)
            End If
        Next i

        Return result
    End Function


    ''' <summary>
    ''' Case-insensitive search that returns the first matching index and skips Nothing entries. A
    ''' null or empty item, or no match, gives -1.
    ''' </summary>
    Private Function GetIndexInList(ByVal compareWith As String(), ByVal itemToCompare As String) As Integer
        If Not String.IsNullOrEmpty(itemToCompare) Then
            Dim compareText As String = itemToCompare.ToUpperInvariant()

            For index As Integer = 0 To compareWith.Length - 1
                If Not compareWith(index) Is Nothing Then
                    If compareWith(index).ToUpperInvariant() = compareText Then
                        Return index
                    End If
                End If
            Next
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Appends each non-empty value not yet present (case-insensitive) to resultList. ReDim
    ''' Preserve makes a new, longer array, so the caller must use the returned one. For example,
    ''' {"A"} with {"a", "B", ""} returns {"A", "B"}.
    ''' </summary>
    Private Function CombineLists(ByVal resultList As String(), ByVal valuesToAdd As String()) As String()
        For Each value As String In valuesToAdd
            If Not String.IsNullOrEmpty(value) Then
                If GetIndexInList(resultList, value) = -1 Then
                    ReDim Preserve resultList(resultList.Length)
                    resultList(resultList.Length - 1) = value
                End If
            End If
        Next

        Return resultList
    End Function
    ''' <summary>
    ''' True only for a multiline box with no scroll bars and an AutoCompleteMode other than None.
    ''' </summary>
    Public Shared Function IsDropDownEnabled(ByVal box As TextBox) As Boolean
        If box.Multiline AndAlso box.ScrollBars = System.Windows.Forms.ScrollBars.None Then

            If box.AutoCompleteMode <> AutoCompleteMode.None Then
                Return True
            End If
        End If

        Return False
    End Function
    ''' <summary>
    ''' Places and sizes the form in screen coordinates from the box's bounds. Left is set before
    ''' GetDropDownWidth because that method reads it to clip at the screen's right edge.
    ''' </summary>
    Private Sub ResizeDropDown()
        ' Bounds are in the parent's client coordinates, so the parent converts them to the
        ' screen.
        Dim boundsCalc As Rectangle = m_TextBox.Parent.RectangleToScreen(m_TextBox.Bounds)
        Dim targetScreen As Screen = Screen.FromPoint(boundsCalc.Location)
        If targetScreen Is Nothing Then
            ' shouldn't happen
            targetScreen = Screen.PrimaryScreen
        End If
        Dim screenRect As Rectangle = targetScreen.Bounds
        ' The first height is for the position below the box and is cut at the screen bottom.
        Dim dropHeight As Integer = GetDropDownHeight(screenRect, True, boundsCalc)

        Me.Left = boundsCalc.Left
        Me.Width = GetDropDownWidth(screenRect)

        ' The list goes below the text box when there is more room below than above it, or when
        ' at least three rows fit below. Otherwise it goes above, with its height cut at the
        ' screen top.
        If screenRect.Bottom - boundsCalc.Bottom > boundsCalc.Top - screenRect.Top OrElse dropHeight >= CalcItemsHeight(MinVisibleItems) Then
            ' show drop down BELOW text box (this is default)
            Me.Top = boundsCalc.Top + boundsCalc.Height
            Me.Height = dropHeight
            ' NOTE: left & width already set above
        Else
            ' show drop down ABOVE text box
            ' first, adjust height if necessary
            dropHeight = GetDropDownHeight(screenRect, False, boundsCalc)
            ' For example, a box from 1040 to 1060 on a screen from 0 to 1080, with 10 rows of 16
            ' and a 1-pixel border: below leaves 20, less than 48 for three rows, so the list goes
            ' above with height 162 and Top 878.
            Me.Top = boundsCalc.Top - dropHeight
            Me.Height = dropHeight
        End If
    End Sub

    ''' <summary>
    ''' Takes the item count capped at MaxVisibleItems plus a border top and bottom, then cuts the
    ''' result so the list ends at the screen edge. For example, 20 items at ItemHeight 16 with a
    ''' 1-pixel border give 15 * 16 + 2 = 242; below a box ending at 900 on a screen ending at 1080,
    ''' this is cut to 180.
    ''' </summary>
    Private Function GetDropDownHeight(ByVal screenRect As Rectangle, ByVal bBelow As Boolean, ByVal boundsCalc As Rectangle) As Integer
        Dim dropHeight As Integer = CalcItemsHeight(Math.Min(MaxVisibleItems, Suggestions.Items.Count))
        dropHeight += GetBorderSize().Height * 2
        ' check if there's enough space below/above and adjust
        If bBelow Then
            Dim maxHeight As Integer = screenRect.Bottom
            If boundsCalc.Bottom + dropHeight > maxHeight Then
                dropHeight = maxHeight - boundsCalc.Bottom
            End If
        Else
            Dim minHeight As Integer = screenRect.Top
            If boundsCalc.Top - dropHeight < minHeight Then
                dropHeight = boundsCalc.Top - minHeight
            End If
        End If

        Return dropHeight
    End Function

    ''' <summary>
    ''' Fits the widest item, measured with a trailing space, plus both borders. The result is never
    ''' narrower than the box and is cut so the list ends 3 pixels inside the screen's right edge.
    ''' </summary>
    Private Function GetDropDownWidth(ByVal screenRect As Rectangle) As Integer
        Dim wd As Integer = 0
        Dim bufferWidth As Integer = GetBorderSize().Width * 2
        Using gr As Graphics = Suggestions.CreateGraphics()
            For i As Integer = 0 To Suggestions.Items.Count - 1
                wd = Math.Max(wd, CInt(gr.MeasureString(Suggestions.Items(i).ToString() & " ", Suggestions.Font).Width) + bufferWidth)
            Next
        End Using

        Dim textBoxWidth As Integer = m_TextBox.Width

        ' set to parent text box width if lower than the minimal width
        If wd < textBoxWidth Then
            wd = textBoxWidth
        End If

        Dim maxWidth As Integer = screenRect.Right - 3
        If Me.Left + wd > maxWidth Then
            wd = maxWidth - Me.Left
        End If

        Return wd
    End Function

    Public Function GetBorderSize() As System.Drawing.Size
        Return SystemInformation.BorderSize
    End Function

    ''' <summary>
    ''' Height of itemCount rows, used for the list height and for the three-row placement test.
    ''' </summary>
    Private Function CalcItemsHeight(ByVal itemCount As Integer) As Integer
        Return Suggestions.ItemHeight * itemCount
    End Function
    ''' <summary>
    ''' Hides the list and removes what FillDropDown set up: the window property and the form event
    ''' handlers. With refocus True, focus returns to the box when its handle exists and it is
    ''' visible, enabled and writable.
    ''' </summary>
    Private Sub CloseUp(ByVal refocus As Boolean)
        If Not Me.m_IsChangingVisibility Then
            Me.m_IsChangingVisibility = True

            If Me.IsVisible Then
                Me.IsVisible = False
                Me.Hide()

                If Not Me.m_TextBox Is Nothing Then
                    If Me.m_TextBox.IsHandleCreated Then
                        NativeMethods.RemoveProp(Me.m_TextBox.Handle, ResourceStrings.ReadString(106))
                    End If

                    Dim parentForm As Form = Me.m_TextBox.FindForm()
                    If parentForm IsNot Nothing Then
                        ' RemoveHandler with a new delegate removes the earlier handler, since
                        ' delegates for the same method on the same object compare equal.
                        RemoveHandler parentForm.LocationChanged, New EventHandler(AddressOf form_LocationChanged)
                        RemoveHandler parentForm.SizeChanged, New EventHandler(AddressOf form_SizeChanged)
                        If parentForm.IsMdiChild Then
                            RemoveHandler parentForm.MdiParent.LocationChanged, New EventHandler(AddressOf form_LocationChanged)
                            RemoveHandler parentForm.MdiParent.SizeChanged, New EventHandler(AddressOf form_SizeChanged)
                        End If
                    End If
                End If

                If refocus Then
                    If (Not Me.m_TextBox Is Nothing) AndAlso Me.m_TextBox.IsHandleCreated AndAlso Me.m_TextBox.Visible AndAlso Me.m_TextBox.Enabled AndAlso Not Me.m_TextBox.ReadOnly Then
                        Me.m_TextBox.Focus()
                    End If
                End If

            End If

            Me.m_IsChangingVisibility = False
        End If
    End Sub
    ''' <summary>
    ''' Text of a list row, cut at its first line break.
    ''' </summary>
    Private Function GetTextForIndex(ByVal index As Integer) As String
        Return GetTextWithoutNewLine(Suggestions.Items(index).ToString())
    End Function
    ''' <summary>
    ''' Keeps only the text before the first NewLine, with trailing spaces removed. InStr is
    ''' 1-based, so for "abc " followed by NewLine it returns 5, Left takes 4 characters, and
    ''' TrimEnd leaves "abc".
    ''' </summary>
    Private Function GetTextWithoutNewLine(ByVal value As String) As String
        If value.Contains(Environment.NewLine) Then
            Return Strings.Left(value, InStr(value, Environment.NewLine) - 1).TrimEnd()
        End If
        Return value
    End Function
    ''' <summary>
    ''' Marks the form closed, removes the window property from the box, and drops the box so its
    ''' WithEvents handlers detach.
    ''' </summary>
    Private Sub AutoCompleteDropDown_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        Me.IsClosed = True

        If Not Me.m_TextBox Is Nothing Then
            If Me.m_TextBox.IsHandleCreated Then
                NativeMethods.RemoveProp(Me.m_TextBox.Handle, ResourceStrings.ReadString(106))
            End If
            Me.m_TextBox = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Left and Right arrows and lone modifier keys are ignored. For unmodified keys on an open
    ''' list, Escape or an emptied box closes it, and Down is skipped because KeyDown already moved
    ''' the selection. Other unmodified keys go to ContinueFilter, whether the list is open or not.
    ''' </summary>
    Private Sub m_TextBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_TextBox.KeyUp
        If Not Me.IsClosed Then
            If e.KeyCode <> Keys.Left AndAlso e.KeyCode <> Keys.Right AndAlso e.KeyCode <> Keys.Control AndAlso e.KeyCode <> Keys.ControlKey AndAlso e.KeyCode <> Keys.Shift AndAlso e.KeyCode <> Keys.ShiftKey AndAlso e.KeyCode <> Keys.Alt AndAlso e.KeyCode <> Keys.Menu Then
                If Me.IsVisible Then
                    If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                        If e.KeyCode = Keys.Escape Then
                            CloseUp(True)
                        ElseIf e.KeyCode = Keys.Down Then
                            Return
                        ElseIf Me.m_TextBox.Text.Length = 0 Then
                            CloseUp(True)
                        Else
                            ContinueFilter(e.KeyCode)
                        End If
                    End If
                Else
                    If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                        ContinueFilter(e.KeyCode)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Navigation keys change nothing. Other keys refill the list when the box can take focus and
    ''' holds text, and Back, Delete and Cancel set noAppend so a deleted suffix isn't put back.
    ''' </summary>
    Private Sub ContinueFilter(ByVal keyCode As Keys)
        ' If the textbox or form no longer has focus don't bring up the list.
        Select Case keyCode
            Case Keys.Tab, Keys.Enter, Keys.Escape, Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown

            Case Else
                If Me.m_TextBox.Focus() AndAlso Me.m_TextBox.Text.Length > 0 Then
                    Dim noAppend As Boolean

                    Select Case keyCode
                        Case Keys.Back, Keys.Cancel, Keys.Delete

                            noAppend = True
                            Exit Select
                        Case Else

                            noAppend = False
                            Exit Select
                    End Select

                    FillDropDown(False, noAppend)
                End If
                Exit Select
        End Select
    End Sub
    ''' <summary>
    ''' After a font change the open list closes; the next fill takes the new font.
    ''' </summary>
    Private Sub m_TextBox_FontChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.FontChanged
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            CloseUp(True)
        End If
    End Sub

    ''' <summary>
    ''' Hooked in FillDropDown on the box's form and its MDI parent; moving either one closes the
    ''' list.
    ''' </summary>
    Private Sub form_LocationChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            CloseUp(True)
        End If
    End Sub

    Private Sub form_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.IsVisible AndAlso Not Me.IsClosed Then
            CloseUp(True)
        End If
    End Sub

    ''' <summary>
    ''' Once disposed, the form is marked closed and the box reference is dropped, which detaches
    ''' its handlers.
    ''' </summary>
    Private Sub AutoCompleteDropDown_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        Me.IsClosed = True
        Me.m_TextBox = Nothing
    End Sub

    ''' <summary>
    ''' Keeps the box's text when its handle is destroyed; HandleCreated writes it back and clears
    ''' it, so a recreated window shows the same text.
    ''' </summary>
    Private Sub m_TextBox_HandleDestroyed(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.HandleDestroyed
        If Not Me.m_TextBox Is Nothing Then
            Me.m_SavedText = Me.m_TextBox.Text
        End If
    End Sub

    Private Sub m_TextBox_HandleCreated(ByVal sender As Object, ByVal e As EventArgs) Handles m_TextBox.HandleCreated
        If Not Me.m_TextBox Is Nothing Then
            If (Not Me.m_SavedText Is Nothing) Then
                Me.m_TextBox.Text = Me.m_SavedText
                Me.m_SavedText = Nothing
            End If
        End If
    End Sub

    Friend Enum DropDownState As Integer
        Closed = 0
        Open = 1
    End Enum

End Class

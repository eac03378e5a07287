' Shows a list of suggestions below an owning text box. The list is filled from the file system,
' from registry-backed history and recent lists, or from the box's custom source, and each entry
' is kept only if it starts with the typed text, ignoring case. Releasing a key in the box calls
' ProcessDataOwner, then FillList, FillListCore and AddToList, which rebuild m_List; FillList then
' copies m_List into Lst, places the popup and shows it without activating it. While the list is
' open, KeyDown moves the selection and accepts an entry. Four shared flags stop handlers from
' acting while the list is closed, after the form is closed, or on re-entry. HideDropDown is the
' single close path and undoes the handlers and the window property that FillList added.
Imports System.Runtime.InteropServices

Namespace App.AutoComplete
Friend Class SuggestionPopup
    ' WM_ACTIVATEAPP is sent when a window of another application is about to be activated.
    Private Const WM_ACTIVATEAPP As Integer = 28 ' 0x001C
    ' WM_NCACTIVATE is sent when the nonclient area of the window is to be drawn as active or inactive.
    Private Const WM_NCACTIVATE As Integer = 134 ' 0x0086
    ' MA_NOACTIVATE means that the window is not to be activated.
    Private Const MA_NOACTIVATE As Integer = 3
    ' Number of items in the dropdown list.
    Private Const DROP_DOWN_ITEM_COUNT As Integer = 15

    ''' <summary>
    ''' Set in FormClosed and Disposed, just before m_TextBox is released. Every text box handler
    ''' checks it, so no handler touches the box after that point.
    ''' </summary>
    Private m_bInClosing As Boolean = False
    ''' <summary>
    ''' True from the Show call in FillList until HideDropDown clears it. Most handlers do nothing
    ''' unless it is set.
    ''' </summary>
    Private m_bDroppedDown As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses attach to whatever box is assigned here.
    ''' Assigning Nothing detaches all of those handlers.
    ''' </summary>
    Private WithEvents m_TextBox As TextBox = Nothing
    ''' <summary>
    ''' Working buffer for FillListCore. It is cleared, refilled and sorted on each fill, and then
    ''' copied into Lst.
    ''' </summary>
    Private m_List As New List(Of String)
    ''' <summary>
    ''' Guards FillList against re-entry.
    ''' </summary>
    Private m_bInUpdate As Boolean = False
    ''' <summary>
    ''' Guards HideDropDown against re-entry.
    ''' </summary>
    Private m_bInHideDropDown As Boolean = False
    ''' <summary>
    ''' Holds the box text between HandleDestroyed and the next HandleCreated. Nothing means no
    ''' restore is pending.
    ''' </summary>
    Private m_WindowTextDuringDesignerReload As String = Nothing

    ''' <summary>
    ''' Returns a bitmask of available drives, where bit 0 is A and bit 25 is Z.
    ''' GetLogicalDriveLetters decodes it.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Private Shared Function GetLogicalDrives() As Integer
    End Function

    ''' <summary>
    ''' The box is assigned after InitializeComponent. Assigning it to the WithEvents field is the
    ''' point where every m_TextBox handler starts receiving events.
    ''' </summary>
    Public Sub New(DataOwner As TextBox)
        MyBase.New()
        Me.InitializeComponent()
        m_TextBox = DataOwner
    End Sub

    ''' <summary>
    ''' Double-clicking accepts the selected entry. The text is taken through GetValueFromList, and
    ''' HideDropDown(True) then returns focus to the box.
    ''' </summary>
    Private Sub Lst_DoubleClick(sender As Object, e As EventArgs) Handles Lst.DoubleClick
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            If Lst.SelectedIndex > -1 Then
                m_TextBox.Text = GetValueFromList(Lst.SelectedIndex)
                m_TextBox.SelectionStart = (m_TextBox.Text.Length + 1)
            End If
            HideDropDown(True)
        End If

    End Sub 'Lst_DoubleClick

    Private Sub Lst_KeyDown(sender As Object, e As KeyEventArgs) Handles Lst.KeyDown
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            ' Only unmodified Return or Space accept the entry. SuppressKeyPress keeps the key
            ' from also being handled as ordinary input by the list.
            If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift AndAlso (e.KeyCode = Keys.Return OrElse e.KeyCode = Keys.Space) Then
                e.Handled = True
                e.SuppressKeyPress = True
                If Lst.SelectedIndex > -1 Then
                    m_TextBox.Text = GetValueFromList(Lst.SelectedIndex)
                    m_TextBox.SelectionStart = (m_TextBox.Text.Length + 1)
                End If
                HideDropDown(True)
            End If
        End If

    End Sub 'Lst_KeyDown
    Private Sub m_TextBox_Disposed(sender As Object, e As EventArgs) Handles m_TextBox.Disposed
        If Not m_bInClosing Then
            Close()
        End If

    End Sub 'm_TextBox_Disposed
    Private Sub m_TextBox_EnabledChanged(sender As Object, e As EventArgs) Handles m_TextBox.EnabledChanged
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            If Not m_TextBox.Enabled Then
                HideDropDown(False)
            End If
        End If

    End Sub 'm_TextBox_EnabledChanged

    ''' <summary>
    ''' Focus stays in the box while the list is open, so the navigation keys are caught here. They
    ''' are marked handled, which keeps the caret still, and they move Lst.SelectedIndex instead.
    ''' While the list is closed, Alt+Down opens the unfiltered list.
    ''' </summary>
    Private Sub m_TextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles m_TextBox.KeyDown
        If Not m_bInClosing Then
            If m_bDroppedDown Then
                If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                    Select Case e.KeyCode
                        Case Keys.Return
                            If e.KeyCode = Keys.Return Then
                                e.Handled = True
                                e.SuppressKeyPress = True

                                If Lst.SelectedIndex > -1 Then
                                    m_TextBox.Text = GetValueFromList(Lst.SelectedIndex)
                                    m_TextBox.SelectionStart = (m_TextBox.Text.Length + 1)
                                End If

                                HideDropDown(True)

                                Return
                            End If

                        Case Keys.Up
                            e.Handled = True
                            e.SuppressKeyPress = False

                            ' At index 0, or with nothing selected (-1), Up leaves the selection
                            ' unchanged.
                            If Lst.SelectedIndex > 0 Then
                                With Lst
                                    .SelectedIndex -= 1
                                End With
                            End If

                            Return

                        Case Keys.Down
                            e.Handled = True
                            e.SuppressKeyPress = False

                            ' The last item is index Count-1, so Down stops there.
                            If Lst.SelectedIndex < (Lst.Items.Count - 1) Then
                                With Lst
                                    .SelectedIndex += 1
                                End With
                            End If

                            Return

                        Case Keys.PageUp
                            e.Handled = True
                            e.SuppressKeyPress = False

                            If Lst.SelectedIndex > 0 Then
                                ' Lst.Height \ Lst.ItemHeight is the number of visible rows.
                                ' Example: index 20, height 150 and item height 15 give 10 rows,
                                ' so 20 - 10 - 1 = 9. From index 5 the result is -6, which is
                                ' clamped to 0.
                                Dim iIndex As Integer = (Lst.SelectedIndex - (Lst.Height \ Lst.ItemHeight) - 1)

                                If iIndex < 0 Then
                                    iIndex = 0
                                End If

                                Lst.SelectedIndex = iIndex
                            End If

                            Return

                        Case Keys.PageDown
                            e.Handled = True
                            e.SuppressKeyPress = False

                            If Lst.SelectedIndex < (Lst.Items.Count - 1) Then
                                ' Example: index 3 with 10 visible rows gives 3 + 10 - 1 = 12.
                                ' With 8 items this is clamped to 7.
                                Dim iIndex As Integer = (Lst.SelectedIndex + (Lst.Height \ Lst.ItemHeight) - 1)

                                If iIndex > (Lst.Items.Count - 1) Then
                                    iIndex = (Lst.Items.Count - 1)
                                End If

                                Lst.SelectedIndex = iIndex
                            End If

                            Return

                    End Select
                End If
            ElseIf e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                Select Case e.KeyCode
                    Case Keys.Down
                        ' Focus returns True only when the box actually took focus. FillList(True,
                        ' True) then lists every entry with no filter, and no text is appended to
                        ' the box.
                        If m_TextBox.Focus Then
                            e.Handled = True
                            e.SuppressKeyPress = False

                            FillList(True, True)
                        End If
                End Select
            End If
        End If

    End Sub 'm_TextBox_KeyDown

    ''' <summary>
    ''' Position and width are worked out only once, when the list opens, so moving the box closes
    ''' the list rather than leaving it misplaced.
    ''' </summary>
    Private Sub m_TextBox_LocationChanged(sender As Object, e As EventArgs) Handles m_TextBox.LocationChanged
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            HideDropDown(True)
        End If

    End Sub 'm_TextBox_LocationChanged
    ''' <summary>
    ''' Focus moving into the list itself is exempt, so clicking an entry does not close the list
    ''' before the click is handled. Refocusing is skipped because focus has already gone elsewhere.
    ''' </summary>
    Private Sub m_TextBox_LostFocus(sender As Object, e As EventArgs) Handles m_TextBox.LostFocus
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            If Not Lst.Focused Then
                HideDropDown(False)
            End If
        End If

    End Sub 'm_TextBox_LostFocus
    ''' <summary>
    ''' A read-only box can no longer take a value, so the list closes without trying to refocus it.
    ''' </summary>
    Private Sub m_TextBox_ReadOnlyChanged(sender As Object, e As EventArgs) Handles m_TextBox.ReadOnlyChanged
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            If m_TextBox.ReadOnly Then
                HideDropDown(False)
            End If
        End If

    End Sub 'm_TextBox_ReadOnlyChanged

    ''' <summary>
    ''' Resizing changes the bounds used by SetDropDownPosition and GetListBoxWidth, so the list is
    ''' closed rather than re-laid out.
    ''' </summary>
    Private Sub m_TextBox_SizeChanged(sender As Object, e As EventArgs) Handles m_TextBox.SizeChanged
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            HideDropDown(True)
        End If

    End Sub 'm_TextBox_SizeChanged
    ''' <summary>
    ''' Only emptying the box is handled here. Other text changes reach the list through KeyUp and
    ''' ProcessDataOwner.
    ''' </summary>
    Private Sub m_TextBox_TextChanged(sender As Object, e As EventArgs) Handles m_TextBox.TextChanged
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            If (m_TextBox Is Nothing) OrElse (m_TextBox.Text.Length = 0) Then
                ' Emptying the box closes the list without refocusing it.
                HideDropDown(False)
            End If
        End If

    End Sub 'm_TextBox_TextChanged
    ''' <summary>
    ''' A hidden box cannot show a list, so the list closes without refocusing.
    ''' </summary>
    Private Sub m_TextBox_VisibleChanged(sender As Object, e As EventArgs) Handles m_TextBox.VisibleChanged
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            If Not m_TextBox.Visible Then
                HideDropDown(False)
            End If
        End If

    End Sub 'm_TextBox_VisibleChanged
    ''' <summary>
    ''' Runs the base handler first, then acts only while the list is shown. When the popup is told
    ''' to draw its frame as inactive (wParam 0), a message is posted to redraw it as active. When
    ''' this application loses activation (WM_ACTIVATEAPP with wParam 0), the list is closed with
    ''' HideDropDown, without refocusing the text box.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The base handler runs first, so the default processing of each message is finished
        ' before the list state is checked.
        MyBase.WndProc(m)

        If m_bDroppedDown Then
            If (m.Msg = WM_NCACTIVATE) Then
                If (m.WParam.Equals(IntPtr.Zero)) Then
                    ' The message is posted rather than sent, so the redraw as active is handled
                    ' after the current deactivation message has been fully processed.
                    NativeMethods.PostMessage(Me.Handle, WM_NCACTIVATE, New IntPtr(1), IntPtr.Zero)
                End If
            ElseIf (m.Msg = WM_ACTIVATEAPP) Then
                If (m.WParam.Equals(IntPtr.Zero)) Then
                    If Not (m_bInClosing) Then
                        HideDropDown(False)
                    End If
                End If
            End If
        End If

    End Sub 'WndProc
    ''' <summary>
    ''' Returning True lets Show display the popup without taking activation from the owning form.
    ''' The text box therefore keeps keyboard focus while the user types.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation As Boolean
        Get
            Return True
        End Get
    End Property 'ShowWithoutActivation
    ''' <summary>
    ''' Converts client coordinates of hWnd to screen coordinates. If the native call returns zero
    ''' (failure), the input coordinates are returned unchanged.
    ''' </summary>
    Private Function ClientToScreen(hWnd As IntPtr, X As Integer, Y As Integer) As Point
        Dim pntRet As Point
        pntRet = New Point()
        pntRet.X = X
        pntRet.Y = Y

        If (NativeMethods.ClientToScreen(hWnd, pntRet) <> 0) Then
            ClientToScreen = New Point(pntRet.X, pntRet.Y)
        Else
            ClientToScreen = New Point(X, Y)
        End If

    End Function 'ClientToScreen
    ''' <summary>
    ''' m_bInUpdate stops re-entry, because FillListCore can assign m_TextBox.Text and this method
    ''' calls Focus, and either can raise events that lead back here. When fInOpen is True the list
    ''' is filled even with an empty text box.
    ''' </summary>
    Private Sub FillList(fInOpen As Boolean, fNoAppend As Boolean)

        If Not m_bInUpdate Then
            m_bInUpdate = True

            ' With fInOpen False, an empty box does not fill the list; an open list is closed by
            ' the final ElseIf instead.
            If (fInOpen) OrElse (m_TextBox.Text.Length > 0) Then
                FillListCore(fInOpen, fNoAppend)

                ' In Append-only mode FillListCore has already completed the text in the box, so
                ' no list is shown; an open list is hidden instead.
                If m_List.Count > 0 AndAlso m_TextBox.AutoCompleteMode <> AutoCompleteMode.Append Then
                    ' BeginUpdate stops repainting while the items are replaced. The font is
                    ' copied first, so the item heights and the text measured in GetListBoxWidth
                    ' match the box. SetDropDownPosition runs after the items are added, because
                    ' its height and width depend on them.
                    Lst.BeginUpdate()
                    Lst.Font = m_TextBox.Font
                    Lst.Items.Clear()
                    Lst.Items.AddRange(m_List.ToArray())
                    SetDropDownPosition()
                    ' The first entry is preselected, so pressing Return at once accepts the top
                    ' match.
                    Lst.SelectedIndex = 0
                    Lst.EndUpdate()

                    ' The parent handlers are attached only when the list goes from hidden to
                    ' shown. Later refills of an open list therefore do not add duplicate
                    ' handlers, and HideDropDown removes exactly this set.
                    If Not m_bDroppedDown AndAlso (Not m_TextBox Is Nothing) Then
                        Dim ParentForm = m_TextBox.FindForm
                        If ParentForm IsNot Nothing Then
                            AddHandler ParentForm.LocationChanged, AddressOf ParentForm_LocationChanged
                            AddHandler ParentForm.SizeChanged, AddressOf ParentForm_SizeChanged
                            ' An MDI child moves along with its MDI parent, so the parent's move
                            ' and resize events are watched as well.
                            If ParentForm.IsMdiChild Then
                                AddHandler ParentForm.MdiParent.LocationChanged, AddressOf ParentForm_LocationChanged
                                AddHandler ParentForm.MdiParent.SizeChanged, AddressOf ParentForm_SizeChanged
                            End If
                        End If
                        ' Passing the box's form as owner keeps the popup above that form.
                        Me.Show(m_TextBox.FindForm)
                        m_bDroppedDown = True
                        ' Puts a window property on the box to mark it while the list is open.
                        ' HideDropDown and FormClosed remove the same property.
                        If m_TextBox.IsHandleCreated Then NativeMethods.SetProp(m_TextBox.Handle, ResourceStrings.ReadString(106), New IntPtr(1))
                    End If

                    If m_bDroppedDown Then
                        ' Showing the popup or refilling Lst can take focus, so focus is returned
                        ' to the box to let typing continue.
                        m_TextBox.Focus()
                    End If
                ElseIf (m_bDroppedDown) Then
                    HideDropDown(True)
                End If
            ElseIf (m_bDroppedDown) Then
                HideDropDown(True)
            End If

            m_bInUpdate = False
        End If

    End Sub 'FillList
    ''' <summary>
    ''' If IsAutoCompleteCompatible fails, nothing happens and m_List keeps its previous contents.
    ''' </summary>
    Private Sub FillListCore(fInOpen As Boolean, fNoAppend As Boolean)

        If IsAutoCompleteCompatible(m_TextBox) Then
            m_List.Clear()
            Dim source As AutoCompleteSource = m_TextBox.AutoCompleteSource

            ' The filter is upper-cased once here; PathStartsWith upper-cases each candidate the
            ' same way. For example, a typed "c:\win" becomes "C:\WIN". When opening with fInOpen
            ' the filter is empty, and every entry matches.
            Dim sUpperCaseFilter As String = If(fInOpen, String.Empty, m_TextBox.Text.ToUpperInvariant)
            ' The composite sources are expanded into their parts. Each part appends to the same
            ' m_List, so one sort afterwards orders the combined result.
            If source = AutoCompleteSource.AllSystemSources Then
                AddToList(AutoCompleteSource.FileSystem, sUpperCaseFilter)
                AddToList(AutoCompleteSource.HistoryList, sUpperCaseFilter)
                AddToList(AutoCompleteSource.RecentlyUsedList, sUpperCaseFilter)
            ElseIf source = AutoCompleteSource.AllUrl Then
                AddToList(AutoCompleteSource.HistoryList, sUpperCaseFilter)
                AddToList(AutoCompleteSource.RecentlyUsedList, sUpperCaseFilter)
            Else
                AddToList(source, sUpperCaseFilter)
            End If

            ' Sorting puts the alphabetically first match at index 0. That entry is the one used
            ' for append completion and the one preselected in Lst.
            m_List.Sort()

            ' Append completion. Example: the box holds "C:\Pro" (6 characters) and the first
            ' match is "C:\Program Files". The text becomes the full match, SelectionStart is 6
            ' and SelectionLength is 10, so the next typed character replaces the suggested tail.
            ' fNoAppend is set for the deletion keys, so a deletion is not undone by appending the
            ' text again.
            If Not fInOpen AndAlso m_List.Count > 0 AndAlso (m_TextBox.AutoCompleteMode = AutoCompleteMode.Append OrElse m_TextBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend) AndAlso Not fNoAppend Then
                Dim iLength As Integer = m_TextBox.Text.Length
                ' The entry passes through GetValueFromList. If the entry contains the marker
                ' string, it is cut just before that marker.
                m_TextBox.Text = GetValueFromList(m_List.Item(0))
                m_TextBox.SelectionStart = iLength
                m_TextBox.SelectionLength = (m_TextBox.Text.Length - iLength)
            End If
        End If

    End Sub 'FillListCore
    ''' <summary>
    ''' Any exception thrown while reading the file system or the registry is swallowed. The source
    ''' then contributes only what it had added before the failure.
    ''' </summary>
    Private Sub AddToList(source As AutoCompleteSource, sUpperCaseFilter As String)
        Try
            Dim sSystemFolder As String
            Select Case source
                Case AutoCompleteSource.FileSystem
                    ' With an empty filter, the root of the drive holding the system folder is
                    ' listed. Strings.Left(..., 3) keeps the "X:\" part of that folder path.
                    If String.IsNullOrEmpty(sUpperCaseFilter) Then
                        sSystemFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
                        m_List.AddRange(System.IO.Directory.GetFileSystemEntries(Strings.Left(sSystemFolder, 3)))
                    Else
                        ' Search is done only when the text looks like a drive path or a UNC path.
                        ' The text is split into a directory and its last segment; that segment
                        ' plus a suffix read from resources forms the search mask. For example,
                        ' "C:\Pro" gives directory "C:\" and mask "Pro".
                        If IsPath(m_TextBox.Text) Then
                            Dim path As String = System.IO.Path.GetDirectoryName(m_TextBox.Text)
                            Dim Mask As String = System.IO.Path.GetFileName(m_TextBox.Text)
                            Dim Files() As String = System.IO.Directory.GetFileSystemEntries(path, Mask & ResourceStrings.ReadString(129))
                            For Each File As String In Files
                                ' The entries come back as full paths, so they are filtered again
                                ' against the whole typed text.
                                If PathStartsWith(File, sUpperCaseFilter) Then m_List.Add(File)
                            Next

                        End If
                    End If

                ' Same as the FileSystem case, but only directories are returned.
                Case AutoCompleteSource.FileSystemDirectories
                    If String.IsNullOrEmpty(sUpperCaseFilter) Then
                        sSystemFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.System)

                        m_List.AddRange(System.IO.Directory.GetDirectories(Strings.Left(sSystemFolder, 3)))
                    Else
                        If IsPath(m_TextBox.Text) Then
                            Dim path As String = System.IO.Path.GetDirectoryName(m_TextBox.Text)
                            Dim Mask As String = System.IO.Path.GetFileName(m_TextBox.Text)
                            Dim Files() As String = System.IO.Directory.GetDirectories(path, Mask & ResourceStrings.ReadString(129))
                            For Each File As String In Files
                                If PathStartsWith(File, sUpperCaseFilter) Then m_List.Add(File)
                            Next
                        End If
                    End If

                Case AutoCompleteSource.HistoryList
                    ' The data of each value under the current-user key read from resources is a
                    ' candidate. Unreadable values come back as empty strings, which match only an
                    ' empty filter.
                    For Each Entry As String In GetRegistryValues(ResourceStrings.ReadString(136))
                        If PathStartsWith(Entry, sUpperCaseFilter) Then m_List.Add(Entry)
                    Next


                Case AutoCompleteSource.RecentlyUsedList
                    For Each Entry As String In GetRegistryValues(ResourceStrings.ReadString(251))
                        If PathStartsWith(Entry, sUpperCaseFilter) Then m_List.Add(Entry)
                    Next

                Case AutoCompleteSource.CustomSource
                    ' Entries of the box's own AutoCompleteCustomSource are filtered with the same
                    ' prefix rule.
                    For Each sValue As String In m_TextBox.AutoCompleteCustomSource
                        If PathStartsWith(sValue, sUpperCaseFilter) Then
                            m_List.Add(sValue)
                        End If
                    Next
            End Select

        Catch exp As Exception
        End Try

    End Sub 'AddToList
    ''' <summary>
    ''' Both sides are upper-cased, so case is ignored. An empty filter matches every string.
    ''' </summary>
    Private Function PathStartsWith(Path As String, sUpperCaseFilter As String) As Boolean
        Return Path.ToUpperInvariant.StartsWith(sUpperCaseFilter)
    End Function

    ''' <summary>
    ''' A drive-style value ("X:\" prefix) counts as a path only when its letter is among the
    ''' logical drives currently present. Any other value counts as a path only if it parses as an
    ''' absolute UNC Uri.
    ''' </summary>
    Private Function IsPath(ValueFromBox As String) As Boolean
        ' Test if the value in the Textbox is a string that is likely to be a UNC or WebDAV location.
        If (ValueFromBox.Length >= 3) Then
            ' "\\Server\Share" or "D:\Something".
            If Mid(ValueFromBox, 2, 1) = ":" Then
                If Mid(ValueFromBox, 3, 1) = "\" Then

                    Dim ucThisChar As String = Mid(m_TextBox.Text, 1, 1).ToUpperInvariant
                    ' Characters outside A to Z, such as digits, are rejected before the drive
                    ' bitmask is checked.
                    If Not ("ABCDEFGHIJKLMNOPQRSTUVWXYZ").Contains(ucThisChar) Then
                        Return False
                    End If

                    Dim drives() As String = GetLogicalDriveLetters()
                    Return GetDriveLetterIndex(drives, ucThisChar) <> -1
                End If
            End If
        End If

        Try
            ' The Uri constructor throws on relative or malformed text. That exception is caught,
            ' and control falls through to return False.
            Return New Uri(ValueFromBox).IsUnc
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Returns one value per value name, in the same order, so the result has the same length as
    ''' the name list.
    ''' </summary>
    Private Function GetRegistryValues(key As String) As String()
        Dim valueNames As String() = GetRegistryValueNames(key)
        ' GetRegistryValueNames returns an empty array on a missing key or an error. Bounds of -1 then
        ' give a zero-length result.
        Dim values(valueNames.Length - 1) As String
        For ii As Integer = 0 To valueNames.Length - 1
            values(ii) = GetRegistryValue(key, valueNames(ii))
        Next
        Return values
    End Function 'GetRegistryValues

    ''' <summary>
    ''' Opens the key read-only under the current user. Any error leaves String.Empty as the result,
    ''' and both keys are closed in Finally whether or not an error occurred.
    ''' </summary>
    Private Function GetRegistryValue(KeyPath As String, ValueName As String) As String
        Dim sValue As String
        Dim HKCU As Microsoft.Win32.RegistryKey = Nothing
        Dim keyPathway As Microsoft.Win32.RegistryKey = Nothing
        sValue = String.Empty
        Try
            HKCU = Microsoft.Win32.Registry.CurrentUser
            If HKCU IsNot Nothing Then
                keyPathway = HKCU.OpenSubKey(KeyPath, False)
                If keyPathway IsNot Nothing Then
                    ' A missing value returns the given default, String.Empty.
                    sValue = CStr(keyPathway.GetValue(ValueName, String.Empty))
                End If
            End If
        Catch
        Finally
            If keyPathway IsNot Nothing Then
                keyPathway.Close()
                keyPathway = Nothing
            End If
            If HKCU IsNot Nothing Then
                HKCU.Close()
                HKCU = Nothing
            End If
        End Try
        Return sValue
    End Function 'GetRegistryValue

    ''' <summary>
    ''' The function name is set to an empty array before the Try. If an exception is caught,
    ''' execution leaves the Try without reaching Return, and that preset empty array becomes the
    ''' result.
    ''' </summary>
    Private Function GetRegistryValueNames(KeyPath As String) As String()

        Dim HKCU As Microsoft.Win32.RegistryKey = Nothing
        Dim keyPathway As Microsoft.Win32.RegistryKey = Nothing
        Dim sEnumeratedValues As String() = {}
        GetRegistryValueNames = sEnumeratedValues
        Try
            HKCU = Microsoft.Win32.Registry.CurrentUser
            keyPathway = HKCU.OpenSubKey(KeyPath, False)

            If keyPathway IsNot Nothing Then
                sEnumeratedValues = keyPathway.GetValueNames
            End If
            Return sEnumeratedValues
        Catch
        Finally
            If keyPathway IsNot Nothing Then
                keyPathway.Close()
                keyPathway = Nothing
            End If
            If HKCU IsNot Nothing Then
                HKCU.Close()
                HKCU = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Bit i of the mask maps to the letter Chr(Asc("A") + i). Example: mask 12 (binary 1100) sets
    ''' bits 2 and 3, which gives {"C", "D"}. A zero mask gives an empty array.
    ''' </summary>
    Private Function GetLogicalDriveLetters() As String()
        Dim aLetters(-1) As String
        Dim iDriveMask As Integer = GetLogicalDrives()
        'Convert drive Number to Drive Letter
        Dim cnt As Integer = -1
        For index As Integer = 0 To 25
            If ((2 ^ index) And iDriveMask) = (2 ^ index) Then
                cnt += 1
                ' The array grows by one element for each drive found, so its length equals the
                ' number of set bits among the first 26.
                ReDim Preserve aLetters(cnt)
                aLetters(cnt) = Strings.Chr(index + Asc("A"))
            End If
        Next
        Return aLetters
    End Function

    ''' <summary>
    ''' Returns the index of the first entry that equals Letter, ignoring case. It returns -1 when
    ''' Letter is empty or null, or when there is no match; null entries are skipped.
    ''' </summary>
    Private Function GetDriveLetterIndex(ByVal Drives() As String, ByVal Letter As String) As Integer
        If Not String.IsNullOrEmpty(Letter) Then
            Letter = Letter.ToUpperInvariant
            For n As Integer = 0 To Drives.Length - 1
                If Drives(n) IsNot Nothing AndAlso Drives(n).ToUpperInvariant = Letter Then Return n
            Next
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Appends each non-empty value not already present, using a case-insensitive exact match, and
    ''' grows the array by one for each. Example: {"C","D"} merged with {"d","E"} gives
    ''' {"C","D","E"}.
    ''' </summary>
    Private Function MergeArrays(ByVal Values() As String, ByVal AddValues() As String) As String()
        For Each Value As String In AddValues
            If Not String.IsNullOrEmpty(Value) Then
                If GetDriveLetterIndex(Values, Value) = -1 Then
                    ReDim Preserve Values(Values.Length)
                    Values(Values.Length - 1) = Value
                End If
            End If
        Next
        Return Values
    End Function

    ''' <summary>
    ''' Requires Multiline to be True, ScrollBars to be None, and an AutoCompleteMode other than
    ''' None. FillListCore does nothing for a box that fails this test.
    ''' </summary>
    Public Shared Function IsAutoCompleteCompatible(ipTextBox As TextBox) As Boolean
        With ipTextBox
            Return .Multiline AndAlso .ScrollBars = ScrollBars.None AndAlso (.AutoCompleteMode <> AutoCompleteMode.None)
        End With
    End Function

    ''' <summary>
    ''' The box bounds are converted to screen coordinates through its parent. The screen containing
    ''' the box's top-left corner is used, or the primary screen if none is found.
    ''' </summary>
    Private Sub SetDropDownPosition()
        Dim TextBoxBounds = m_TextBox.Parent.RectangleToScreen(m_TextBox.Bounds)
        Dim CurrentScreen As Screen = Screen.FromPoint(TextBoxBounds.Location)
        If CurrentScreen Is Nothing Then CurrentScreen = Screen.PrimaryScreen
        Dim WorkingArea As Rectangle = CurrentScreen.Bounds
        Dim iHeight As Integer = GetListBoxHeight(WorkingArea, True, TextBoxBounds)

        ' Left is set before Width because GetListBoxWidth uses Me.Left to keep the right edge on
        ' the screen.
        Me.Left = TextBoxBounds.Left
        Me.Width = GetListBoxWidth(WorkingArea)

        ' The list opens below when the space under the box is larger than the space above it,
        ' or when the clamped height still fits at least three items. Otherwise the height is
        ' computed again against the screen top, and the list opens above the box.
        If (WorkingArea.Bottom - TextBoxBounds.Bottom > TextBoxBounds.Top - WorkingArea.Top) OrElse iHeight >= ListItemsHeight(3) Then
            Me.Top = TextBoxBounds.Top + TextBoxBounds.Height
            Me.Height = iHeight
        Else
            iHeight = GetListBoxHeight(WorkingArea, False, TextBoxBounds)
            Me.Top = (TextBoxBounds.Top - iHeight)
            Me.Height = iHeight
        End If

    End Sub 'SetDropDownPosition
    ''' <summary>
    ''' Shows up to DROP_DOWN_ITEM_COUNT rows, plus a border at the top and the bottom. Example: 4
    ''' items of height 16 and a border of 1 give 66. The result is then clamped to the space below
    ''' the box (fAdjustBottom) or the space above it.
    ''' </summary>
    Private Function GetListBoxHeight(pBounds As Rectangle, fAdjustBottom As Boolean, pBoundsRelative As Rectangle) As Integer
        Dim iRet As Integer = ListItemsHeight(Math.Min(DROP_DOWN_ITEM_COUNT, Lst.Items.Count)) + (Me.GetBorderSize.Height * 2)

        If fAdjustBottom Then
            Dim iBottom As Integer = pBounds.Bottom

            If (pBoundsRelative.Bottom + iRet) > iBottom Then
                iRet = (iBottom - pBoundsRelative.Bottom)
            End If
        Else
            Dim iTop As Integer = pBounds.Top

            If (pBoundsRelative.Top - iRet) < iTop Then
                iRet = (pBoundsRelative.Top - iTop)
            End If
        End If

        GetListBoxHeight = iRet

    End Function 'GetListBoxHeight
    Private Function GetListBoxWidth(pBounds As Rectangle) As Integer

        Dim iRet As Integer = 0
        Dim iAddon As Integer = (Me.GetBorderSize.Width * 2)
        ' Each item is measured with a suffix from resources, in the list font, plus both borders.
        ' The widest measurement wins.
        Using g As Graphics = Lst.CreateGraphics()
            For ii As Integer = 0 To Lst.Items.Count - 1
                iRet = Math.Max(iRet, CInt(g.MeasureString(Lst.Items(ii).ToString() & ResourceStrings.ReadString(433), Lst.Font).Width) + iAddon)
            Next
        End Using

        Dim controlWidth As Integer = m_TextBox.Width
        ' The list is at least as wide as the text box.
        If iRet < controlWidth Then iRet = controlWidth

        Dim iMaximumX As Integer = (pBounds.Right - 3)
        ' The right edge is kept 3 pixels inside the screen. Example: Left 1800, screen Right 1920
        ' and a measured width of 200 give a limit of 1917, so the width becomes 117.
        If (Me.Left + iRet) > iMaximumX Then iRet = iMaximumX - Me.Left

        GetListBoxWidth = iRet

    End Function 'GetListBoxWidth
    Public Function GetBorderSize() As Size
        Return SystemInformation.BorderSize
    End Function 'GetBorderSize
    Private Function ListItemsHeight(iItemCount As Integer) As Integer
        Return (Lst.ItemHeight * iItemCount)

    End Function 'ListItemsHeight
    ''' <summary>
    ''' The guard stops re-entry, because Hide, Focus and the handler changes can raise events whose
    ''' handlers call back into this method. Closing an already closed list only toggles the guard.
    ''' </summary>
    Private Sub HideDropDown(fRefocus As Boolean)

        If Not m_bInHideDropDown Then
            m_bInHideDropDown = True
            If m_bDroppedDown Then
                ' m_bDroppedDown is cleared before Hide, so handlers raised by hiding find the list
                ' already inactive and return.
                m_bDroppedDown = False
                Hide()

                If Not m_TextBox Is Nothing Then
                    Dim ParentForm As Form

                    ' Remove the drop-down marker from the text box.
                    If (m_TextBox.IsHandleCreated) Then
                        ' RemoveProp needs the window handle, so the marker is removed only while
                        ' the handle exists.
                        NativeMethods.RemoveProp(m_TextBox.Handle, ResourceStrings.ReadString(106))
                    End If

                    ParentForm = m_TextBox.FindForm

                    If Not ParentForm Is Nothing Then
                        RemoveHandler ParentForm.LocationChanged, AddressOf ParentForm_LocationChanged
                        RemoveHandler ParentForm.SizeChanged, AddressOf ParentForm_SizeChanged

                        If ParentForm.IsMdiChild Then
                            RemoveHandler ParentForm.MdiParent.LocationChanged, AddressOf ParentForm_LocationChanged
                            RemoveHandler ParentForm.MdiParent.SizeChanged, AddressOf ParentForm_SizeChanged
                        End If
                    End If
                End If

                If (fRefocus) Then
                    ' Only refocus the text box if it is active.
                    If Not m_TextBox Is Nothing AndAlso m_TextBox.IsHandleCreated AndAlso m_TextBox.Visible AndAlso m_TextBox.Enabled AndAlso Not m_TextBox.ReadOnly Then
                        m_TextBox.Focus()
                    End If
                End If

            End If

            m_bInHideDropDown = False
        End If

    End Sub 'HideDropDown
    ''' <summary>
    ''' Reads the item text at iIndex and passes it to the string overload.
    ''' </summary>
    Private Function GetValueFromList(iIndex As Integer) As String
        Return GetValueFromList(Lst.Items(iIndex).ToString())
    End Function 'GetValueFromList
    ''' <summary>
    ''' If the item contains the marker string, the value is the text before the marker's first
    ''' occurrence, with trailing spaces trimmed. InStr is 1-based, so a marker found at position 10
    ''' keeps the first 9 characters. Otherwise the item is returned whole.
    ''' </summary>
    Private Function GetValueFromList(sItem As String) As String
        If sItem.Contains(ResourceStrings.ReadString(436)) Then
            GetValueFromList = Strings.Left(sItem, InStr(sItem, ResourceStrings.ReadString(436)) - 1).TrimEnd()
        Else
            GetValueFromList = sItem
        End If
    End Function 'GetValueFromList
    ''' <summary>
    ''' m_bInClosing is set first, so any handler raised during cleanup returns at once. Setting
    ''' m_TextBox to Nothing then detaches every WithEvents handler from the box.
    ''' </summary>
    Private Sub Dropdown_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' DropDown is closed.
        m_bInClosing = True

        ' Release the text box.
        If Not m_TextBox Is Nothing Then

            ' Remove the drop-down marker from the text box.
            If (m_TextBox.IsHandleCreated) Then
                NativeMethods.RemoveProp(m_TextBox.Handle, ResourceStrings.ReadString(106))
            End If
            m_TextBox = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The caret keys and the modifier keys do not refilter. While the list is open, Escape closes
    ''' it and Down is skipped because KeyDown already handled it; an empty box closes the list; any
    ''' other unmodified key refilters. While the list is closed, any unmodified key refilters and
    ''' may open the list.
    ''' </summary>
    Private Sub m_TextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles m_TextBox.KeyUp

        If Not m_bInClosing Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right, Keys.Control, Keys.ControlKey, Keys.Shift, Keys.ShiftKey, Keys.Alt, Keys.Menu

                    ' Ignore.

                Case Else
                    If m_bDroppedDown Then
                        If Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                            If e.KeyCode = Keys.Escape Then

                                ' Lose focus, close dropdown without setting a value.
                                HideDropDown(True)
                            ElseIf e.KeyCode <> Keys.Down Then
                                If m_TextBox.Text.Length = 0 Then

                                    ' Lose focus, close dropdown without setting a value.
                                    HideDropDown(True)
                                Else
                                    ProcessDataOwner(e.KeyCode)
                                End If
                            End If
                        End If
                    ElseIf Not e.Alt AndAlso Not e.Control AndAlso Not e.Shift Then
                        ProcessDataOwner(e.KeyCode)
                    End If
            End Select
        End If

    End Sub 'm_TextBox_KeyUp
    ''' <summary>
    ''' The navigation and accept keys match an empty Case and do nothing. Other keys refilter only
    ''' when the box can take focus and is not empty. Back, Cancel and Delete turn off append
    ''' completion.
    ''' </summary>
    Private Sub ProcessDataOwner(pKey As Keys)

        Select Case pKey
            Case Keys.Escape, Keys.Return, Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Tab
            Case Else
                If m_TextBox.Focus Then
                    If m_TextBox.Text.Length > 0 Then
                        Dim fNoAppend As Boolean = (pKey = Keys.Back OrElse pKey = Keys.Cancel OrElse pKey = Keys.Delete)
                        FillList(False, fNoAppend)
                    End If
                End If


        End Select

    End Sub 'ProcessDataOwner
    ''' <summary>
    ''' A new font changes the item heights and the measured widths, so the open list is closed.
    ''' </summary>
    Private Sub m_TextBox_FontChanged(sender As Object, e As EventArgs) Handles m_TextBox.FontChanged
        If m_bDroppedDown AndAlso Not m_bInClosing Then
            HideDropDown(True)
        End If

    End Sub 'm_TextBox_FontChanged
    ''' <summary>
    ''' The list sits at fixed screen coordinates, so moving or resizing the parent form closes it.
    ''' These handlers exist only while the list is open; FillList adds them and HideDropDown
    ''' removes them.
    ''' </summary>
    Private Sub ParentForm_LocationChanged(sender As Object, e As EventArgs)
        If m_bDroppedDown AndAlso Not m_bInClosing Then HideDropDown(True)
    End Sub 'ParentForm_LocationChanged
    Private Sub ParentForm_SizeChanged(sender As Object, e As EventArgs)
        If m_bDroppedDown AndAlso Not m_bInClosing Then HideDropDown(True)
    End Sub 'ParentForm_SizeChanged

    ''' <summary>
    ''' Does the same cleanup as FormClosed for a form disposed without closing, except that the
    ''' window property is not removed here.
    ''' </summary>
    Private Sub DropDown_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' DropDown is closed.
        m_bInClosing = True

        ' Release the text box.
        m_TextBox = Nothing

    End Sub 'DropDown_Disposed

    ''' <summary>
    ''' Saves the text while the box loses its window handle. HandleCreated writes it back into the
    ''' new handle once and then clears the saved copy.
    ''' </summary>
    Private Sub m_TextBox_HandleDestroyed(sender As Object, e As EventArgs) Handles m_TextBox.HandleDestroyed
        If m_TextBox IsNot Nothing Then
            m_WindowTextDuringDesignerReload = m_TextBox.Text
        End If
    End Sub

    Private Sub m_TextBox_HandleCreated(sender As Object, e As EventArgs) Handles m_TextBox.HandleCreated
        If m_TextBox IsNot Nothing Then
            If m_WindowTextDuringDesignerReload IsNot Nothing Then
                m_TextBox.Text = m_WindowTextDuringDesignerReload
                m_WindowTextDuringDesignerReload = Nothing

            End If
        End If
    End Sub

    Friend Enum VisibilityState
        Hidden = 0
        Visible = 1
    End Enum

End Class 'SuggestionPopup
End Namespace

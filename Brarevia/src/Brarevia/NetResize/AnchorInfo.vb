Imports App.AutoComplete

Namespace Brarevia.NetResize
''' <summary>
''' Per-control state of the resize engine: the layout the control had when it was registered,
''' from which every pass rescales it, and the flags that say what NetResize may change.
''' </summary>
Friend Class AnchorInfo

    Private _owner As NetResize
    Private _control As Control
    Private _trackingSuspended As Integer = 0
    Private _itemContainer As Boolean = False
    Private _placements As New List(Of ControlPlacement)
    Private _popup As SuggestionPopup = Nothing

    Public OriginalLeft As Integer
    Public OriginalTop As Integer
    Public OriginalWidth As Integer
    Public OriginalHeight As Integer
    Public OriginalClientArea As Rectangle
    ''' <summary>
    ''' 0 when the control has no font.
    ''' </summary>
    Public OriginalFontSize As Single
    Public TabPadding As Point
    Public TabItemSize As Size
    Public CellFontSize As Single
    Public ColumnHeaderFontSize As Single
    Public RowHeaderFontSize As Single
    ''' <summary>
    ''' The size after the last pass; empty until the first one.
    ''' </summary>
    Public LastSize As Size = Size.Empty

    Public ResizeChildren As Boolean
    Public ResizeFont As Boolean
    Public ResizeControlWidth As Boolean
    Public ResizeControlHeight As Boolean
    Public ResizeTextBoxMultiline As Boolean
    ''' <summary>
    ''' The value last given to SetResizeControl.
    ''' </summary>
    Public ResizeControlOverrided As Boolean

    ''' <summary>
    ''' The flags start from the owner's table for the control's type; the originals are taken from
    ''' the control as it is now.
    ''' </summary>
    Public Sub New(owner As NetResize, control As Control)
        _owner = owner
        _control = control

        Dim sTypeName As String = control.GetType().FullName
        ResizeChildren = owner.GetDefaultResizeChildren(sTypeName)
        ResizeFont = owner.GetDefaultResizeFont(sTypeName)
        ResizeControl = owner.GetDefaultResizeControl(sTypeName)
        ResizeTextBoxMultiline = owner.GetDefaultResizeTextBoxMultiline(sTypeName)

        TakeOriginalBounds()
        TakeOriginalFonts()
        If TypeOf control Is TabControl Then
            TabPadding = DirectCast(control, TabControl).Padding
            TabItemSize = DirectCast(control, TabControl).ItemSize
        End If

        ' An item container is recognised by the same type name that ResizeControlTree compares,
        ' and its items are read with the names that ResizeControlTree writes them with.
        If TypeName(control) = ResourceStrings.ReadString(563) Then
            _itemContainer = True
            Dim oItems As Object = CallByName(control, ResourceStrings.ReadString(750), CallType.Get)
            For index As Integer = 0 To CInt(CallByName(oItems, ResourceStrings.ReadString(763), CallType.Get)) - 1
                Dim placement As New ControlPlacement
                placement.Item = CallByName(oItems, ResourceStrings.ReadString(774), CallType.Get, index)
                If TypeName(placement.Item) = ResourceStrings.ReadString(811) Then
                    placement.OriginalLeft = CInt(CallByName(placement.Item, ResourceStrings.ReadString(830), CallType.Get))
                    placement.OriginalTop = CInt(CallByName(placement.Item, ResourceStrings.ReadString(835), CallType.Get))
                    placement.OriginalWidth = CInt(CallByName(placement.Item, ResourceStrings.ReadString(840), CallType.Get))
                    placement.OriginalHeight = CInt(CallByName(placement.Item, ResourceStrings.ReadString(845), CallType.Get))
                Else
                    Dim oLocation As Point = CType(CallByName(placement.Item, ResourceStrings.ReadString(1670), CallType.Get), Point)
                    Dim oSize As Size = CType(CallByName(placement.Item, ResourceStrings.ReadString(1687), CallType.Get), Size)
                    placement.OriginalLeft = oLocation.X
                    placement.OriginalTop = oLocation.Y
                    placement.OriginalWidth = oSize.Width
                    placement.OriginalHeight = oSize.Height
                End If
                _placements.Add(placement)
            Next
        End If

        If TypeOf control Is Label AndAlso owner.LabelsAutoEllipse Then
            DirectCast(control, Label).AutoEllipsis = True
        End If

        AddHandler control.LocationChanged, AddressOf OnBoundsChanged
        AddHandler control.SizeChanged, AddressOf OnBoundsChanged
        AddHandler control.FontChanged, AddressOf OnFontChanged
        AddHandler control.GotFocus, AddressOf OnGotFocus

        If TypeOf control Is TextBox Then
            AdjustTextBox()
        End If
    End Sub

    ''' <summary>
    ''' The control these settings belong to; Nothing once released.
    ''' </summary>
    Public ReadOnly Property OriginalControl As Control
        Get
            Return _control
        End Get
    End Property

    ''' <summary>
    ''' True when either the width or the height may change; setting it sets both.
    ''' </summary>
    Public Property ResizeControl As Boolean
        Get
            Return ResizeControlWidth OrElse ResizeControlHeight
        End Get
        Set(value As Boolean)
            ResizeControlWidth = value
            ResizeControlHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Neither the width nor the height may change, so the control also stays where it is.
    ''' </summary>
    Public ReadOnly Property LockPosition As Boolean
        Get
            Return Not ResizeControl
        End Get
    End Property

    Public ReadOnly Property ResizeLocation As Boolean
        Get
            Return Not LockPosition
        End Get
    End Property

    ''' <summary>
    ''' The size may change, unless the control sizes itself. A TextBox's AutoSize only fixes the
    ''' height of a single-line box, so a TextBox is still sized.
    ''' </summary>
    Public ReadOnly Property ResizeSize As Boolean
        Get
            Return ResizeControl AndAlso (Not _control.AutoSize OrElse TypeOf _control Is TextBoxBase)
        End Get
    End Property

    ''' <summary>
    ''' True for an item container, whose items are rescaled one by one.
    ''' </summary>
    Public ReadOnly Property ResizeItems As Boolean
        Get
            Return _itemContainer
        End Get
    End Property

    ''' <summary>
    ''' The placement recorded for item, or Nothing.
    ''' </summary>
    Public Function FindItemPlacement(item As Object) As ControlPlacement
        For Each placement As ControlPlacement In _placements
            If placement.Item Is item Then
                Return placement
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Brackets, with ResumeTracking, a change that NetResize itself makes, so it is never taken
    ''' as a new original.
    ''' </summary>
    Public Sub SuspendTracking()
        _trackingSuspended += 1
    End Sub

    Public Sub ResumeTracking()
        _trackingSuspended -= 1
    End Sub

    ''' <summary>
    ''' For a TextBox after a resize pass. A single-line box is made multiline where allowed, so its
    ''' height can follow; the framework's completion does not serve multiline boxes, so a box
    ''' that wants completion gets a SuggestionPopup. Nothing is changed before the owner is
    ''' hosting a form at run time.
    ''' </summary>
    Public Sub AdjustTextBox()
        Dim oTextBox As TextBox = TryCast(_control, TextBox)
        If oTextBox Is Nothing OrElse Not _owner.IsResizeActive Then Return

        If ResizeTextBoxMultiline AndAlso Not oTextBox.Multiline Then
            oTextBox.Multiline = True
        End If
        If _popup Is Nothing AndAlso SuggestionPopup.IsAutoCompleteCompatible(oTextBox) Then
            _popup = New SuggestionPopup(oTextBox)
        End If
    End Sub

    ''' <summary>
    ''' Unhooks the control, closes the popup made for it and drops every reference.
    ''' </summary>
    Public Sub Release()
        If _control IsNot Nothing Then
            RemoveHandler _control.LocationChanged, AddressOf OnBoundsChanged
            RemoveHandler _control.SizeChanged, AddressOf OnBoundsChanged
            RemoveHandler _control.FontChanged, AddressOf OnFontChanged
            RemoveHandler _control.GotFocus, AddressOf OnGotFocus
        End If
        If _popup IsNot Nothing Then
            _popup.Close()
            _popup.Dispose()
            _popup = Nothing
        End If
        _placements.Clear()
        _control = Nothing
        _owner = Nothing
    End Sub

    Private Sub TakeOriginalBounds()
        OriginalLeft = _control.Left
        OriginalTop = _control.Top
        OriginalWidth = _control.Width
        OriginalHeight = _control.Height
        OriginalClientArea = _owner.GetClientArea(_control, _control.ClientRectangle, False)
    End Sub

    Private Sub TakeOriginalFonts()
        If _control.Font IsNot Nothing Then
            OriginalFontSize = _control.Font.Size
        Else
            OriginalFontSize = 0
        End If
        If TypeOf _control Is DataGridView Then
            With DirectCast(_control, DataGridView)
                CellFontSize = If(.DefaultCellStyle.Font, .Font).Size
                ColumnHeaderFontSize = If(.ColumnHeadersDefaultCellStyle.Font, .Font).Size
                RowHeaderFontSize = If(.RowHeadersDefaultCellStyle.Font, .Font).Size
            End With
        End If
    End Sub

    ''' <summary>
    ''' A change is taken as the new original only outside NetResize's own changes, before the
    ''' owner has started (or in the designer), and while the form still has its original client
    ''' size: a change while the form is scaled comes from the layout of a scaled parent.
    ''' </summary>
    Private Function IsTracking() As Boolean
        If _trackingSuspended > 0 Then Return False
        If _owner.IsStarted AndAlso Not _owner.IsDesignMode Then Return False
        Dim oForm As Form = _owner.ParentForm
        Dim rOriginal As Rectangle = _owner.OriginalFormClientRectangle
        Return oForm Is Nothing OrElse rOriginal.IsEmpty OrElse oForm.ClientSize = rOriginal.Size
    End Function

    Private Sub OnBoundsChanged(sender As Object, e As EventArgs)
        If IsTracking() Then
            TakeOriginalBounds()
        End If
    End Sub

    Private Sub OnFontChanged(sender As Object, e As EventArgs)
        ' A font inherited from the parent is not the control's own.
        If IsTracking() AndAlso Not (_control.Parent IsNot Nothing AndAlso _control.Font Is _control.Parent.Font) Then
            TakeOriginalFonts()
        End If
    End Sub

    Private Sub OnGotFocus(sender As Object, e As EventArgs)
        _owner.RaiseControlChangeFocus(_control)
    End Sub

End Class
End Namespace

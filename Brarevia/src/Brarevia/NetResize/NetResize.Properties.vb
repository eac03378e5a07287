' Exposes the settings of a component that resizes and rescales the controls of a form. Most
' setters store a value in a private field shared with the rest of the class and then, when a
' change can take effect, call Refresh, ResizeForm, UpdateScaleFactor or Invalidate on the form.
' Many of them first check DesignMode, m_ParentForm and _isResizeActive, so changes made in the
' designer, or before the form is attached and resizing is active, are only stored. Exclusion
' settings are kept in two lists, one for size and one for font, filled and emptied through
' AddControlsToList and RemoveControlsFromList. Attachment runs through Site: the designer host's
' root container becomes ParentControl, and that setter resets the tracked controls and resolves
' the owning Form.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.Design
Imports System.Runtime.InteropServices
Imports App.AutoComplete

Namespace Brarevia.NetResize
''' <summary>
''' Component used to resize and rescale controls of a Form
''' </summary>
Partial Public Class NetResize
    Inherits System.ComponentModel.Component

#Region "Properties/Methods Implementation"

    ''' <summary>
    ''' Assigning the current value does nothing. A new value triggers Refresh only at run time,
    ''' with a parent form attached and resizing active; otherwise the value is just stored.
    ''' </summary>
    <DefaultValue(GetType(ColumnHeaderAutoResizeStyle), "ColumnContent")>
    <Category("NetResize")>
    <Description("Gets/Sets if NetResize must adjusts the width of all columns to fit the contents of their cells when ListView control will resized")>
    Public Property ListViewAutoResizeCols As ColumnHeaderAutoResizeStyle
        Get
            Return _columnHeaderAutoResizeStyle
        End Get
        Set(value As ColumnHeaderAutoResizeStyle)
            If _columnHeaderAutoResizeStyle <> value Then
                _columnHeaderAutoResizeStyle = value
                If Not DesignMode Then
                    If m_ParentForm IsNot Nothing AndAlso _isResizeActive Then
                        Refresh()
                    End If
                End If
            End If
        End Set
    End Property

    <Description("Gets/Sets if font size will be scaled when run-time DPI resolution is different from design-time DPI resolution (DPIDesignValue property).")>
    <DefaultValue(True)>
    <Category("NetResize")>
    Public Property DPIAutoResize As Boolean
        Get
            Return _dpiAutoResize
        End Get
        Set(value As Boolean)
            ' Unlike most setters here, a change calls ResizeForm(True) with no DesignMode or
            ' attachment check. Any such guard is left to ResizeForm.
            If value <> _dpiAutoResize Then
                _dpiAutoResize = value
                ResizeForm(True)
            End If
        End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)>
    <DesignOnly(True)>
    <RefreshProperties(RefreshProperties.Repaint)>
    <DefaultValue(96)>
    <Category("NetResize")>
    <Description("Gets/Sets Design-Time DPI resolution.")>
    Public Property DPIDesignValue As Integer
        Get
            Return _designDpi
        End Get
        Set(value As Integer)
            ' UpdateScaleFactor runs before ResizeForm so that the resize uses the scale factor
            ' recomputed from the new design DPI, not the old one.
            If _designDpi <> value Then
                _designDpi = value
                UpdateScaleFactor()
                ResizeForm(True)
            End If
        End Set
    End Property

    <Description("Gets the DPI factor value used to reduce or increase  Font size when DPIAutoReize is enabled.")>
    <Browsable(False)>
    <Category("NetResize")>
    Public ReadOnly Property DPIFontFactor As Single
        Get
            ' Returns the stored factor without recomputing it, so it reflects whatever the class
            ' last wrote into _baseFontScale.
            Return _baseFontScale
        End Get
    End Property

    <Description("Enable/Disable font cache.")>
    <Category("NetResize")>
    <DefaultValue(False)>
    Public Property DisableFontsCache As Boolean
        Get
            Return _bypassFontCache
        End Get
        Set(value As Boolean)
            ' Only the flag is stored; nothing is refreshed or resized when it changes.
            If value <> _bypassFontCache Then
                _bypassFontCache = value
            End If
        End Set
    End Property

    <Category("NetResize")>
    <DefaultValue(True)>
    <Description("Gets/Sets if controls resize of the form is enabled")>
    Public Property Enabled As Boolean
        Get
            Return _enabled
        End Get
        Set(value As Boolean)
            If value <> _enabled Then
                _enabled = value
                If Not DesignMode Then
                    ' The window property and the refresh are applied only when the component is
                    ' attached to a form and resizing is active. When detached, the flag is stored
                    ' and ParentControl applies it to the form's window on attach.
                    If m_ParentForm IsNot Nothing AndAlso _isResizeActive Then
                        If m_ParentForm IsNot Nothing Then
                            ' SetProp needs a real window handle, so the flag is mirrored onto the
                            ' window as 1 or 0 only once the handle exists. The property name
                            ' comes from the resource table.
                            If m_ParentForm.IsHandleCreated Then
                                NativeMethods.SetProp(m_ParentForm.Handle, ResourceStrings.ReadString(1631), New IntPtr(If(_enabled, 1, 0)))
                            End If
                        End If
                        Refresh()
                    End If
                End If
            End If
        End Set
    End Property

    <Description("Gets/Sets if specified control is excluded from resize of both size and font")>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Default Public Property ExcludedResize(oControl As Control, Children As ExcludedResizeEnum) As Boolean
        Get
            ' Reads True only when the control is in both the size list and the font list. For
            ' example, a control excluded only through ExcludedResizeCtrl reads False here.
            Return _excludedResizeControls.Contains(oControl) And _excludedResizeFonts.Contains(oControl)
        End Get
        Set(value As Boolean)
            ' True adds the control to both lists, with Children deciding how descendants are
            ' treated. False removes it from both, and Children plays no part in removal.
            If value Then
                AddControlsToList(_excludedResizeControls, oControl, Children)
                AddControlsToList(_excludedResizeFonts, oControl, Children)
                Return
            End If
            RemoveControlsFromList(_excludedResizeControls, oControl)
            RemoveControlsFromList(_excludedResizeFonts, oControl)
        End Set
    End Property

#Region "Property ExcludedResizeCtrl"

    ''' <summary>
    ''' Same add/remove pattern as the default indexer, but it touches only the size exclusion list,
    ''' so the control's font can still be scaled.
    ''' </summary>
    Public Property ExcludedResizeCtrl(oControl As Control, Children As ExcludedResizeEnum) As Boolean
        Get
            Return _excludedResizeControls.Contains(oControl)
        End Get
        Set(value As Boolean)
            If value Then
                AddControlsToList(_excludedResizeControls, oControl, Children)
                Return
            End If
            RemoveControlsFromList(_excludedResizeControls, oControl)
        End Set
    End Property

#End Region
#Region "Property ExcludedResizeFont"

    ''' <summary>
    ''' Touches only the font exclusion list, so the control is still moved and sized but its font
    ''' is left alone.
    ''' </summary>
    Public Property ExcludedResizeFont(oControl As Control, Children As ExcludedResizeEnum) As Boolean
        Get
            Return _excludedResizeFonts.Contains(oControl)
        End Get
        Set(value As Boolean)
            If value Then
                AddControlsToList(_excludedResizeFonts, oControl, Children)
                Return
            End If
            RemoveControlsFromList(_excludedResizeFonts, oControl)
        End Set
    End Property

#End Region

    <Description("Gets/Sets if Font Scale Dialog must be displayed when user press font scale dialog shortcut keys (see FontScaleShortcutKeys property).")>
    <Category("NetResize")>
    <DefaultValue(True)>
    Public Property FontScaleDialogEnabled As Boolean
        Get
            Return _fontScaleDialogEnabled
        End Get
        Set(value As Boolean)
            _fontScaleDialogEnabled = value
        End Set
    End Property

    <Description("Gets/Sets if Font Scale Dialog must be displayed using a glassed effect.")>
    <Category("NetResize")>
    <DefaultValue(True)>
    Public Property FontScaleDialogGlassed As Boolean
        Get
            Return _dialogOpacityEnabled
        End Get
        Set(value As Boolean)
            _dialogOpacityEnabled = value
        End Set
    End Property

    <DefaultValue(100)>
    <Category("NetResize")>
    <Description("Gets/Sets the percentage of scale to decrease calculated Font size during controls resizing. Default value is 100 (standard Font resize)")>
    Public Property FontScalePercent As Integer
        Get
            Return _fontScalePercent
        End Get
        Set(value As Integer)
            ' Values outside 0 to 100 are dropped without error. For example, 150 or -1 leaves the
            ' percentage unchanged, while changing 100 to 80 stores 80 and calls Refresh. This
            ' setter has no DesignMode or attachment check before Refresh.
            If value >= 0 Then
                If value <= 100 AndAlso _fontScalePercent <> value Then
                    _fontScalePercent = value
                    Refresh()
                End If
            End If
        End Set
    End Property

    <DefaultValue(True)>
    <Description("Gets/Sets if Font Scale percent must be saved/restored into registry.")>
    <Category("NetResize")>
    Public Property FontScaleSaveRestore As Boolean
        Get
            Return _fontScaleSaveRestore
        End Get
        Set(value As Boolean)
            _fontScaleSaveRestore = value
        End Set
    End Property

    <Category("NetResize")>
    <Description("Gets/Sets the shortcut keys with witch the user can display Font Scale Dialog.")>
    Public Property FontScaleShortcutKeys As Keys
        Get
            Return _fontScaleShortcutKeys
        End Get
        Set(value As Keys)
            _fontScaleShortcutKeys = value
        End Set
    End Property

    <DefaultValue(False)>
    <Description("Enable/Disable Fade In/Out Form effect into view.")>
    Public Property FormFadeEffect As Boolean
        Get
            Return _fadeEnabled
        End Get
        Set(value As Boolean)
            _fadeEnabled = value
        End Set
    End Property

    <Description("Gets/Sets interval speed of fadein/fadeout effect in milliseconds.")>
    <DefaultValue(15)>
    Public Property FormFadeSpeed As Integer
        Get
            Return _fadeSpeed
        End Get
        Set(value As Integer)
            ' The interval is clamped to at least 1 millisecond. For example, 0 or -5 is stored as
            ' 1.
            If value < 1 Then
                value = 1
            End If
            _fadeSpeed = value
        End Set
    End Property

    <Category("NetResize")>
    <Description("Enable/Disable background gradient effect of fotm")>
    <DefaultValue(False)>
    Public Property GradientEnabled As Boolean
        Get
            Return _gradientEnabled
        End Get
        Set(value As Boolean)
            ' The gradient setters share one pattern: on a real change they invalidate the parent
            ' form so it repaints with the new settings. They do this even in design mode and do
            ' nothing more when no form is attached.
            If _gradientEnabled <> value Then
                _gradientEnabled = value
                If m_ParentForm IsNot Nothing Then
                    m_ParentForm.Invalidate()
                End If
            End If
        End Set
    End Property

    <Category("NetResize")>
    <DefaultValue(GetType(Color), "Control")>
    <Description("Gets/Sets the background gradient end colour of form")>
    Public Property GradientEndColor As Color
        Get
            Return _gradientEndColor
        End Get
        Set(value As Color)
            ' Color equality also compares how the color was named. For example, Color.White and
            ' Color.FromArgb(255, 255, 255) are unequal, so switching between them still counts as
            ' a change and repaints the form.
            If Not (_gradientEndColor = value) Then
                _gradientEndColor = value
                If m_ParentForm IsNot Nothing Then
                    m_ParentForm.Invalidate()
                End If
            End If
        End Set
    End Property

    <Category("NetResize")>
    <DefaultValue(GetType(LinearGradientMode), "Vertical")>
    <Description("Gets/Sets background gradient effect direction of form")>
    Public Property GradientMode As LinearGradientMode
        Get
            Return _gradientMode
        End Get
        Set(value As LinearGradientMode)
            If _gradientMode <> value Then
                _gradientMode = value
                If m_ParentForm IsNot Nothing Then
                    m_ParentForm.Invalidate()
                End If
            End If
        End Set
    End Property

    <Category("NetResize")>
    <DefaultValue(GetType(Color), "ControlLightLight")>
    <Description("Gets/Sets the background gradient start colour of form")>
    Public Property GradientStartColor As Color
        Get
            Return _gradientStartColor
        End Get
        Set(value As Color)
            If Not (_gradientStartColor = value) Then
                _gradientStartColor = value
                If m_ParentForm IsNot Nothing Then
                    m_ParentForm.Invalidate()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Friend read-only views let other classes in the assembly query the component's state without
    ''' changing it.
    ''' </summary>
    Friend ReadOnly Property IsResizeActive As Boolean
        Get
            Return _isResizeActive
        End Get
    End Property

    Friend ReadOnly Property IsStarted As Boolean
        Get
            ' Reports _formLoaded, not _isResizeActive; the two flags are tracked separately.
            Return _formLoaded
        End Get
    End Property

    Friend ReadOnly Property IsDesignMode As Boolean
        Get
            Return DesignMode
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    <DefaultValue(True)>
    <Description("Gets/Sets if AutoEllipse property of all Label controls must sets to True when resized.")>
    <Category("NetResize")>
    Public Property LabelsAutoEllipse As Boolean
        Get
            Return _labelsAutoEllipse
        End Get
        Set(value As Boolean)
            _labelsAutoEllipse = value
        End Set
    End Property

    <Description("Gets/sets the maximum size the form can be resized to.")>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Browsable(False)>
    Public Property MaximumSize As Size
        Get
            ' When no form is attached the getter returns an empty Size (0, 0) and the setter is
            ' ignored. The value always lives on the form, never in this component.
            If m_ParentForm IsNot Nothing Then
                Return m_ParentForm.MaximumSize
            Else
                Return Nothing
            End If
        End Get
        Set(value As Size)
            If m_ParentForm IsNot Nothing Then
                m_ParentForm.MaximumSize = value
            End If
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Browsable(False)>
    <Description("Gets/Sets the minimum size the form can be resized to.")>
    Public Property MinimumSize As Size
        Get
            ' Mirrors MaximumSize: it reads and writes the form's own MinimumSize and returns an
            ' empty Size when detached.
            If m_ParentForm IsNot Nothing Then
                Return m_ParentForm.MinimumSize
            Else
                Return Nothing
            End If
        End Get
        Set(value As Size)
            If m_ParentForm IsNot Nothing Then
                m_ParentForm.MinimumSize = value
            End If
        End Set
    End Property

    Public Property OriginalControlLocation(oControl As Control) As Point
        Get
            ' Looks up the AnchorInfo that FindSettings keeps for the control. A control with no
            ' recorded settings reads as Point.Empty, and assigning to it is ignored.
            Dim settings As AnchorInfo = FindSettings(oControl)
            If settings IsNot Nothing Then
                Return New Point(settings.OriginalLeft, settings.OriginalTop)
            Else
                Return Point.Empty
            End If
        End Get
        Set(value As Point)
            ' Overwrites the recorded baseline position. Nothing is resized here, so the new
            ' baseline is used on a later resize.
            Dim settings As AnchorInfo = FindSettings(oControl)
            If settings IsNot Nothing Then
                settings.OriginalLeft = value.X
                settings.OriginalTop = value.Y
            End If
        End Set
    End Property

    Public Property OriginalControlSize(oControl As Control) As Size
        Get
            ' Same lookup as OriginalControlLocation, but for the recorded width and height. An
            ' untracked control reads Size.Empty and ignores assignment.
            Dim settings As AnchorInfo = FindSettings(oControl)
            If settings IsNot Nothing Then
                Return New Size(settings.OriginalWidth, settings.OriginalHeight)
            Else
                Return Size.Empty
            End If
        End Get
        Set(value As Size)
            Dim settings As AnchorInfo = FindSettings(oControl)
            If settings IsNot Nothing Then
                settings.OriginalWidth = value.Width
                settings.OriginalHeight = value.Height
            End If
        End Set
    End Property

    <Browsable(False)>
    <Description("Get the original client rectangle of the Form at runtime")>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property OriginalFormClientRectangle As Rectangle
        Get
            Return _originalClientRectangle
        End Get
        Set(value As Rectangle)
            ' With a form attached, assigning re-captures the form's state through SaveFormState,
            ' passing _clientRectangleSaved, and then reruns ResizeForm(True). When detached,
            ' nothing happens.
            If m_ParentForm IsNot Nothing Then
                SaveFormState(True, _clientRectangleSaved)
                ResizeForm(True)
            End If
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Description("Gets/Sets the original Height of the Form")>
    <Browsable(False)>
    Public Property OriginalFormHeight As Integer
        Get
            Return _originalFormHeight
        End Get
        Set(value As Integer)
            ' The original form bounds are plain stores. Changing them triggers no resize.
            _originalFormHeight = value
        End Set
    End Property

    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Description("Get/Sets the original Left position of the Form")>
    Public Property OriginalFormLeft As Integer
        Get
            Return _savedLeft
        End Get
        Set(value As Integer)
            _savedLeft = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    <Description("Gets/Sets the original Top position of the Form")>
    <Browsable(False)>
    Public Property OriginalFormTop As Integer
        Get
            Return _savedTop
        End Get
        Set(value As Integer)
            _savedTop = value
        End Set
    End Property

    <Browsable(False)>
    <Description("Gets/Sets the original Width of the Form")>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property OriginalFormWidth As Integer
        Get
            Return _originalFormWidth
        End Get
        Set(value As Integer)
            _originalFormWidth = value
        End Set
    End Property

    <Category("NetResize")>
    <Description("Gets/Sets if MinimumSize property of form must be sets to original design time Size.")>
    <DefaultValue(False)>
    Public Property OriginalMinimumSize As Boolean
        Get
            Return _originalMinimumSize
        End Get
        Set(value As Boolean)
            _originalMinimumSize = value
        End Set
    End Property

    <Description("Gets/Sets parent container control. This property is for internal use only. Don't use this property.")>
    <Browsable(False)>
    <DefaultValue(CStr(Nothing))>
    Public Property ParentControl As ContainerControl
        Get
            Return _parentContainer
        End Get
        Set(value As ContainerControl)
            ' The previous attachment is reset before the new container is stored. The first
            ' ResetControls argument is False when there was no container yet, or when the form
            ' has closed and the container is being cleared. In every other case it is True.
            If _parentContainer IsNot value Then
                If _parentContainer Is Nothing Then
                    ResetControls(False, False)
                ElseIf m_ParentForm Is Nothing OrElse Not _formClosed OrElse value IsNot Nothing Then
                    ResetControls(True, False)
                Else
                    ResetControls(False, False)
                End If
                _parentContainer = value
                ' The form reference is resolved only at run time, so in the designer m_ParentForm
                ' stays as it was.
                If Not DesignMode Then
                    If _parentContainer IsNot Nothing Then
                        ' FindForm walks up to the owning Form, which can be Nothing if the
                        ' container is not yet placed on one. In that case the window property and
                        ' KeyPreview are skipped.
                        m_ParentForm = _parentContainer.FindForm()
                        If m_ParentForm IsNot Nothing Then
                            If m_ParentForm.IsHandleCreated Then
                                ' Mirrors Enabled onto the form's window, as the Enabled setter
                                ' does, so the flag is present from the moment of attachment.
                                NativeMethods.SetProp(m_ParentForm.Handle, ResourceStrings.ReadString(1631), New IntPtr(If(_enabled, 1, 0)))
                            End If
                            ' KeyPreview makes the form receive key events before its focused
                            ' control does.
                            m_ParentForm.KeyPreview = True
                        End If
                    Else
                        ' When detaching from a form that has already closed, a HandleDestroyed
                        ' handler is attached before the reference is dropped. This lets cleanup
                        ' run when the window is actually destroyed. In any other detach, the
                        ' closed flag is reset.
                        If m_ParentForm IsNot Nothing AndAlso _formClosed AndAlso value Is Nothing Then
                            AddHandler m_ParentForm.HandleDestroyed, AddressOf OnFormHandleDestroyed
                        Else
                            _formClosed = False
                        End If
                        m_ParentForm = Nothing
                    End If
                End If
            End If
        End Set
    End Property

    <Description("Gets the Form object attached to a NetResize object.")>
    <Browsable(False)>
    Public ReadOnly Property ParentForm As Form
        Get
            Return m_ParentForm
        End Get
    End Property

    <DefaultValue(True)>
    <Description("Gets/Sets if font resize  of the controls is enabled")>
    <Category("NetResize")>
    Public Property ResizeFont As Boolean
        Get
            Return _resizeFont
        End Get
        Set(value As Boolean)
            If _resizeFont <> value Then
                _resizeFont = value
                ' Same guard as ListViewAutoResizeCols: refresh only at run time, with an attached
                ' form and resizing active.
                If Not DesignMode AndAlso m_ParentForm IsNot Nothing AndAlso _isResizeActive Then
                    Refresh()
                End If
            End If
        End Set
    End Property

    <Category("NetResize")>
    <DefaultValue(GetType(ResizeModeEnum), "rmExtended")>
    <Description("Gets/Sets resizing method used by component. Default is Advanced mode.")>
    Public Property ResizeMode As ResizeModeEnum
        Get
            Return _resizeMode
        End Get
        Set(value As ResizeModeEnum)
            ' The value is stored without comparing it to the current one. So assigning the same
            ' non-extended mode again repeats ClearCompositedStyle on the parent form.
            _resizeMode = value
            ' Any mode other than rmExtended clears the composited style of the children as soon
            ' as it is set. Switching back to rmExtended only stores the value.
            If _resizeMode <> ResizeModeEnum.rmExtended Then
                ClearCompositedStyle(m_ParentForm)
            End If
        End Set
    End Property

    <Browsable(False)>
    <Description("Gets/Ses the ISite of the Component. This property is for internal use only. Don't use this property.")>
    Public Overrides Property Site As ISite
        Get
            Return MyBase.Site
        End Get
        Set(value As ISite)
            ' The base Site is set first so the component is sited before ParentControl reacts to
            ' the change.
            MyBase.Site = value
            If value IsNot Nothing Then
                ' The designer host service is usually available only while the component is sited
                ' in a designer. If it is missing, ParentControl is left as it is.
                Dim host As IDesignerHost = TryCast(value.GetService(GetType(IDesignerHost)), IDesignerHost)
                If host IsNot Nothing Then
                    Dim root As IComponent = host.RootComponent
                    ' Only a root that is a ContainerControl, such as a Form or UserControl,
                    ' becomes the parent. Any other root type is ignored.
                    If TypeOf root Is ContainerControl Then
                        Try
                            ParentControl = DirectCast(root, ContainerControl)
                        Catch ex As Exception
                            ParentControl = Nothing
                        End Try
                    End If
                End If
            Else
                ' Removing the site also detaches the component from its container and form
                ' through the ParentControl setter.
                ParentControl = Nothing
            End If
        End Set
    End Property

#End Region

End Class
End Namespace

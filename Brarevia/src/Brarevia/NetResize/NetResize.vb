' Extender component that adds resize-related properties to controls, text boxes and a hosted
' form, and can be attached to a form at run time through its form constructors. Those
' constructors attach the form, optionally resize it, set the construction flags, then call
' UpdateScaleFactor, LockFormLayout, optionally OnParentLoad, and finally ResizeForm, in that
' order. canResizeForm reads the same flags together with _isResizeActive, so later resize work
' depends on that setup. GetClientArea works out the area left inside a control after its docked
' children and can also collect child hosts into _compositedHosts.
#Region "Imports"

Imports System.ComponentModel

Imports System.Windows.Forms.Design
Imports System.ComponentModel.Design

Imports System.Drawing.Drawing2D

Imports App.AutoComplete

#End Region

Namespace Brarevia.NetResize

	<ProvideProperty("ResizeChildren", GetType(Control)), _
	ProvideProperty("ResizeTextBoxMultiline", GetType(TextBox)), _
	ProvideProperty("ResizeFont", GetType(Control)), _
	DefaultEvent("BeforeControlResize"), _
	DefaultProperty("Enabled"), _
	ProvideProperty("ResizeControl", GetType(Control)), _
	ToolboxBitmap(GetType(NetResize), "NetResize.bmp")> _
	Partial Public Class NetResize
		Inherits System.ComponentModel.Component
		Implements ISupportInitialize
		Implements IExtenderProvider

		''' <summary>
		''' Created in InitializeComponent and disposed in Dispose only when disposing is True.
		''' </summary>
		Private _components As System.ComponentModel.IContainer

		Private _autoSaveLayout As Boolean = False
		Private _controlAnchors As New Dictionary(Of Control, AnchorInfo)
		Private _originalClientArea As Rectangle = Rectangle.Empty
		Private _fontScale As Single = 1.0F
		Private _heightScale As Single = 1.0F
		Private _widthScale As Single = 1.0F
		Private _dataGridViewAutoResize As Boolean = False
		Private _dataGridColumnsAutoSize As DataGridViewAutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
		Private _autoSizeDataGridHeaderHeight As Boolean = True
		Private _dataGridRowsAutoSize As DataGridViewAutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCellsExceptHeaders
		Private _listViewAutoSizeEnabled As Boolean = False
		Private _columnHeaderAutoResizeStyle As ColumnHeaderAutoResizeStyle = ColumnHeaderAutoResizeStyle.ColumnContent
		Private _isDisposed As Boolean = False
		Private _dpiAutoResize As Boolean = True
		Private _designDpi As Integer = 96
		Private _baseFontScale As Single = 1.0F
		Private _bypassFontCache As Boolean = False
		Private _enabled As Boolean = True
		Private _excludedResizeControls As New List(Of Control)
		Private _excludedResizeFonts As New List(Of Control)
		Private _settingsByTypeName As New Dictionary(Of String, ResizeOptions)
		''' <summary>
		''' Filled only by GetClientArea when bCollectHosts is True, and cleared at the start of
		''' each such call, so it holds the hosts from the latest collecting pass.
		''' </summary>
		Private _compositedHosts As New List(Of Control)
		Private _fontScaleDialogEnabled As Boolean = True
		Private _dialogOpacityEnabled As Boolean = True
		Private _fontScalePercent As Integer = 100
		Private _fontScaleSaveRestore As Boolean = True
		Private _fontScaleShortcutKeys As Keys = Keys.Z Or Keys.Shift Or Keys.Control
		Private _fadeEnabled As Boolean = False
		Private _fadeSpeed As Integer = 15
		Private _gradientEnabled As Boolean = False
		Private _gradientEndColor As Color = SystemColors.Control
		Private _gradientMode As LinearGradientMode = LinearGradientMode.Vertical
		Private _gradientStartColor As Color = SystemColors.ControlLightLight
		''' <summary>
		''' _isConstructed, _clientRectangleSaved and _isResizeActive must all be True, with a form
		''' attached, before canResizeForm returns True.
		''' </summary>
		Private _isConstructed As Boolean = False
		Private _clientRectangleSaved As Boolean = False
		Private _isResizeActive As Boolean = False
		Private _formLoaded As Boolean = False
		Private _labelsAutoEllipse As Boolean = True
		Private _lastFontScale As Single = 1.0F
		Private _lastHeightScale As Single = 1.0F
		Private _lastWidthScale As Single = 1.0F
		Private _originalClientRectangle As Rectangle = Rectangle.Empty
		Private _originalFormHeight As Integer = 0
		Private _savedLeft As Integer = 0
		Private _isMinimized As Boolean = False
		Private _savedTop As Integer = 0
		Private _originalFormWidth As Integer = 0
		Private _formWindowState As FormWindowState = FormWindowState.Normal
		Private _originalMinimumSize As Boolean = False
		Private _parentContainer As ContainerControl = Nothing
		''' <summary>
		''' The hosted form; it stays Nothing unless a form constructor assigns it, and
		''' canResizeForm returns False while it is Nothing.
		''' </summary>
		Private WithEvents m_ParentForm As Form = Nothing
		Private _formClosed As Boolean = False
		Private _controlPropertiesScaled As Boolean = False
		Private _fontProperties As ControlResizeInfo() = New ControlResizeInfo() {}
		Private _heightProperties As ControlResizeInfo() = New ControlResizeInfo() {}
		Private _widthProperties As ControlResizeInfo() = New ControlResizeInfo() {}
		Private _resizeFont As Boolean = True
		Private _fontCache As New Dictionary(Of String, Font)
		Private _resizeMode As ResizeModeEnum = ResizeModeEnum.rmExtended
		Private Const _debugLogging As Boolean = False
		Private _restoreSizeOnly As Boolean = False

#Region "Methods, Properties & Events"

		<System.Diagnostics.DebuggerNonUserCode()> _
		Public Sub New(ByVal container As System.ComponentModel.IContainer)
			' Chains to the parameterless constructor so settings and the component container
			' exist before the component is added to the designer container; a Nothing container
			' just skips the Add.
			MyClass.New()

			'Required by the Windows.Forms Component Designer
			If Not (container Is Nothing) Then
				container.Add(Me)
			End If

		End Sub 'New

		<System.Diagnostics.DebuggerNonUserCode()> _
		Public Sub New()

			' When a form constructor chains here, the field initializers above have already run,
			' so these settings start from the declared defaults.
			InitializeControlSettings()

			'This call is required by the Component Designer.
			InitializeComponent()

		End Sub 'New

		<Description("This constructor can be used to host specified Form object at runtime.")> _
		Public Sub New(ByVal oForm As Form)
			' Passing 0 for width and height keeps the form's current size, because the full
			' constructor resizes only when both values are positive.
			MyClass.New(oForm, 0, 0, False)
		End Sub 'New

		<Description("This constructor can be used to host specified Form object at runtime.")> _
		Public Sub New(ByVal oForm As Form, ByVal bFormLoadEvent As Boolean)
			MyClass.New(oForm, 0, 0, bFormLoadEvent)
		End Sub 'New

		<Description("This constructor can be used to host specified Form object at runtime.")> _
		Public Sub New(ByVal oForm As Form, ByVal iWidth As Integer, ByVal iHeight As Integer)
			MyClass.New(oForm, iWidth, iHeight, False)
		End Sub 'New

		<Description("This constructor can be used to host specified Form object at runtime.")> _
		Public Sub New(ByVal oForm As Form, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal bFormLoadEvent As Boolean)
			MyClass.New()

			Me.m_ParentForm = oForm
			' Both sizes must be positive; for example 800 by 0 leaves the form's size unchanged.
			If (iWidth > 0) AndAlso (iHeight > 0) Then
				Me.m_ParentForm.Size = New Size(iWidth, iHeight)
			End If

			Me._isConstructed = True
			' Without the load-event option the client rectangle counts as saved at once; with it,
			' the flag starts False.
			Me._clientRectangleSaved = Not bFormLoadEvent
			Me.UpdateScaleFactor()
			Me.LockFormLayout(True, bFormLoadEvent)

			' With the load-event option the load handler is invoked directly here with empty
			' arguments instead of waiting for the form's Load event.
			If bFormLoadEvent Then
				Me.OnParentLoad(Me.m_ParentForm, EventArgs.Empty)
			End If
			' Runs last, after the scale factor is updated and the layout is locked.
			Me.ResizeForm(True)

		End Sub 'New

		'NOTE: The following procedure is required by the Component Designer
		'It can be modified using the Component Designer.  Do not modify it
		'using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me._components = New System.ComponentModel.Container
		End Sub 'InitializeComponent

		<System.Diagnostics.DebuggerNonUserCode()> _
		Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
			' The Finally block makes sure the base Dispose runs even if disposing the component
			' container throws.
			Try
				If disposing Then
					If (Not Me._components Is Nothing) Then
						Me._components.Dispose()
					End If
				End If
			Finally
				MyBase.Dispose(disposing)
			End Try
		End Sub 'Dispose

		<Description("This event is fired before a control need to be resized.")> _
		Public Event BeforeControlResize As BeforeControlResizeEventHandler
		<Description("This event is fired before a Form will be resized.")> _
		Public Event BeforeFormResize As BeforeFormResizeEventHandler
		<Description("This event is fired before a Form will be resized.")> _
		Public Event BeforeFormResizing As BeforeFormResizingEventHandler

		<Description("This event is fired after a Form is resized.")> _
		Public Event AfterFormResize As AfterFormResizeEventHandler
		<Description("This event is fired after a Form is resized.")> _
		Public Event AfterFormResizing As AfterFormResizingEventHandler
		<Description("This event is fired after a control is resized")> _
		Public Event AfterControlResize As AfterControlResizeEventHandler

		<Description("This event is fired every time a control in the hosted form receive focus.")> _
		Public Event ControlChangeFocus As ControlChangeFocusEventHandler

		''' <summary>
		''' Returns True only when a form is attached and the active, constructed and saved flags
		''' are all True; any other combination gives False.
		''' </summary>
		Private Function canResizeForm() As Boolean
			If Not Me.m_ParentForm Is Nothing Then
				If Me._isResizeActive AndAlso Me._isConstructed Then
					Return Me._clientRectangleSaved
				End If
			End If
			Return False
		End Function 'canResizeForm

#Region "Friends"

		''' <summary>
		''' Starts from a copy of oBounds and moves or shrinks it for each docked child; a Nothing
		''' control returns the bounds unchanged, though the host list is still cleared when
		''' collecting.
		''' </summary>
		Friend Function GetClientArea( _
		ByVal oControl As Control, ByVal oBounds As System.Drawing.Rectangle, _
		ByVal bCollectHosts As Boolean) As System.Drawing.Rectangle

			Dim oReturnBounds As New System.Drawing.Rectangle(oBounds.Location, oBounds.Size)
			If bCollectHosts Then
				Me._compositedHosts.Clear()
			End If

			If Not oControl Is Nothing Then
				If TypeOf oControl Is Form Then
					Dim oForm As Form
					oForm = CType(oControl, Form)
					If oForm.Menu IsNot Nothing Then
						' Only the top edge moves down by the menu height; the height is not
						' reduced here.
						oReturnBounds.Y += SystemInformation.MenuHeight
					End If
				End If

				' Children are visited in collection order, and each docked child narrows the
				' rectangle by its full width or height.
				For Each oCtl As Control In oControl.Controls
					If bCollectHosts Then
						If oCtl.HasChildren Then
							' Children that host controls of their own are made composited, and
							' each with a window is recorded, also when it was composited before.
							If Me.SetCompositedStyle(oCtl, True, True, False) OrElse oCtl.IsHandleCreated Then
								Me._compositedHosts.Add(oCtl)
							End If
						End If
					End If
					' Fill and None docking leave the rectangle as it is. For example, bounds of
					' 0,0,800,600 with a left child 100 wide and a top child 30 high give
					' 100,30,700,570. Right and Bottom reduce only the width or height, without
					' moving X or Y.
					Select Case oCtl.Dock
						Case DockStyle.Left
							oReturnBounds.X += oCtl.Width
							oReturnBounds.Width -= oCtl.Width
						Case DockStyle.Right
							oReturnBounds.Width -= oCtl.Width
						Case DockStyle.Top
							oReturnBounds.Y += oCtl.Height
							oReturnBounds.Height -= oCtl.Height
						Case DockStyle.Bottom
							oReturnBounds.Height -= oCtl.Height
					End Select

				Next
			End If
			Return oReturnBounds
		End Function 'GetClientArea

#End Region

#End Region

	End Class 'NetResize

End Namespace 'Brarevia.NetResize

#Region " Imports "

Imports System.IO
Imports System.Threading
Imports System.Reflection
Imports System.ComponentModel
Imports System.Globalization
Imports App.AutoComplete

#End Region

Namespace Brarevia.NetResize
Partial Public Class NetResize
	Inherits Component
	Implements IExtenderProvider
	Implements ISupportInitialize

#Region " Properties Fields "
	''' <summary>
	''' Remove the composited style from all the child controls of the form that contain other controls.
	''' </summary>
	Private Sub ClearCompositedStyle(oParentControl As Form)
		If oParentControl Is Nothing Then Return
		'Cycle all main form controls
		For Each oControl As Control In oParentControl.Controls
			' Only direct children that host other controls can have the composited style.
			If oControl.HasChildren = True Then
				SetCompositedStyle(oControl, False, False, True)
			End If
		Next
	End Sub
#End Region

#Region " Extender Provider "

	'----------------------------------------------------------------------------------------------------
	''' <summary>
	''' Decide if the extended properties can be provided to a control.
	''' </summary>
	''' <param name="extendee">The control to which this class can be extended.</param>
	''' <returns>Decide if a control can be extended.</returns>
	''' <seelaso cref="IExtenderProvider.CanExtend"/>
	'----------------------------------------------------------------------------------------------------
	Public Function CanExtend( _
	 ByVal extendee As Object _
	 ) As Boolean Implements IExtenderProvider.CanExtend

		' Forms are excluded, so only controls hosted inside a form receive the extended
		' properties.
		If TypeOf extendee Is Control AndAlso Not TypeOf extendee Is Form Then
			Dim ctlControlToExtend As Control = CType(extendee, Control)
			' Each control the designer asks about gets an AnchorInfo entry as a side effect.
			GetOrAddSettings(ctlControlToExtend)
			Return True
		Else
			Return False
		End If

	End Function

#End Region

#Region " Font Scaling Methods "

	'--------------------------------------------------------------------------------
	''' <summary>
	''' Get a Font Object calculated according to the form zoom percent
	''' </summary>
	''' <param name="oFont">Source Font Object</param>
	''' <param name="sngSize">Font new Size</param>
	''' <returns>Returns a new Font Object calculated according to the form zoom percent</returns>
	'--------------------------------------------------------------------------------
	Friend Function GetScaledFont(oFont As Font, sngSize As Single) As Font

		' Nothing is returned for a missing font and for a size that is zero, negative or NaN, so
		' callers must treat Nothing as "keep the current font".
		If oFont Is Nothing OrElse Not (sngSize > 0) Then Return Nothing

		' The base scale is applied only while _dpiAutoResize is set. Example: size 9 with a
		' base scale of 1.2 gives 10.8, and without the flag it stays 9.
		Dim sngNewFontSize As Single = sngSize * If(
		 _dpiAutoResize = True,
		 _baseFontScale, 1)

		' When the scaled size equals the current size, Nothing is returned and no font is created
		' or cached.
		If oFont.Size <> sngNewFontSize Then
			Dim sFontKey As String =
			 BuildFontKey(oFont, sngNewFontSize)

			' In bypass mode every call creates a new Font that no other control shares.
			If _bypassFontCache Then
				Return New Font(
				 oFont.FontFamily,
				 sngNewFontSize,
				 oFont.Style,
				 oFont.Unit,
				 oFont.GdiCharSet,
				 oFont.GdiVerticalFont)
			ElseIf _fontCache.ContainsKey(sFontKey) Then
				' A cached Font is shared by every control that asked for the same key.
				Return _fontCache.Item(sFontKey)
			Else
				Dim oNewFont As Font =
				 New Font(
				  oFont.FontFamily,
				  sngNewFontSize,
				  oFont.Style,
				  oFont.Unit,
				  oFont.GdiCharSet,
				  oFont.GdiVerticalFont)
				' The key is checked before Add, so a second request for the same key never
				' reaches this Add.
				_fontCache.Add(sFontKey, oNewFont)
				Return oNewFont
			End If
		Else
			Return Nothing
		End If

	End Function
	''' <summary>
	''' Assign a font to a control property and manage exceptions.
	''' </summary>
	''' <param name="oControl">Control to use.</param>
	''' <param name="oFont">Font to assign.</param>
	Public Sub SetNewFont(oControl As Control, oFont As Font)

		' Focus is read before the font is assigned so it can be restored afterwards.
		Dim bFocused As Boolean = oControl.Focused

		' Any exception from the assignment is swallowed, and the focus handling in Finally still
		' runs.
		Try

			oControl.Font = oFont

		Catch ex As Exception

		Finally

			If bFocused Then
				' The native lookups run only when Focus() fails on a handle-created, visible,
				' enabled tab stop.
				If Not oControl.Focus() AndAlso oControl.IsHandleCreated AndAlso oControl.Visible AndAlso oControl.Enabled AndAlso oControl.TabStop Then
					Dim oActiveWindow As IntPtr = NativeMethods.GetActiveWindow()
					If Not oActiveWindow.Equals(IntPtr.Zero) Then
						If NativeMethods.IsChild(oActiveWindow, oControl.Handle) Then
							NativeMethods.SetFocus(oControl.Handle)
						End If
					End If
				End If
			End If

		End Try

	End Sub

	'----------------------------------------------------------------------------------------------------
	''' <summary>
	''' Compose a string used to identify a Font Object calculated according to the form zoom percent
	''' </summary>
	''' <param name="oFont">Font Object.</param>
	''' <param name="sngSize">Size used.</param>
	''' <returns>Returns the key used to identify a Font Object calculated according to the form zoom percent.</returns>
	'----------------------------------------------------------------------------------------------------
	Private Function BuildFontKey(oFont As Font, sngSize As Single) As String

		' The key holds family, size, unit, charset, vertical flag and style, which are the same
		' values passed to the Font constructor. Fonts that differ in any of them get separate
		' cache entries.
		Return String.Format(
		CultureInfo.CurrentCulture,
		ResourceStrings.ReadString(1156),
		oFont.FontFamily.Name,
		sngSize,
		CInt(oFont.Unit),
		oFont.GdiCharSet,
		oFont.GdiVerticalFont,
		oFont.Style)

	End Function
	''' <summary>
	''' Use the current font scale percent to calculate a scaled value
	''' </summary>
	''' <param name="sngValue">Value</param>
	''' <param name="sngFactor">Scale factor, adjusted by the current font scale percent when greater than 1.</param>
	''' <returns>Calculated Value.</returns>
	Friend Function ScaleValue(sngValue As Single, sngFactor As Single) As Single

		' A negative scale leaves the factor as it is. Factors of 1 or less are never adjusted, so
		' the scale percent only affects growth, not shrinking.
		If _fontScalePercent >= 0 Then
			If _fontScalePercent <> 100 AndAlso sngFactor > 1 Then
				' Only the growth part of the factor is scaled. Example: factor 1.5 at 50 percent
				' gives 1 + 0.5 * 50 / 100 = 1.25.
				sngFactor = 1 + ((sngFactor - 1) * _fontScalePercent / 100)
			End If
		End If
		' The result is rounded to two decimals. Example: 10 * 1.25 = 12.5, and 3 * 1.333 = 3.999
		' becomes 4.
		Return CSng(Math.Round(sngValue * sngFactor, 2))

	End Function

#End Region

#Region " Extended Properties "

#Region " ResizeChildren "

	<DefaultValue(True)>
	<Description("Gets/Sets if children control can be resized.")>
	<Category("NetResize")>
	Public Function GetResizeChildren(oControl As Control) As Boolean
		Dim oResizeControl As AnchorInfo = FindSettings(oControl)
		If oResizeControl IsNot Nothing Then
			Return oResizeControl.ResizeChildren
		Else
			' Without stored settings the value matches DefaultValue(True).
			Return True
		End If
	End Function

#End Region

#Region " ResizeControl "

	<DefaultValue(True)>
	<Description("Gets/Sets if control can be resized.")>
	<Category("NetResize")>
	Public Function GetResizeControl(oControl As Control) As Boolean
		Dim oResizeControl As AnchorInfo = FindSettings(oControl)
		If oResizeControl IsNot Nothing Then
			' A control counts as resizable when either its width or its height may change.
			Return (oResizeControl.ResizeControlWidth OrElse oResizeControl.ResizeControlHeight)
		Else
			Return True
		End If
	End Function

#End Region

#Region " ResizeFont "

	<DefaultValue(True)>
	<Description("Gets/Sets if control font can be resized.")>
	<Category("NetResize")>
	Public Function GetResizeFont(oControl As Control) As Boolean
		Dim oResizeControl As AnchorInfo = FindSettings(oControl)
		If oResizeControl IsNot Nothing Then
			Return oResizeControl.ResizeFont
		Else
			Return True
		End If
	End Function

#End Region

#Region " ResizeTextBoxMultiline "

	<DefaultValue(True)>
	<Description("Gets/Sets if TextBox control multiline text is allowed.")>
	<Category("NetResize")>
	Public Function GetResizeTextBoxMultiline(oTextBox As TextBox) As Boolean
		Dim oResizeControl As AnchorInfo = FindSettings(oTextBox)
		If oResizeControl IsNot Nothing Then
			Return oResizeControl.ResizeTextBoxMultiline
		Else
			Return True
		End If
	End Function

#End Region

#Region " Get\Set "

	''' <summary>
	''' Add or get an AnchorInfo object associated to a Control.
	''' </summary>
	''' <param name="oControlToAdd">Control to use.</param>
	''' <returns>Associated AnchorInfo object.</returns>
	Private Function GetOrAddSettings(oControlToAdd As Control) As AnchorInfo

		Dim oResizeControl As AnchorInfo = FindSettings(oControlToAdd)
		If oResizeControl Is Nothing Then 'If the control has already been added to the dictionary don't add it again.
			oResizeControl = New AnchorInfo(Me, oControlToAdd)
			' Dictionary.Add throws on a duplicate key, and the FindSettings check above keeps
			' that from happening.
			_controlAnchors.Add(oControlToAdd, oResizeControl)
		End If

		Return oResizeControl

	End Function
	''' <summary>
	''' Get an AnchorInfo object associated to a Control.
	''' </summary>
	''' <param name="oControl">Control to use.</param>
	''' <returns>Associated AnchorInfo object.</returns>
	Private Function FindSettings(oControl As Control) As AnchorInfo

		If _controlAnchors.ContainsKey(oControl) Then
			Return _controlAnchors(oControl)
		Else
			Return Nothing
		End If

	End Function
	''' <summary>
	''' Check if a Control contains child Controls.
	''' </summary>
	''' <param name="oControl">Control to use.</param>
	''' <returns>Returns True if the control has child controls.</returns>
	Private Function HasResizableChildren(oControl As Control) As Boolean

		' When resizing is not enabled for the control, its children are reported as absent even
		' if it has some.
		If GetResizeChildren(oControl) Then
			Return (oControl.Controls IsNot Nothing AndAlso
			oControl.Controls.Count > 0)
		Else
			Return False
		End If

	End Function

#End Region

#End Region

#Region " Public Methods "

	'----------------------------------------------------------------------------------------------------
	''' <summary>
	''' Convert a Double value to Integer.
	''' </summary>
	''' <param name="dValue">Value to convert.</param>
	''' <returns>Converted value.</returns>
	'----------------------------------------------------------------------------------------------------
	<Description("Convert a Double value to Integer.")>
	<Category("NetResize")>
	Public Function DblToInt(dValue As Double) As Integer

		' Fix truncates toward zero, so 2.7 becomes 2 and -2.7 becomes -2. CInt alone would round
		' 2.5 to 2 and 3.5 to 4. Values outside the Integer range throw OverflowException.
		Return CInt(Fix(dValue))

	End Function

#End Region

#Region " Property Path Methods "

	''' <summary>
	''' Read the value of a property path of an object.
	''' </summary>
	''' <param name="oObject">Object to use.</param>
	''' <param name="sPropertyPath">Path of the property.</param>
	''' <returns>Value of the property.</returns>
	Private Function GetPropertyValue(oObject As Object, sPropertyPath As String) As Object

		Dim aParts As String() = New String() {}
		Dim iUpper As Integer = -1
		Dim oCurrent As Object = Nothing
		Dim i As Integer = 0

		Try

			aParts = Split(sPropertyPath, ResourceStrings.ReadString(1300))
			iUpper = aParts.GetUpperBound(0)
			oCurrent = oObject

			If iUpper > -1 Then
				For i = 0 To iUpper - 1
					' Every part except the last is walked here. Once a step yields Nothing,
					' InvokeMemberPath returns Nothing for the remaining steps.
					oCurrent = InvokeMemberPath(oCurrent, aParts(i))
				Next
			End If

			Return InvokeMemberPath(oCurrent, aParts(iUpper))

		Finally

			If oCurrent IsNot Nothing Then
				oCurrent = Nothing
			End If

		End Try

	End Function

	''' <summary>
	''' Read a member of an object, passing the arguments written in the member text.
	''' </summary>
	''' <param name="oObject">Object to use.</param>
	''' <param name="sMember">Member name with optional arguments.</param>
	''' <returns>Value of the member.</returns>
	Private Function InvokeMemberPath(oObject As Object, sMember As String) As Object

		Dim oResult As Object = Nothing
		Dim aArgs As Object() = New Object() {}
		Dim aArgStrings As String() = New String() {}
		Dim sName As String = ""
		Dim sArg As String = ""

		If oObject IsNot Nothing Then
			If sMember.Length > 0 Then
				Dim iOpen As Integer = sMember.IndexOf(ResourceStrings.ReadString(1303))
				Dim iClose As Integer = sMember.IndexOf(ResourceStrings.ReadString(1306))
				' Both markers must be present for arguments to be parsed. If the closing marker
				' comes before the opening one, Substring throws ArgumentOutOfRangeException.
				If iOpen > -1 And iClose > -1 Then
					aArgStrings = Split(sMember.Substring(iOpen + 1, iClose - iOpen - 1).Replace(ResourceStrings.ReadString(1309), ""), ResourceStrings.ReadString(1312))
					Dim iUpper As Integer = aArgStrings.GetUpperBound(0)
					ReDim aArgs(iUpper)
					For i As Integer = 0 To iUpper
						sArg = aArgStrings(i)
						If sArg.StartsWith(ResourceStrings.ReadString(1315)) And sArg.EndsWith(ResourceStrings.ReadString(1315)) Then
							' Quoted arguments are passed as strings with the surrounding quotes
							' removed.
							aArgs(i) = sArg.Substring(1, sArg.Length - 2)
						ElseIf sArg.Length > 0 Then
							If IsNumeric(sArg) Then
								' Numeric text is passed as Integer. CInt rounds fractional text
								' and throws on values outside the Integer range.
								aArgs(i) = CInt(sArg)
							Else
								aArgs(i) = sArg
							End If
						Else
							aArgs(i) = sArg
						End If
					Next
					sName = sMember.Substring(0, iOpen).Trim()
				Else
					sName = sMember
				End If
				' Arguments are passed to the Get call, so a member with arguments is read as an
				' indexed property. Without markers, aArgs stays empty.
				oResult = CallByName(oObject, sName, CallType.Get, aArgs)
			End If
		End If

		Return oResult

	End Function

#End Region

#Region " HotKey Methods "

	'----------------------------------------------------------------------------------------------------
	''' <summary>
	''' Indicates whether the property should be persisted.
	''' </summary>
	''' <returns>True if the property value has been changed from its default; otherwise, false. </returns>
	''' <seealso cref="System.ComponentModel.Design.IDesignerSerializationService.Serialize"/>
	''' <remarks>Indicates whether the property should be persisted by the designer code serialization.
	''' This code is required to avoid serialization of the default values.</remarks>
	'----------------------------------------------------------------------------------------------------
	Protected Function ShouldSerializeFontScaleShortcutKeys() As Boolean

		' The shortcut is serialized only when it differs from the default, Ctrl+Shift+Z.
		Return (_fontScaleShortcutKeys <> (Keys.Control Or Keys.Shift Or Keys.Z))

	End Function

#End Region

#Region " Control PropertyFont "

	<Description("This method can be used to add automatic font resize of controls properties other than standard ""Font"" property.")>
	Public Sub AddControlPropertyFont(oControl As Object, sPropertyName As String)

		Dim oFontSource As Font = Nothing, oFont As New ControlResizeInfo

		Dim iTotal As Integer = 0

		Try

			' The property must hold a Font. Any other type throws InvalidCastException, and
			' Nothing fails on .Size below.
			oFontSource = CType(GetPropertyValue(oControl, sPropertyName), Font)

			oFont.Target = oControl
			oFont.Name = sPropertyName
			' The size is stored times 100 as an integer. Example: 8.25 is stored as 825.
			oFont.OriginalValue = CInt(oFontSource.Size * 100)

			iTotal = _fontProperties.Length

			' The array grows by one slot per call. _fontProperties must already be allocated for
			' Length to work.
			ReDim Preserve _fontProperties(iTotal)
			_fontProperties(iTotal) = oFont

		Finally

			If oFontSource IsNot Nothing Then
				oFontSource = Nothing
			End If

		End Try

	End Sub

#End Region

#Region " Control PropertyHeight "

	<Description("This method can be used to add automatic vertical resize of controls properties other than standard ""Height"" property.")>
	Public Sub AddControlPropertyHeight(oControl As Object, sPropertyName As String)

		Dim oVertical As New ControlResizeInfo
		Dim iTotal As Integer = 0

		oVertical.Target = oControl
		oVertical.Name = sPropertyName
		' CInt of Nothing gives 0, so a property that returns Nothing is recorded with Index 0.
		oVertical.OriginalValue = CInt(GetPropertyValue(oControl, sPropertyName))

		iTotal = _heightProperties.Length

		ReDim Preserve _heightProperties(iTotal)
		' Height entries go to _heightProperties and width entries to _widthProperties.
		_heightProperties(iTotal) = oVertical

	End Sub

#End Region

#Region " Control PropertyWidth "

	<Description("This method can be used to add automatic horizontal resize of controls properties other than standard ""Width"" property.")>
	Public Sub AddControlPropertyWidth(oControl As Object, sPropertyName As String)

		Dim oHorizontal As New ControlResizeInfo
		Dim iTotal As Integer = 0

		oHorizontal.Target = oControl
		oHorizontal.Name = sPropertyName
		oHorizontal.OriginalValue = CInt(GetPropertyValue(oControl, sPropertyName))

		iTotal = _widthProperties.Length

		ReDim Preserve _widthProperties(iTotal)
		_widthProperties(iTotal) = oHorizontal

	End Sub

#End Region

#Region " Begin Init, End Init "

	''' <summary>
	''' Signals the object that initialization is starting.
	''' </summary>
	''' <seelaso cref="ISupportInitialize.BeginInit"/>
	Public Sub BeginInit() Implements ISupportInitialize.BeginInit
		' AttachControl registers controls only after both BeginInit and EndInit have run.
		_isConstructed = True
	End Sub

	<Description("This method can be called for proportionally adapting the size of the form if in development environment has been designed with a different resolution than the target computer at runtime")>
	Public Sub ChangeFormResolution(OriginalResolutionWith As Integer, OriginalResolutionHeight As Integer)

		If m_ParentForm IsNot Nothing Then
			Dim oScreen As Screen = Screen.FromControl(m_ParentForm)
			' The multiplication happens before the integer division to keep precision. Example:
			' width 800 designed at 1280, shown on a 1920-wide screen, gives 800 * 1920 \ 1280 =
			' 1200. A zero original resolution throws DivideByZeroException.
			Dim iWidth As Integer = (m_ParentForm.Width * oScreen.Bounds.Width) \ OriginalResolutionWith
			Dim iHeight As Integer = (m_ParentForm.Height * oScreen.Bounds.Height) \ OriginalResolutionHeight
			m_ParentForm.Size = New Size(iWidth, iHeight)
		End If

	End Sub

	''' <summary>
	''' Attach a control and its children to the resize management.
	''' </summary>
	''' <param name="oControl">Control to attach.</param>
	Friend Sub AttachControl(oControl As Control)

		If _isResizeActive Then
			If _isConstructed AndAlso _clientRectangleSaved Then
				GetOrAddSettings(oControl)
				If HasResizableChildren(oControl) Then
					RegisterControls(oControl.Controls)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Detach a control and its children from the resize management.
	''' </summary>
	''' <param name="oControl">Control to detach.</param>
	Friend Sub DetachControl(oControl As Control)

		If _isResizeActive Then
			' Children are unregistered before the control's own state is removed.
			If HasResizableChildren(oControl) Then
				UnregisterControls(oControl.Controls)
			End If
			RemoveControlState(oControl)
			If _compositedHosts IsNot Nothing Then
				If _compositedHosts.Contains(oControl) Then
					_compositedHosts.Remove(oControl)
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Signals the object that initialization is complete.
	''' </summary>
	''' <seelaso cref="ISupportInitialize.EndInit"/>
	Public Sub EndInit() Implements ISupportInitialize.EndInit
		_clientRectangleSaved = True
		' The scale factor is recalculated before the layout is locked and the form is resized.
		UpdateScaleFactor()
		LockFormLayout(True, False)
		ResizeForm(False)
	End Sub

	''' <summary>
	''' Load the value stored into the registry.
	''' </summary>
	Private Sub LoadFontScale()

		If _fontScaleSaveRestore Then
			If m_ParentForm IsNot Nothing Then
				' The assembly file name and the form name together form the storage key, so each
				' form keeps its own zoom value.
				Dim sAppName As String = Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetAssembly(m_ParentForm.GetType).Location)
				Dim sSectionName As String = m_ParentForm.Name
				If sAppName.Length > 0 AndAlso sSectionName.Length > 0 Then
					' Val returns 0 for text that is not numeric.
					FontScalePercent = CInt(Val(GetSetting(sAppName, sSectionName, ResourceStrings.ReadString(1318), ResourceStrings.ReadString(1365))))
				End If
			End If
		End If

	End Sub

	''' <summary>
	''' Save the value into the registry.
	''' </summary>
	Private Sub SaveFontScale()

		If _fontScaleSaveRestore Then
			If m_ParentForm IsNot Nothing Then
				With m_ParentForm
					Dim sAppName As String = Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetAssembly(m_ParentForm.GetType).Location)
					Dim sSectionName As String = m_ParentForm.Name
					If sAppName.Length > 0 AndAlso sSectionName.Length > 0 Then
						' SaveSetting writes under the current user's Visual Basic program
						' settings in the registry, the same place GetSetting reads from.
						SaveSetting(sAppName, sSectionName, ResourceStrings.ReadString(1318), _fontScalePercent.ToString)
					End If
				End With
			End If
		End If

	End Sub

#End Region

#Region " Dialog Font Scale "

	''' <summary>
	''' Display the Font Scale Adjust dialog.
	''' </summary>
	<Description("Display the Font Scale Adjust dialog.")>
	<Category("NetResize")>
	Public Sub FontScaleShowDialog()

		If m_ParentForm Is Nothing Then Return

		Using oFontScaleDialog As New FontScaleDialog

			If _dialogOpacityEnabled Then
				oFontScaleDialog.Opacity = 0.9
			End If

			oFontScaleDialog.NetResize = Me
			oFontScaleDialog.ShowDialog(m_ParentForm)

		End Using

	End Sub

#End Region

#Region " Form Methods "

	'Center the attached Form over the Desktop or MDI Parent
	<Description("Center the attached Form over the Desktop or MDI Parent")>
	Public Sub FormCenter()

		If m_ParentForm Is Nothing Then Return

		' Minimized forms are not moved.
		If m_ParentForm.WindowState = FormWindowState.Minimized Then Return

		Dim oPoint As New Point
		If m_ParentForm.IsMdiChild Then
			' An MDI child is centered on its parent's outer size. Example: a 1000x700 parent and
			' a 400x300 child give (300, 200).
			oPoint.Y = CInt((m_ParentForm.MdiParent.Height / 2.0F) - (m_ParentForm.Height / 2.0F))
			oPoint.X = CInt((m_ParentForm.MdiParent.Width / 2.0F) - (m_ParentForm.Width / 2.0F))
		Else
			Dim oScreen As Screen = Screen.FromControl(m_ParentForm)
			Dim oWorkingArea As New Rectangle
			If oScreen IsNot Nothing Then
				oWorkingArea = oScreen.WorkingArea
			Else
				oWorkingArea = Screen.PrimaryScreen.WorkingArea
			End If
			' Example: a 1920x1040 working area and an 800x600 form give (560, 220).
			oPoint.Y = CInt((oWorkingArea.Height / 2.0F) - (m_ParentForm.Height / 2.0F))
			oPoint.X = CInt((oWorkingArea.Width / 2.0F) - (m_ParentForm.Width / 2.0F))
		End If

		m_ParentForm.Location = oPoint

	End Sub
	'Display and fade form into view
	<Description("Display and fade form into view")>
	Public Sub FormFadeIn()

		If m_ParentForm Is Nothing Then Return
		If DesignMode Then Return

		'Counter stores the current opacity level being used
		Dim dblCounter As Double = 0

		'Set the starting opacity to zero (transparent)
		m_ParentForm.Opacity = 0
		'Make sure the window is visible to the user
		m_ParentForm.Visible = True
		' The form is painted once at zero opacity before the fade starts.
		m_ParentForm.Refresh()

		'Loop the fade-in process until it has reached 100% opacity
		For dblCounter = 0 To 1 Step 0.05
			'Set the forms current opacity to the value stored in dblCounter
			m_ParentForm.Opacity = dblCounter
			'Pause the code for a moment to give the appearance of an animation effect
			Thread.Sleep(_fadeSpeed)
		Next dblCounter

		'Once the loop is completed, the form will be fully opaque and visible to the user
		m_ParentForm.Opacity = 1
		m_ParentForm.Invalidate(True)

	End Sub
	'Hide and fade form out of view.
	<Description("Hide and fade form out of view.")>
	Public Sub FormFadeOut()

		If m_ParentForm Is Nothing Then Return
		If DesignMode Then Return

		'Make sure the form is currently visible
		If Not m_ParentForm.Visible Then Return

		'Counter stores the current opacity level being used
		Dim dblCounter As Double = 0

		'Loop the fade-out process until it has reached 0% opacity
		For dblCounter = 1 To 0 Step -0.05
			'Set the forms current opacity to the value stored in dblCounter
			m_ParentForm.Opacity = dblCounter
			'Pause the code for a moment to give the appearance of an animation effect
			Thread.Sleep(_fadeSpeed)
		Next dblCounter

		'Once the loop is completed, the form will be fully transparent and invisible to the user
		m_ParentForm.Visible = False
		' Opacity is reset after hiding, so the next Show appears fully opaque.
		m_ParentForm.Opacity = 1

	End Sub
	'Restore the attached Form to its original position and size
	<Description("Restore the original posizion, size and window state of the attached Form")>
	Public Sub FormRestore()

		If m_ParentForm Is Nothing Then Return

		With m_ParentForm

			.WindowState = _formWindowState 'Set the Window State of the form first

			' For a minimized form, position and size are left unchanged.
			If .WindowState <> FormWindowState.Minimized Then

				' The saved position is reapplied only while _restoreSizeOnly is False.
				If Not _restoreSizeOnly Then
					.Left = _savedLeft
					.Top = _savedTop
				End If

				.Width = _originalFormWidth
				.Height = _originalFormHeight

			End If

		End With

	End Sub

#End Region

End Class
End Namespace

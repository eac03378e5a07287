' Supplies design-time behavior for a ComboBox. Initialize subscribes to the control's
' StyleChanged so the behavior service resyncs selection, and Dispose removes that same handler. A
' newly created ComboBox gets FormattingEnabled switched on, and its string property named by
' ResourceStrings is cleared. PreFilterProperties hides five properties whose names also come from
' ResourceStrings, and SelectionRules allows moving and resizing from all four sides.
Imports System.Windows.Forms.Design

Namespace App.AutoComplete
Friend Class ComboBoxDesigner
    Inherits ControlDesigner

    ''' <summary>
    ''' Keeps the exact delegate added in Initialize so Dispose can remove that same one. It stays
    ''' Nothing if Initialize never ran, which Dispose checks before unsubscribing.
    ''' </summary>
    Private styleChangedHandler As EventHandler = Nothing


    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If styleChangedHandler IsNot Nothing Then
                RemoveHandler CType(Control, ComboBox).StyleChanged, styleChangedHandler
            End If

        End If
        MyBase.Dispose(disposing)
    End Sub


    Public Overrides Sub Initialize(component As System.ComponentModel.IComponent)
        MyBase.Initialize(component)
        AutoResizeHandles = True
        styleChangedHandler = AddressOf OnStyleChanged
        ' Runs after MyBase.Initialize, so Control already refers to the component being designed.
        AddHandler CType(Control, ComboBox).StyleChanged, styleChangedHandler
    End Sub


    Public Overrides Sub InitializeNewComponent(defaultValues As System.Collections.IDictionary)
        MyBase.InitializeNewComponent(defaultValues)
        CType(Component, ComboBox).FormattingEnabled = True

        ' The property name is looked up from the string table, and the lookup yields Nothing when
        ' no property has that name. The value is cleared to an empty string only when the
        ' property exists, is a String, is writable and is browsable.
        Dim text As System.ComponentModel.PropertyDescriptor = System.ComponentModel.TypeDescriptor.GetProperties(Component)(ResourceStrings.ReadString(443))
        If text IsNot Nothing Then
            If text.PropertyType Is GetType(String) Then
                If Not text.IsReadOnly Then
                    If text.IsBrowsable Then
                        text.SetValue(Component, String.Empty)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnStyleChanged(sender As Object, e As EventArgs)
        ' The selection resync is skipped when no behavior service is available.
        If BehaviorService IsNot Nothing Then
            BehaviorService.SyncSelection()
        End If
    End Sub


    Protected Overrides Sub PreFilterProperties(properties As System.Collections.IDictionary)
        MyBase.PreFilterProperties(properties)
        ' IDictionary.Remove ignores keys that are absent, so these removals do nothing when a
        ' name is not among the properties.
        properties.Remove(ResourceStrings.ReadString(452))
        properties.Remove(ResourceStrings.ReadString(469))
        properties.Remove(ResourceStrings.ReadString(496))
        properties.Remove(ResourceStrings.ReadString(515))
        properties.Remove(ResourceStrings.ReadString(544))
    End Sub


    Public Overrides ReadOnly Property SelectionRules As System.Windows.Forms.Design.SelectionRules
        Get
            Return System.Windows.Forms.Design.SelectionRules.Moveable Or System.Windows.Forms.Design.SelectionRules.Visible Or System.Windows.Forms.Design.SelectionRules.TopSizeable Or System.Windows.Forms.Design.SelectionRules.BottomSizeable Or System.Windows.Forms.Design.SelectionRules.LeftSizeable Or System.Windows.Forms.Design.SelectionRules.RightSizeable
        End Get
    End Property

End Class
End Namespace

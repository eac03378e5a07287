Imports App.AutoComplete

Namespace Brarevia.NetResize
''' <summary>
''' Runtime licence check of the component. This source holds no licence key, so every copy is
''' unlicensed, and the about box is shown as the notice, without blocking the host form.
''' </summary>
Friend NotInheritable Class License

    Friend Shared Sub Validate()
        Dim oNotice As New AboutForm
        oNotice.Show()
    End Sub

End Class
End Namespace

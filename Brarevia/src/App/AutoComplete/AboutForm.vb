' Shows an about dialog that puts the assembly's file version into the version label and sizes its
' window to end 20 pixels past the OK button. The web and mail labels close the dialog and then
' hand a link to RunProgram. Failures in starting the link or reading the version are swallowed,
' so the dialog is closed or shows the fallback version string instead.
Imports System.Reflection

Namespace App.AutoComplete
Friend Class AboutForm

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButOK.Click
        Me.Close()
    End Sub

    Private Sub AboutForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.LabVersion.Text = "Version " & FileVersion()

        Me.Width = ButOK.Right + 20
        ' Height includes the title bar but ButOK.Bottom is in client coordinates, so the caption
        ' height is added to keep the same 20-pixel margin under the button.
        Me.Height = ButOK.Bottom + SystemInformation.CaptionHeight + 20
    End Sub

    Private Sub LabWeb_Click(sender As Object, e As EventArgs) Handles LabWeb.Click
        ' The dialog closes before the link is started, so it is gone even if starting the link
        ' fails.
        Me.Close()
        RunProgram("http://www.vendor.example/NetResize")
    End Sub

    Private Sub LabMail_Click(sender As Object, e As EventArgs) Handles LabMail.Click
        Me.Close()
        RunProgram("mailto:info@vendor.example")
    End Sub

    Private Sub RunProgram(ByVal Program As String)
        Dim objProcess As System.Diagnostics.Process = Nothing

        Try
            objProcess = New System.Diagnostics.Process()
            ' The link itself is passed as FileName, and any exception from Start is caught and
            ' discarded, so a link that cannot be opened fails without notice.
            objProcess.StartInfo.FileName = Program
            objProcess.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
            objProcess.Start()
        Catch excError As Exception

        Finally

            If objProcess IsNot Nothing Then
                ' Dispose releases only this Process object; a program it started keeps running.
                objProcess.Dispose()
                objProcess = Nothing
            End If
        End Try

    End Sub

    ''Return the file version of the current assembly
    Private Function FileVersion() As String
        Dim myAssembly As Assembly
        Dim myAttribute As Attribute = Nothing
        Dim strVersion As String

        myAssembly = Assembly.GetExecutingAssembly
        Try
            ' The fallback is set before the loop so it stands when the assembly has no
            ' AssemblyFileVersionAttribute.
            strVersion = "11.0.0.0"
            For Each myAttribute In myAssembly.GetCustomAttributes(False)
                If TypeOf myAttribute Is AssemblyFileVersionAttribute Then
                    With CType(myAttribute, AssemblyFileVersionAttribute)
                        strVersion = .Version
                    End With
                    ' Only the first matching attribute is used.
                    Exit For
                End If
            Next
        Catch ex As Exception
            strVersion = "11.0.0.0"
        Finally
            If myAttribute IsNot Nothing Then myAttribute = Nothing
        End Try

        Return strVersion

    End Function   'FileVersion

End Class
End Namespace

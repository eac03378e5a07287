Public Class LayoutTests

    <Fact>
    Public Sub ControlsFollowTheClientSize()
        Using f As New HostForm()
            f.ClientSize = New Size(800, 600)
            Assert.Equal(New Rectangle(80, 60, 160, 48), f.Button1.Bounds)
            Assert.Equal(New Rectangle(400, 200, 320, 240), f.Panel1.Bounds)
            Assert.Equal(New Rectangle(20, 20, 200, 40), f.TextBox1.Bounds)
            f.ClientSize = New Size(400, 300)
            Assert.Equal(New Rectangle(40, 30, 80, 24), f.Button1.Bounds)
            Assert.Equal(New Rectangle(10, 10, 100, 20), f.TextBox1.Bounds)
        End Using
    End Sub

End Class

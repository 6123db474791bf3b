''' <summary>
''' Shows the launch window and checks its visible setup: it has no border, shows the connection
''' message, has a 502×98 logo in PictureBox1, an image in PictureBox2 and a 16-pixel-wide icon.
''' </summary>
Public Class FormLaunchTest

    <Fact>
    Public Sub LaVentanaAbreConMensajeLogoEIcono()
        Using f As New FormLaunch()
            f.Show()
            Assert.True(f.Visible)
            Assert.Equal(FormBorderStyle.None, f.FormBorderStyle)
            Assert.Equal("Momento estableciendo conexión con servidor", f.Controls("LabelMensaje").Text)
            Assert.Equal(New Drawing.Size(502, 98), CType(f.Controls("PictureBox1"), PictureBox).Image.Size)
            Assert.NotNull(CType(f.Controls("PictureBox2"), PictureBox).Image)
            Assert.Equal(16, f.Icon.Width)
        End Using
    End Sub
End Class

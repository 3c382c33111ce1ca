''' <summary>
''' A centred form showing the default caption both as its title and as one filling label.
''' </summary>
Public Class SplashScreen
    Inherits Form

    Public Sub New()
        Text = DEFAULT_FORM_CAPTION
        StartPosition = FormStartPosition.CenterScreen
        Controls.Add(New Label With {.Text = DEFAULT_FORM_CAPTION, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub

End Class

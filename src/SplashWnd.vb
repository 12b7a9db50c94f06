''' <summary>
''' Shown while the program starts; the main window's delayed start hides it.
''' </summary>
Friend Class SplashWnd
    Inherits Form

    Public Sub New()
        FormBorderStyle = FormBorderStyle.None
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        ClientSize = New Size(360, 120)
        BackColor = Color.White
        Controls.Add(New Label With {.Text = "RaidRecovery", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font(FontFamily.GenericSansSerif, 20, FontStyle.Bold)})
    End Sub
End Class

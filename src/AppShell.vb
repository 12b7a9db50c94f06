''' <summary>
''' What the main window shares with the rest of the program.
''' </summary>
Friend Module AppShell

    Friend gMainWnd As MainWnd = Nothing

    ''' <summary>
    ''' The member disks chosen for the analysis, in order (Configuration.Disks).
    ''' </summary>
    Friend SelectedDisks() As BlockDevices.IRaidArrayBase = New BlockDevices.IRaidArrayBase() {}

    ''' <summary>
    ''' Their number (Configuration.DiskCount).
    ''' </summary>
    Friend SelectedDiskCount As Integer = 0

    ''' <summary>
    ''' The RAID level chosen (Configuration.Level).
    ''' </summary>
    Friend SelectedRaidType As RaidLevel = RaidLevel.RAID0

    ''' <summary>
    ''' The sector buffer shared by the image copy.
    ''' </summary>
    Friend bSec512 As New gHDRLight

    Friend Const HelpAddress As String = "https://support.example/help"

    Friend Function GetAppVersion() As Version
        Return Reflection.Assembly.GetExecutingAssembly().GetName().Version
    End Function

    ''' <summary>
    ''' Fills the help texts on the right of the disk, progress and results pages.
    ''' </summary>
    Friend Sub CreateFrameTex()
        gMainWnd.RichTextDisks.Text = "Bitte die Datenträger des RAID-Verbunds anhaken und die Analyse für den RAID-Level starten." & vbLf & vbLf &
            "Mit ""Datei laden ..."" werden Images als Datenträger hinzugefügt, mit ""Image erstellen ..."" wird ein Datenträger in eine Datei kopiert."
        gMainWnd.RichTextProgress.Text = "Die Datenträger werden gelesen und ihr Layout wird aus den Daten des Dateisystems ermittelt." & vbLf & vbLf &
            "Mit ""Stopp"" wird die Analyse abgebrochen."
        gMainWnd.RichTextResults.Text = "Das Layout des RAID-Verbunds wurde ermittelt. Es kann gesichert, als Image gespeichert oder auf einen Datenträger geschrieben werden." & vbLf & vbLf &
            "Hilfe: " & HelpAddress
    End Sub

    ''' <summary>
    ''' Starts the system's browser with the address (through xdg-open on Unix, where Mono does not
    ''' open addresses); when that fails, the address is shown.
    ''' </summary>
    Friend Sub OpenBrowser(ByVal owner As IWin32Window, ByVal url As String)
        Try
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", url)
            Else
                Process.Start(url)
            End If
        Catch ex As Exception
            Log.Write(ex)
            MessageBox.Show(owner, "Der Browser konnte nicht gestartet werden. Bitte diese Adresse öffnen: " & url, "RAID Recovery", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' True when the command line holds /name or -name.
    ''' </summary>
    Friend Function HasOption(ByVal name As String) As Boolean
        For Each arg As String In Environment.GetCommandLineArgs()
            If String.Equals(arg, "/" & name, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(arg, "-" & name, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The purchase check. This build is the free edition, and nothing lifts that: True means
    ''' the analysis is restricted.
    ''' </summary>
    Friend Function CheckEdition(ByVal feature As Object) As Boolean
        Return True
    End Function

    Friend Function GetEditionInfo() As String
        Return "die Professional-Ausgabe von RAID Recovery."
    End Function

End Module

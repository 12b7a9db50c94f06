''' <summary>
''' Main window for a disk-array analysis. It lists disks and image files, lets the user check some
''' and pick a RAID layout, runs RunAnalysis on a worker thread while the UI thread polls it, and
''' then offers ways to save, copy or write the findings. The tab control shows one page at a time:
''' Load detaches the progress and result pages, and SetTabs swaps in the page for the current
''' stage. State declared outside the class (SelectedDisks, SelectedDiskCount, SelectedRaidType,
''' WhatHasBeenDone, WhatWasFound) carries the selection to the worker and its progress and findings
''' back. Every start handler must call GetSelectionDataFromListView before StartWorker, because
''' only that call fills SelectedDisks.
''' </summary>
Public Class MainWnd
    Inherits Form

    ''' <summary>
    ''' Page references kept in fields so that pages detached from MainPages can be re-added later
    ''' through SetTabs; the saved tab is the disk page that AbortAnalysis returns to.
    ''' </summary>
    Dim MainPagesSavedTab As TabPage = Nothing
    Dim ProgressTab As TabPage = Nothing
    Dim ResultTab As TabPage = Nothing

    ''' <summary>
    ''' True while findings are on screen but not yet saved, exported, copied or written;
    ''' FormClosing asks before discarding them. ShowResults sets it, and each successful save path
    ''' clears it.
    ''' </summary>
    Dim LayoutChangedByUser As Boolean = False
    ''' <summary>
    ''' Drives the two-click stop: while True, a Stop click only warns and clears the flag, and the
    ''' next click aborts. A new run sets it back to True; CancelExecution and FormClosing clear it
    ''' to abort at once.
    ''' </summary>
    Dim AskClose As Boolean = True
    ''' <summary>
    ''' Thread running RunAnalysis; StartWorker polls its state, BtnStop_Click aborts it, and
    ''' ShowResults resets it to Nothing.
    ''' </summary>
    Dim WorkerThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Set by BtnStop_Click so that StartWorker, once its wait ends, skips ShowResults; reset for
    ''' each new run.
    ''' </summary>
    Dim UserAborted As Boolean = False
    ''' <summary>
    ''' Set when the window is closed during a run; StartWorker closes it after its loop.
    ''' </summary>
    Dim CloseAfterRun As Boolean = False
    ''' <summary>
    ''' Time the progress page was shown, set by StartWorker.
    ''' </summary>
    Dim StartProgressTime As DateTime

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills the list with physical disks only, since image files come in through LoadImageFile;
    ''' disks whose info string contains "[ignore]" are left out.
    ''' </summary>
    Private Sub BtnDisks_ButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDisks.ButtonClick
        PrepareDiskScan(ListViewDisks)
        ScanDisks(True)
        For Each dsk As gDisk In FoundDisks
            If TypeOf dsk IsNot gImageFile Then
                If dsk.GetInfoString.Contains("[ignore]") Then Continue For
                ListViewDisks.Items.Add(CreateListViewItem(dsk, ListViewDisks))
            End If
        Next
        CloseProgress()
    End Sub

    Private Sub ListViewDisks_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListViewDisks.ItemChecked
        ' Start buttons follow the checked count: RAID-0, 1E, 5 and 5E need at least two disks,
        ' RAID-1+0 and RAID-6 at least three. With two checked, for example, the RAID-1+0 and
        ' RAID-6 buttons stay disabled. AbortAnalysis calls this with Nothing arguments, which are
        ' never read.
        Dim CheckedCount As Integer = ListViewDisks.CheckedIndices.Count
        BtnStartRaid0.Enabled = CheckedCount > 1
        BtnStartRaid10.Enabled = CheckedCount > 2
        BtnStartRaid1E.Enabled = CheckedCount > 1
        BtnStartRaid5.Enabled = CheckedCount > 1
        BtnStartRaid5E.Enabled = CheckedCount > 1
        BtnStartRaid6.Enabled = CheckedCount > 2
        Dim AnyEnabled As Boolean = False
        ' The drop-down button is enabled when at least one of its items is enabled, and greyed
        ' out when none is.
        For i = 0 To BtnStartOther.DropDownItems.Count - 1
            AnyEnabled = AnyEnabled Or BtnStartOther.DropDownItems(i).Enabled
        Next
        BtnStartOther.Enabled = AnyEnabled
    End Sub

    Private Sub MainWnd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Publishes the window in gMainWnd before anything else, so code elsewhere can reach it.
        gMainWnd = Me
        Me.Text = "File Relocation Scavenger " & GetAppVersion().ToString
        ' Owner drawing with a one-pixel item height and fixed sizing leaves the tab headers
        ' nearly invisible, so pages change only through SetTabs.
        MainPages.DrawMode = TabDrawMode.OwnerDrawFixed
        MainPages.ItemSize = New Size(0, 1)
        MainPages.SizeMode = TabSizeMode.Fixed
        ' Moves the control up by half the gap between its height and the page height, tucking the
        ' header strip under the toolbar. Example: a 400-pixel control holding a 390-pixel page
        ' sits 5 pixels above the toolbar's bottom edge.
        MainPages.Top = ToolStrip.Bottom + (-MainPages.Height + TabDisks.Height) \ 2
        ' Stretches the control to one pixel short of the client area's bottom edge.
        MainPages.Height = Me.ClientSize.Height - 1 - MainPages.Top

        CreateFrameTex()
        MainPagesSavedTab = TabDisks
        ProgressTab = TabProgress
        ResultTab = TabResults

        ' SetTabs later re-adds the result page through this field, so it must be set.
        Trace.Assert(ResultTab IsNot Nothing)

        ' Only the disk page remains attached; the other two stay reachable through the fields set
        ' above.
        MainPages.TabPages.Remove(TabProgress)
        MainPages.TabPages.Remove(TabResults)

        ' The first disk scan runs from TimerDelayedStart_Tick after the window is shown, not
        ' during Load.
        Me.TimerDelayedStart.Enabled = True
    End Sub

    Private Sub RichTextResults_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextResults.LinkClicked
        OpenBrowser(Me, e.LinkText)
    End Sub

    ''' <summary>
    ''' Shows exactly one page by clearing the control and adding the given page.
    ''' </summary>
    Private Sub SetTabs(ByVal t As TabPage)
        ' On Mono, clearing the pages while one of their controls has the focus throws.
        MainPages.Select()
        MainPages.TabPages.Clear()
        MainPages.TabPages.Add(t)
    End Sub

    ''' <summary>
    ''' Checks the selection and prepares a run. It returns False when the user declines the size
    ''' warning or LayoutContainsOnlyFileSystemData fails. Otherwise it copies the checked items'
    ''' tags into SelectedDisks in check order, logs them, switches the buttons to the running state
    ''' and resets the abort flag. At least one item must be checked; the start buttons become
    ''' enabled only with two or more.
    ''' </summary>
    Private Function GetSelectionDataFromListView() As Boolean
        Trace.Assert(ListViewDisks.CheckedItems.Count > 0)
        Dim MinStriplen As Long
        ' Minimum and maximum both start from the first checked disk, which the loop then visits
        ' again without effect.
        MinStriplen = CType(ListViewDisks.CheckedItems(0).Tag, gDisk).Size
        Dim MaxStripLen As Long
        MaxStripLen = CType(ListViewDisks.CheckedItems(0).Tag, gDisk).Size
        Dim HasVhds As Boolean = False

        For i = 0 To ListViewDisks.CheckedItems.Count - 1
            Dim decplen As Long = CType(ListViewDisks.CheckedItems(i).Tag, gDisk).Size
            MinStriplen = Math.Min(MinStriplen, decplen)
            MaxStripLen = Math.Max(MaxStripLen, decplen)
            ' A disk counts as a virtual disk when its info string contains "vhd"; since "vhdx"
            ' contains "vhd", the second test also covers it.
            If TypeOf ListViewDisks.CheckedItems(i).Tag Is gDiskImage Then
                Dim SelectedImage As gDiskImage = CType(ListViewDisks.CheckedItems(i).Tag, gDiskImage)
                If SelectedImage.GetInfoString.ToLower.Contains("vhdx") Then
                    HasVhds = True
                End If
                If SelectedImage.GetInfoString.ToLower.Contains("vhd") Then
                    HasVhds = True
                End If
            End If
        Next
        Trace.Assert(MinStriplen > 0)
        ' Warns when the largest disk is at least twice the smallest, or when any virtual disk is
        ' selected. Example: 500 GB and 1000 GB give 2.0 and warn, while 500 GB and 900 GB give
        ' 1.8 and pass. The No button is the default. The assertion above guards this division.
        If CDbl(MaxStripLen) / CDbl(MinStriplen) >= 2 Or HasVhds Then
            WriteToLog("SelectedDiskSizesVary", HasVhds, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            If DialogResult.No = MessageBox.Show("Die ausgewählten Datenträger sind unterschiedlich groß oder enthalten virtuelle Festplatten. Trotzdem fortfahren?", "RAID Recovery", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) Then
                WriteToLog("CanceledByUser")
                Return False
            End If
        End If

        ' The array is sized exactly to the checked count; StartParityAnalysis may later grow it
        ' by one.
        SelectedDiskCount = ListViewDisks.CheckedItems.Count
        ReDim SelectedDisks(SelectedDiskCount - 1)
        For i = 0 To ListViewDisks.CheckedItems.Count - 1
            SelectedDisks(i) = CType(ListViewDisks.CheckedItems(i).Tag, gDiskBase)
        Next i

        WriteDiskInfoToLog(ListViewDisks)

        ' A False result leaves the buttons and flags unchanged, although SelectedDisks is already
        ' filled.
        If Not LayoutContainsOnlyFileSystemData() Then Return False

        WriteToLog("ReadyToStartAnalysis", Me.ListViewDisks.CheckedItems.Count, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        AskClose = True
        Me.BtnDisks.Enabled = False
        Me.BtnStartRaid0.Enabled = False
        Me.BtnStartRaid5.Enabled = False
        Me.BtnStartOther.Enabled = False
        Me.BtnStop.Enabled = True
        ' Cleared so that an abort of an earlier run does not suppress this run's results.
        UserAborted = False
        Return True
    End Function

    ''' <summary>
    ''' Each instruction tab receives its own trimmed text followed by the same summary from
    ''' GetWhatHappenedString.
    ''' </summary>
    Private Sub ShowInstructionsWhenFinished()
        Me.RichTextInstrGeneral.Text = GetInstrGeneral().Trim & GetWhatHappenedString()
        Me.RichTextInstrFileScavenger.Text = GetInstrFileScavenger().Trim & GetWhatHappenedString()
        Me.RichTextInstrRStudio.Text = GetInstrRStudio().Trim & GetWhatHappenedString()
        Me.RichTextInstrUfs.Text = GetInstrUfs().Trim & GetWhatHappenedString()
        Me.RichTextInstrZar8.Text = GetInstrZar8().Trim & GetWhatHappenedString()
        Me.RichTextInstrZar9.Text = GetInstrZar9().Trim & GetWhatHappenedString()
    End Sub

    ''' <summary>
    ''' Stops a run without the warning click: AskClose is cleared first, so BtnStop_Click aborts
    ''' the worker at once and restores the disk page before the message appears.
    ''' </summary>
    Friend Sub CancelExecution()
        AskClose = False
        BtnStop_Click(Nothing, Nothing)
        MessageBox.Show(Me, "Die Analyse wurde abgebrochen.", "RAID Recovery - Abbruch", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Friend Sub ShowResults()
        Trace.Assert(Me IsNot Nothing)
        ' Calls the timer handler directly, so the bars show final values before the page changes.
        TimerProgress_Tick(Nothing, Nothing)
        If WhatWasFound Is Nothing Then
            MessageBox.Show(Me, "Es wurden keine Ergebnisse gefunden.", "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AbortAnalysis()
            Exit Sub
        End If
        ' A missing result object and an empty file list both count as "nothing found"; each shows
        ' the error and returns to the disk page.
        If WhatWasFound.Files.Count = 0 Then
            MessageBox.Show(Me, "Es wurden keine Ergebnisse gefunden.", "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            AbortAnalysis()
            Exit Sub
        End If

        Dim FilesAndFolders As New List(Of String)
        For i = 0 To WhatWasFound.Files.Count - 1
            ' Each found entry is cast to gFolder, and the escaped name of its first child is the
            ' key. A repeated key is also treated as no result. Example: two entries whose first
            ' children escape to the same name end the display with the error. Every entry must be
            ' a gFolder with at least one child.
            Dim NoRoot As String = CType(WhatWasFound.Files(i), gFolder).Files(0).GetEscapedName()
            If FilesAndFolders.Contains(NoRoot) Then
                MessageBox.Show(Me, "Es wurden keine Ergebnisse gefunden.", "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                AbortAnalysis()
                Exit Sub
            End If
            FilesAndFolders.Add(NoRoot)
        Next
        BtnStop.Enabled = False
        WorkerThread = Nothing
        ' Marks the findings as unsaved, so closing the window now asks first.
        LayoutChangedByUser = True

        ShowInstructionsWhenFinished()
        Trace.Assert(ResultTab IsNot Nothing)
        SetTabs(ResultTab)
    End Sub

    ''' <summary>
    ''' Attached by BtnResWriteToDisk_Click to every drive entry; the menu text is the drive name
    ''' passed to SelectTargetDrive. After the drive check and the overwrite confirmation, only a
    ''' successful write clears the unsaved flag.
    ''' </summary>
    Private Sub WriteToDriveItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not SelectTargetDrive(CType(sender, ToolStripMenuItem).Text) Then
            MessageBox.Show(Me, "Der ausgewählte Datenträger kann nicht verwendet werden.", "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            WriteToLog("CancelLoadaditBecauseOfWrongMenu")
            Exit Sub
        End If

        If DialogResult.No = MessageBox.Show(Me, "Alle Daten auf dem ausgewählten Datenträger werden überschrieben. Fortfahren?", "RAID Recovery - Auf Datenträger schreiben", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) Then
            WriteToLog("CancelLoadaditBecauseOfLoadQuestion")
            Exit Sub
        End If

        If WriteResultToDrive() Then
            LayoutChangedByUser = False
            MessageBox.Show(Me, "Die Daten wurden erfolgreich geschrieben.", "RAID Recovery - Fertig", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Adds one image file to the list. If the constructor throws, the error is shown and nothing
    ''' is added.
    ''' </summary>
    Sub LoadImageFile(ByVal s As String)
        Dim Img As gImageFile
        Try
            Img = New gImageFile(s)
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler beim Laden der Datei " & s & ": " & ex.Message, "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try

        Dim NewLvItem As ListViewItem = CreateListViewItem(Img, ListViewDisks)
        ListViewDisks.Items.Add(NewLvItem)
        ' Checking the item raises ItemChecked, which recomputes the start buttons.
        NewLvItem.Checked = True
    End Sub

    Sub mOpenImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mOpenImage.Click
        If Not OpenFileDialogImage.ShowDialog = DialogResult.OK Then Exit Sub

        ' Each file loads on its own: a failing file shows its message and the remaining ones
        ' still load.
        For Each f In OpenFileDialogImage.FileNames
            LoadImageFile(f)
        Next
    End Sub

    ''' <summary>
    ''' Copies the shared progress counters into the bars while holding the lock on WhatHasBeenDone.
    ''' Confidence is kept in percent and divided by 100, so 42 sets the bar to 0.42; it is updated
    ''' only while under 100, so the bar keeps its last lower value.
    ''' </summary>
    Private Sub TimerProgress_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerProgress.Tick
        SyncLock WhatHasBeenDone
            SetProgressBar(ProgressBarTotal, WhatHasBeenDone.TotalProgress)
            SetProgressBar(ProgressBarSampling1, WhatHasBeenDone.CalculatedSectors)
            SetProgressBar(ProgressBarSampling2, WhatHasBeenDone.EvaluatedPairs)
            SetProgressBar(ProgressBarParity, WhatHasBeenDone.ParityCalculations)
            SetProgressBar(ProgressBarCalc, WhatHasBeenDone.CalculatedDataSector)
            If WhatHasBeenDone.Confidence < 100 Then
                SetProgressBar(ProgressBarConfidence, WhatHasBeenDone.Confidence / 100)
            End If
        End SyncLock
    End Sub

    Private Sub BtnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnStop.Click
        ' First click after a run starts: warn only and disarm, so the next click aborts.
        If AskClose Then
            WriteToLog("UserAbortTooLate")
            MessageBox.Show("Die Analyse läuft. Zum Abbrechen bitte erneut auf Stopp klicken.", "RAID Recovery", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            AskClose = False
            Exit Sub
        End If
        UserAborted = True
        WriteToLog("UserAbort")
        ' Aborts the worker and blocks the UI thread, polling every 50 ms until the thread reports
        ' Stopped. StartWorker's wait loop, which dispatched this click through ProcessEvents,
        ' then ends and skips ShowResults because UserAborted is set.
        WorkerThread.Abort()
        Do
            Threading.Thread.Sleep(50)
        Loop While (WorkerThread.ThreadState And Threading.ThreadState.Stopped) = 0
        AbortAnalysis()
    End Sub

    ''' <summary>
    ''' Returns to the idle state: rescanning is enabled again, the start buttons are recomputed
    ''' from the checked count, and the disk page is shown.
    ''' </summary>
    Private Sub AbortAnalysis()
        BtnStop.Enabled = False
        BtnDisks.Enabled = True
        ListViewDisks_ItemChecked(Nothing, Nothing)
        SetTabs(MainPagesSavedTab)
    End Sub

    Private Sub BtnResCreateImage_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnResCreateImage.Click
        ' Opens the menu just under the button's bottom-left corner, converted to screen
        ' coordinates and one pixel lower.
        Dim MenuPos As Point = BtnResCreateImage.PointToScreen(New Point(0, BtnResCreateImage.Height))
        ContextMenuWriteImage.Show(MenuPos.X, MenuPos.Y + 1)
    End Sub

    Private Sub BtnResult_RunFenmerio(ByVal sender As Object, ByVal e As EventArgs) Handles BtnResRunFenmeRio.Click
        WriteToLog("BtnResult_RunFenmerio")
        ' Only a successful export clears the unsaved flag.
        If DoSaveAsImportFile(WhatWasFound, Me) Then
            LayoutChangedByUser = False
        End If
    End Sub

    Private Sub TimerDelayedStart_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerDelayedStart.Tick
        ' Disabled first so the timer fires only once.
        TimerDelayedStart.Enabled = False
        My.Forms.SplashWnd.Hide()
        BtnDisks_ButtonClick(Nothing, Nothing)
        WriteDiskInfoToLog(ListViewDisks)
    End Sub

    Private Sub BtnSaveLayout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSaveLayout.Click
        If Not SaveFileXml.ShowDialog = DialogResult.OK Then Exit Sub

        WriteToLog("SaveLayout")
        Try
            ' Writes a header and then the findings' own XML. The Using block closes the writer
            ' even when writing throws; the Catch shows the error and leaves the unsaved flag as
            ' it was.
            Using Writer As Xml.XmlWriter = Xml.XmlWriter.Create(SaveFileXml.FileName, XmlSettings)
                Writer.WriteStartDocument()
                WriteXmlHeader(Writer)
                WhatWasFound.WriteXml(Writer)
                Writer.WriteEndDocument()
            End Using
            LayoutChangedByUser = False
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler beim Speichern: " & ex.Message, "RAID Recovery - Speichern", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub MainWnd_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Answering No cancels the close; No is the default button.
        If LayoutChangedByUser AndAlso MessageBox.Show(Me, "Die Ergebnisse wurden noch nicht gesichert. Trotzdem beenden?", "RAID Recovery", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
            e.Cancel = True
            Exit Sub
        End If
        If BtnStop.Enabled Then
            ' Closing stops the run at once, without the first click's warning. The window closes
            ' once StartWorker's loop has ended: closed inside it, Mono's message pump drops the
            ' quit and the program never ends.
            AskClose = False
            BtnStop_Click(Nothing, Nothing)
            ' Set after the stop has run; StartWorker reads it only once its wait loop ends, which
            ' happens after this handler returns.
            CloseAfterRun = True
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected instruction tab's text to the clipboard, which counts as saving the
    ''' findings. The first control on each instruction tab must be a RichTextBox.
    ''' </summary>
    Private Sub BtnCopyInstructions_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCopyInstructions.Click
        WriteToLog("CopyModus", Me.TabControlInstructions.SelectedTab.Text, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim s As RichTextBox = CType(TabControlInstructions.SelectedTab.Controls(0), RichTextBox)
        s.SelectAll()
        s.Copy()
        s.DeselectAll()
        LayoutChangedByUser = False
    End Sub

    Private Sub mCreateDiskImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mCreateDiskImage.Click
        If Not SaveFileDialogImage.ShowDialog = DialogResult.OK Then Exit Sub

        ' Uses the single selected row, which ListViewDisks_SelectedIndexChanged ensures before
        ' enabling this item.
        Dim dsk As gDisk = CType(ListViewDisks.SelectedItems(0).Tag, gDisk)
        Dim bytesCopied As Long = 0

        Try
            Dim fs As New IO.FileStream(SaveFileDialogImage.FileName, IO.FileMode.Create)
            Using fs
                SetProgress(0)
                Dim FileDescription As String = String.Empty
                If TypeOf dsk Is gDiskImage Then
                    Dim DiskImage As gDiskImage = CType(dsk, gDiskImage)
                    FileDescription = ": " & DiskImage.GetInfoString & " - " & DiskImage.GetFileName
                End If
                ShowTaskbarProgress("Image wird erstellt" & FileDescription & " ...", True, True, Nothing)
                Try
                    ' Each pass reads one 512-byte sector into h and writes its Data to the file.
                    ' When IsProgressAborted reports an abort, the loop ends early, and the
                    ' shorter file is still loaded as an image.
                    Do While bytesCopied < dsk.Size
                        Dim h As gHDRLight = bSec512
                        dsk.ReadSector512(bytesCopied, h)
                        fs.Write(h.Data, 0, 512)
                        bytesCopied += 1
                        SetProgress(bytesCopied / dsk.Size)
                        If IsProgressAborted() Then
                            Exit Do
                        End If
                    Loop
                    fs.Close()
                Finally
                    ' The progress display closes even when reading or writing throws; the outer
                    ' Catch then shows a generic error and no image is loaded.
                    CloseProgress()
                End Try
            End Using
        Catch ex As Exception
            MessageBox.Show(Me, "Das Image konnte nicht erstellt werden.", "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        LoadImageFile(SaveFileDialogImage.FileName)
    End Sub

    Private Sub ListViewDisks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewDisks.SelectedIndexChanged
        ' Image creation is offered only when exactly one row is selected.
        mCreateDiskImage.Enabled = (ListViewDisks.SelectedIndices.Count = 1)
    End Sub

    Private Sub BtnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHelp.Click
        OpenBrowser(Me, "https://support.example/help")
    End Sub

    Private Sub BtnResWriteToDisk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnResWriteToDisk.Click
        ' Rebuilds the drive menu each time, with every entry wired to WriteToDriveItem_Click; the
        ' progress display closes even when the drive query throws.
        ContextMenuDisks.Items.Clear()
        Dim Drives As List(Of String) = Nothing
        ShowTaskbarProgress("Datenträger werden ermittelt ...", False, False, Nothing)
        Try
            Drives = GetWritableDrives()
            ProcessEvents()
        Finally
            CloseProgress()
        End Try
        For Each DriveName As String In Drives
            ContextMenuDisks.Items.Add(DriveName, Nothing, AddressOf WriteToDriveItem_Click)
        Next
        ' The entries stay disabled while the menu opens and events are pumped twice with 50 ms
        ' pauses, so a click handled in those first moments cannot pick a drive.
        For Each Item As ToolStripMenuItem In ContextMenuDisks.Items
            Item.Enabled = False
        Next
        Dim MenuPos As Point = BtnResWriteToDisk.PointToScreen(New Point(0, BtnResWriteToDisk.Height))
        ContextMenuDisks.Show(MenuPos.X, MenuPos.Y + 1)
        For i = 1 To 2
            ProcessEvents()
            Threading.Thread.Sleep(50)
        Next
        For Each Item As ToolStripMenuItem In ContextMenuDisks.Items
            Item.Enabled = True
        Next
    End Sub

    Private Sub BtnStartRaid0_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStartRaid0.Click
        ' RAID-0 has no parity, so the parity bar and its label are hidden.
        ProgressBarParity.Visible = False
        LabelSamplingParity.Visible = False
        SelectedRaidType = RaidLevel.RAID0
        If Not GetSelectionDataFromListView() Then Exit Sub
        If Not CheckEditionAllows("RAID-0") Then Exit Sub
        StartWorker()
    End Sub

    ''' <summary>
    ''' A True from CheckEdition means the level is blocked. The user then sees the edition info,
    ''' and ShowResults either shows earlier findings or, with none, returns to the disk page.
    ''' </summary>
    Private Function CheckEditionAllows(ByVal RaidName As String) As Boolean
        If CheckEdition(Nothing) Then
            WriteToLog("EditionRestriction", RaidName, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MessageBox.Show(Me, "Die " & RaidName & "-Analyse ist in dieser Ausgabe nicht verfügbar. Für " & RaidName & " wird benötigt: " & GetEditionInfo(), "RAID Recovery - Ausgabe", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ShowResults()
            Return False
        End If
        Return True
    End Function

    Private Sub BtnStartRaid10_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStartRaid10.Click
        ProgressBarParity.Visible = False
        LabelSamplingParity.Visible = False
        SelectedRaidType = RaidLevel.RAID10
        If Not GetSelectionDataFromListView() Then Exit Sub
        ' In this handler a False from CheckEdition blocks the run.
        If Not CheckEdition(Nothing) Then
            MessageBox.Show(Me, "Die RAID-1+0-Analyse ist in dieser Ausgabe nicht verfügbar.", "RAID Recovery - Ausgabe", MessageBoxButtons.OK, MessageBoxIcon.Error)
            WriteToLog("Raid10NotAvailable")
            ShowResults()
            Exit Sub
        End If
        If SelectedDiskCount < 2 Then
            WriteToLog("Raid10TooFewDisks")
            MessageBox.Show(Me, "Für RAID-1+0 werden mindestens zwei Datenträger benötigt.", "RAID Recovery - Ausgabe", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ShowResults()
            Exit Sub
        End If
        StartWorker()
    End Sub

    Private Sub BtnStartRaid5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStartRaid5.Click
        StartParityAnalysis(RaidLevel.RAID5)
    End Sub

    Private Sub BtnStartRaid5E_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStartRaid5E.Click
        StartParityAnalysis(RaidLevel.RAID5E)
    End Sub

    ''' <summary>
    ''' Shared by RAID-5 and RAID-5E; both pass the edition check under the name "RAID-5". Unless
    ''' the ParityComplete option is set, a search for a missing disk runs first; if none is found,
    ''' a gVirtualDisk built from the selection is appended. Example: three checked disks become
    ''' four entries, and SelectedDiskCount becomes 4.
    ''' </summary>
    Private Sub StartParityAnalysis(ByVal RaidType As RaidLevel)
        ProgressBarParity.Visible = True
        LabelSamplingParity.Visible = True
        SelectedRaidType = RaidType
        If Not GetSelectionDataFromListView() Then Exit Sub
        If Not CheckEditionAllows("RAID-5") Then Exit Sub
        If Not HasOption("ParityComplete") Then
            Dim MissingDisk As gDiskBase = Nothing
            If FindMissingDisk(MissingDisk) Then
                WriteToLog("MissingDiskFound")
                MessageBox.Show(Me, "Ein fehlender Datenträger wurde erkannt.", "RAID Recovery - Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Dim VirtualDisk As New gVirtualDisk(SelectedDisks)
                ' Preserve keeps the existing disks; the array must already be filled by
                ' GetSelectionDataFromListView.
                ReDim Preserve SelectedDisks(UBound(SelectedDisks) + 1)
                SelectedDisks(UBound(SelectedDisks)) = VirtualDisk
                SelectedDiskCount = SelectedDisks.Length
                WriteToLog("VirtualDiskAdded")
                MessageBox.Show(Me, "Ein virtueller Datenträger wurde ergänzt. Anzahl der Datenträger: " & SelectedDiskCount.ToString & ".", "RAID Recovery - Virtueller Datenträger", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        StartWorker()
    End Sub

    Private Sub BtnStartRaid6_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStartRaid6.Click
        ' RAID-6 shows the parity bar, as the parity levels do.
        ProgressBarParity.Visible = True
        LabelSamplingParity.Visible = True
        SelectedRaidType = RaidLevel.RAID6
        If Not GetSelectionDataFromListView() Then Exit Sub
        If Not CheckEditionAllows("RAID-6") Then Exit Sub
        StartWorker()
    End Sub

    Private Sub BtnStartRaid1E_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnStartRaid1E.Click
        ' RAID-1E also shows the parity bar and its label.
        ProgressBarParity.Visible = True
        LabelSamplingParity.Visible = True
        SelectedRaidType = RaidLevel.RAID1E
        If Not GetSelectionDataFromListView() Then Exit Sub
        If Not CheckEditionAllows("RAID-1E") Then Exit Sub
        StartWorker()
    End Sub

    Private Sub mWriteImageVhd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mWriteImageVhd.Click
        ' A successful write clears the unsaved flag, and a failed one sets it, even when the
        ' findings were saved earlier.
        LayoutChangedByUser = Not WriteImage(WhatWasFound, gImageType.Vhd)
    End Sub

    Private Sub mWriteImageVhdx_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mWriteImageVhdx.Click
        LayoutChangedByUser = Not WriteImage(WhatWasFound, gImageType.Vhdx)
    End Sub

    Private Sub mWriteImageRaw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mWriteImageRaw.Click
        LayoutChangedByUser = Not WriteImage(WhatWasFound, gImageType.Raw)
    End Sub

    Private Sub TabControlInstructions_Selected(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlEventArgs) Handles TabControlInstructions.Selected
        WriteToLog("InstructionTabSelected", TabControlInstructions.SelectedTab.Text, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Private Sub RefreshWhileWaiting()
    End Sub

    ''' <summary>
    ''' Starts RunAnalysis on a new thread, shows the progress page, then blocks the UI thread in a
    ''' polling loop that sleeps 110 ms and pumps events, so the timer, the Stop button and closing
    ''' still work. Those handlers run nested inside this call. When the thread ends, the window
    ''' closes if a close was deferred, an aborted run stops here, and a finished run goes to
    ''' ShowResults.
    ''' </summary>
    Private Sub StartWorker()
        WorkerThread = New Threading.Thread(AddressOf RunAnalysis)
        Trace.Assert(WorkerThread IsNot Nothing, "Worker thread could not be created")
        WorkerThread.Start()
        SetTabs(ProgressTab)
        StartProgressTime = Now
        Do
            Try
                If WorkerThread.ThreadState = Threading.ThreadState.Aborted Then
                    Exit Do
                End If
                ' Mono leaves an aborted thread Stopped and AbortRequested, so the flag is tested.
                If (WorkerThread.ThreadState And Threading.ThreadState.Stopped) <> 0 Then
                    Exit Do
                End If
            Catch ex As NullReferenceException
                Trace.Assert(False, "Worker thread is missing")
            End Try
            Threading.Thread.Sleep(110)
            RefreshWhileWaiting()
            ProcessEvents()
        Loop
        ' By now BtnStop_Click has disabled Stop through AbortAnalysis, so FormClosing no longer
        ' defers the close.
        If CloseAfterRun Then Close()
        If UserAborted Then Exit Sub
        ShowResults()
    End Sub

    Public Delegate Sub UiCallback()

End Class

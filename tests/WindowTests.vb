''' <summary>
''' Drives the main window on drive sets built in temporary folders. The tests cover the drive list
''' after the delayed start, opening and creating images, which start buttons are enabled, the
''' levels this edition refuses, and RAID-1+0 runs that finish, find nothing, are stopped, or are
''' ended by closing the window. StartWindow names a folder in RAIDRECOVERY_DRIVES before the window
''' is created, then pumps messages until the delayed start has run. Check and Listed work on the
''' drive list view. Dialogs answers the message boxes, so a blocking run or message returns control
''' to the test.
''' </summary>
Public Class WindowTests

    ''' <summary>
    ''' Starts the main window on the folder's drives and waits for its delayed start.
    ''' </summary>
    Friend Shared Function StartWindow(ByVal folder As String) As MainWnd
        Program.InstallTraceListener()
        ' The folder is named before the window is created, so the drive scan during the delayed
        ' start finds its files.
        Environment.SetEnvironmentVariable("RAIDRECOVERY_DRIVES", folder)
        Dim window As New MainWnd
        window.Show()
        ' Messages are pumped until the delayed-start timer disables itself or ten seconds pass.
        ' After a timeout the window is returned as it is.
        Dim until As DateTime = Now.AddSeconds(10)
        Do While window.TimerDelayedStart.Enabled AndAlso Now < until
            Application.DoEvents()
        Loop
        Return window
    End Function

    ''' <summary>
    ''' Sets each item's check to whether its text is among the names, so every item not named ends
    ''' up unchecked.
    ''' </summary>
    Friend Shared Sub Check(ByVal window As MainWnd, ByVal ParamArray names() As String)
        For Each item As ListViewItem In window.ListViewDisks.Items
            item.Checked = names.Contains(item.Text)
        Next
    End Sub

    Private Shared Function Listed(ByVal window As MainWnd) As String()
        Return window.ListViewDisks.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub StartListsTheDrivesWithCapacityAndFreeSpace()
        Dim volume() As Byte = Nothing
        Dim folder As String = MakeSet("RAID0", 2, 64, volume)
        ' A 1 KB file that the drive list is expected to leave out.
        IO.File.WriteAllBytes(IO.Path.Combine(folder, "hidden[ignore].img"), New Byte(1023) {})
        ' An MBR whose one partition takes 24 MB of the 32 MB drive.
        Dim mbr(32 * 1024 * 1024 - 1) As Byte
        ' Byte 4 of the first partition entry, at offset 446, is the partition type.
        mbr(446 + 4) = 7
        ' This is the entry's sector count: 49152 sectors of 512 bytes are 24 MB, which leaves 8
        ' MB of the 32 MB drive free.
        BitConverter.GetBytes(49152).CopyTo(mbr, 446 + 12)
        ' The 55 AA boot signature ends the MBR sector.
        mbr(510) = &H55
        mbr(511) = &HAA
        IO.File.WriteAllBytes(IO.Path.Combine(folder, "partitioned.img"), mbr)
        Using window As MainWnd = StartWindow(folder)
            Assert.Same(window.TabDisks, window.MainPages.SelectedTab)
            Assert.Equal({"disk1.img", "disk2.img", "partitioned.img"}, Listed(window))
            Dim partitioned As ListViewItem = window.ListViewDisks.Items(2)
            ' The capacity and free space of the partitioned drive.
            Assert.Equal({"32.0 MB", "8.0 MB"}, {partitioned.SubItems(1).Text, partitioned.SubItems(2).Text})
            ' A member without a partition table counts all of its 16 MB as free.
            Assert.Equal("16.0 MB", window.ListViewDisks.Items(0).SubItems(2).Text)
            Assert.Null(Raid.OpenProgressDialog)
        End Using
    End Sub

    <Fact>
    Public Sub HelpHandsTheAddressToTheBrowser()
        Dim log As String = IO.Path.GetTempFileName()
        ' BROWSER_LOG names the file the test waits on. The stubs folder goes first on the PATH,
        ' joined with ':', so the program started for help is looked up there first.
        Environment.SetEnvironmentVariable("BROWSER_LOG", log)
        Environment.SetEnvironmentVariable("PATH", IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs")) & ":" & Environment.GetEnvironmentVariable("PATH"))
        Using window As New MainWnd
            window.BtnHelp.PerformClick()
            Dim until As DateTime = Now.AddSeconds(10)
            ' Polls every 50 ms for up to ten seconds, because the address is written by a
            ' separately started process.
            Do While IO.File.ReadAllText(log) = "" AndAlso Now < until
                Threading.Thread.Sleep(50)
            Loop
        End Using
        ' Checked after the window is disposed, with surrounding whitespace trimmed.
        Assert.Equal("https://support.example/help", IO.File.ReadAllText(log).Trim())
    End Sub

    <Fact>
    Public Sub OpenedImagesAreCheckedAndStayAfterARescan()
        Dim volume() As Byte = Nothing
        Dim folder As String = MakeSet("RAID0", 2, 64, volume)
        ' The image lies beside the set's folder rather than in it, so the scan never lists it on
        ' its own.
        Dim image As String = IO.Path.Combine(folder, "..", IO.Path.GetFileName(folder) & ".img")
        IO.File.WriteAllBytes(image, volume)
        Using window As MainWnd = StartWindow(folder), answers As New Dialogs
            ' The missing path gives exactly one error message, and the existing image loads
            ' without any.
            window.LoadImageFile(image & ".missing")
            window.LoadImageFile(image)
            Assert.StartsWith("Fehler beim Laden der Datei " & image & ".missing", answers.Messages.Single())
            ' The rescan keeps the opened image listed. The comparison is sorted because the
            ' image's place in the list is not asserted.
            window.BtnDisks.PerformButtonClick()
            Assert.Equal({"disk1.img", "disk2.img", IO.Path.GetFileName(image)}.OrderBy(Function(n) n), Listed(window).OrderBy(Function(n) n))
            Assert.True(window.ListViewDisks.Items.Cast(Of ListViewItem)().Single(Function(i) TypeOf i.Tag Is gImageFile).Checked)
        End Using
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CreatingAnImageCopiesTheDrive(ByVal cancel As Boolean)
        Dim volume() As Byte = Nothing
        Dim folder As String = MakeSet("RAID0", 2, 64, volume)
        Dim image As String = IO.Path.Combine(folder, "..", IO.Path.GetFileName(folder) & ".img")
        ' With cancel set, Dialogs presses Cancel on the progress dialog at its next tick.
        Using window As MainWnd = StartWindow(folder), answers As New Dialogs With {.CancelProgress = cancel}
            window.ListViewDisks.Items(0).Selected = True
            window.SaveFileDialogImage.FileName = image
            window.mCreateDiskImage.PerformClick()
            Dim drive() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(folder, "disk1.img"))
            Dim copy() As Byte = IO.File.ReadAllBytes(image)
            If cancel Then
                ' A cancelled copy leaves a partial file at least one sector long and at least one
                ' sector short of the drive.
                Assert.InRange(copy.Length, 512, drive.Length - 512)
            Else
                Assert.True(copy.SequenceEqual(drive))
            End If
            ' Whether the copy finished or was cancelled, the image is listed and checked.
            Assert.True(window.ListViewDisks.Items.Cast(Of ListViewItem)().Single(Function(i) TypeOf i.Tag Is gImageFile).Checked)
        End Using
    End Sub

    <Fact>
    Public Sub StartButtonsFollowTheCheckedCount()
        Dim volume() As Byte = Nothing
        Using window As MainWnd = StartWindow(MakeSet("RAID5", 3, 64, volume))
            Dim buttons() As ToolStripItem = {window.BtnStartRaid0, window.BtnStartRaid1E, window.BtnStartRaid5, window.BtnStartRaid5E, window.BtnStartRaid10, window.BtnStartRaid6}
            Check(window, "disk1.img", "disk2.img")
            ' With two drives checked, RAID-1+0 and RAID-6 stay disabled while the other four are
            ' enabled. With three drives checked, all six are enabled.
            Assert.Equal({True, True, True, True, False, False}, buttons.Select(Function(b) b.Enabled))
            Check(window, "disk1.img", "disk2.img", "disk3.img")
            Assert.All(buttons, Sub(b) Assert.True(b.Enabled))
        End Using
    End Sub

    <Fact>
    Public Sub RefusedLevelsShowTheEditionMessage()
        Dim volume() As Byte = Nothing
        Using window As MainWnd = StartWindow(MakeSet("RAID5", 3, 64, volume)), answers As New Dialogs
            For Each start As ToolStripItem In {window.BtnStartRaid0, window.BtnStartRaid5, window.BtnStartRaid5E, window.BtnStartRaid6, window.BtnStartRaid1E}
                ' The checks are set again before each click, so every button starts from the same
                ' three drives.
                Check(window, "disk1.img", "disk2.img", "disk3.img")
                answers.Messages.Clear()
                start.PerformClick()
                ' The refusal is the first message raised by the click.
                Assert.Contains("-Analyse ist in dieser Ausgabe nicht verfügbar", answers.Messages(0))
                ' A refused level leaves the disks page showing and produces no result.
                Assert.Same(window.TabDisks, window.MainPages.SelectedTab)
                Assert.Null(WhatWasFound)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Raid10RunDropsTheMirrorsAndFindsTheVolume()
        Dim volume() As Byte = Nothing
        Using window As MainWnd = StartWindow(MakeSet("RAID10", 4, 64, volume)), answers As New Dialogs
            Check(window, "disk1.img", "disk2.img", "disk3.img", "disk4.img")
            window.BtnStartRaid10.PerformClick()
            ' The run drops one drive of each mirror pair and names disk1.img and disk3.img in its
            ' only message.
            Assert.Contains("disk1.img, disk3.img", answers.Messages.Single())
            Assert.Same(window.TabResults, window.MainPages.SelectedTab)
            ' The result keeps disk2.img and disk4.img, in that order, and reads back as the whole
            ' volume.
            Assert.Equal({"disk2.img", "disk4.img"}, WhatWasFound.Files.Select(Function(r) r.Files(0).DisplayName))
            Assert.True(ReadsBack(WhatWasFound, volume))
            ' A finished run leaves the total bar at 1000 and both sampling bars at 100.
            ' Confidence lies strictly between the ends of its range.
            Assert.Equal(1000, window.ProgressBarTotal.Value)
            Assert.Equal(100, window.ProgressBarSampling1.Value)
            Assert.Equal(100, window.ProgressBarSampling2.Value)
            Assert.InRange(window.ProgressBarConfidence.Value, 1, 99)
        End Using
    End Sub

    <Fact>
    Public Sub Raid10OfOneMirrorPairAndAStrangerFindsNothing()
        Dim volume() As Byte = Nothing
        Using window As MainWnd = StartWindow(MakeSet("RAID10", 4, 64, volume, spare:=True)), answers As New Dialogs
            ' disk1.img and disk2.img form one mirror pair, and spare.img is blank.
            Check(window, "disk1.img", "disk2.img", "spare.img")
            window.BtnStartRaid10.PerformClick()
            ' Two drives are left, which the count check lets through; the analysis finds nothing.
            Assert.Equal(2, SelectedDiskCount)
            ' The last message reports that nothing was found, and the disks page is shown again.
            Assert.Equal("Es wurden keine Ergebnisse gefunden.", answers.Messages.Last())
            Assert.Same(window.TabDisks, window.MainPages.SelectedTab)
        End Using
    End Sub

    <Fact>
    Public Sub StopWarnsFirstThenEndsTheRun()
        Dim volume() As Byte = Nothing
        ' Members of 128 MB with 32 MB of records make the run long enough to be stopped.
        Using window As MainWnd = StartWindow(MakeSet("RAID10", 4, 64, volume, recordMB:=32, sizeMB:=128)), answers As New Dialogs
            ' The first click warns; the second comes a few ticks after the warning was answered.
            Dim clicks As Integer = 0
            Dim ticksSinceWarning As Integer = 0
            answers.OnTick = Sub()
                                 ' Acts only while the progress page shows and Stop is enabled.
                                 If window.MainPages.SelectedTab IsNot window.TabProgress OrElse Not window.BtnStop.Enabled Then Return
                                 ' The second message is the stop warning, which follows the one
                                 ' about the dropped mirrors. Ticks are counted from then on.
                                 If answers.Messages.Count = 2 Then ticksSinceWarning += 1
                                 ' The second click comes three ticks after the warning, about 150
                                 ' ms at the 50 ms interval.
                                 If clicks = 0 OrElse (clicks = 1 AndAlso ticksSinceWarning = 3) Then
                                     clicks += 1
                                     ' Posted, so the answering timer runs again for the warning.
                                     window.BeginInvoke(New Action(AddressOf window.BtnStop.PerformClick))
                                 End If
                             End Sub
            Check(window, "disk1.img", "disk2.img", "disk3.img", "disk4.img")
            window.BtnStartRaid10.PerformClick()
            ' Two clicks were needed, and the last message is the warning. The stopped run returns
            ' to the disks page with its button enabled.
            Assert.Equal(2, clicks)
            Assert.Contains("erneut auf Stopp", answers.Messages.Last())
            Assert.Same(window.TabDisks, window.MainPages.SelectedTab)
            Assert.True(window.BtnDisks.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingDuringARunStopsItWithoutTheWarning()
        Dim volume() As Byte = Nothing
        Using window As MainWnd = StartWindow(MakeSet("RAID10", 4, 64, volume, recordMB:=32, sizeMB:=128)), answers As New Dialogs
            Dim closed As Boolean = False
            answers.OnTick = Sub()
                                 ' The close is posted only once, on the first tick that finds the
                                 ' progress page.
                                 If closed OrElse window.MainPages.SelectedTab IsNot window.TabProgress Then Return
                                 closed = True
                                 window.BeginInvoke(New Action(AddressOf window.Close))
                             End Sub
            Check(window, "disk1.img", "disk2.img", "disk3.img", "disk4.img")
            window.BtnStartRaid10.PerformClick()
            ' The click returns only after the window has been closed and disposed.
            Assert.True(window.IsDisposed)
            ' Only the message on the dropped mirrors: no stop warning, and the run did not end.
            Assert.Contains("disk1.img, disk3.img", answers.Messages.Single())
            Assert.True(WhatHasBeenDone.TotalProgress < 1)
        End Using
    End Sub

    <Fact>
    Public Sub DrivesWithoutFileRecordsGiveNoResults()
        Dim volume() As Byte = Nothing
        ' With no records, MakeVolume writes no file records, so the volume holds nothing but
        ' random bytes.
        Using window As MainWnd = StartWindow(MakeSet("RAID0", 3, 64, volume, recordMB:=0)), answers As New Dialogs
            Check(window, "disk1.img", "disk2.img", "disk3.img")
            ' The RAID-0 set is started as RAID-1+0, the level this edition runs.
            window.BtnStartRaid10.PerformClick()
            ' The only message is the one saying that nothing was found.
            Assert.Equal("Es wurden keine Ergebnisse gefunden.", answers.Messages.Single())
            Assert.Same(window.TabDisks, window.MainPages.SelectedTab)
        End Using
    End Sub

End Class

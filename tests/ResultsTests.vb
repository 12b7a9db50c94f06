''' <summary>
''' Checks what the results page does after a RAID-1+0 set has been analysed: the saved layout and
''' import file, the instruction texts, the written images, writing to a target drive, and the
''' question asked on closing. Each test builds its window through ResultsWindow. ResultsWindow also
''' hands back the expected volume bytes and the set's folder, whose path is the stem of every
''' output file. Tests that open dialogs hold a Dialogs object while they run. Its timer answers
''' message boxes with the chosen result and accepts file dialogs with the name set on the window
''' beforehand.
''' </summary>
Public Class ResultsTests

    ''' <summary>
    ''' A window on the results page of a RAID-1+0 set (with a blank spare), analysed on the drives
    ''' that remain when the mirrors are dropped.
    ''' </summary>
    Private Shared Function ResultsWindow(ByRef volume() As Byte, ByRef folder As String) As MainWnd
        ' Four 16 MB members with 64 KB chunks give a 32 MB volume. The spare is blank and as
        ' large as all four members together, 64 MB.
        folder = MakeSet("RAID10", 4, 64, volume, spare:=True)
        Dim window As MainWnd = WindowTests.StartWindow(folder)
        ' The set mirrors disk1 with disk2 and disk3 with disk4, so the second and fourth drives
        ' found hold one copy of each chunk. They become the two members, in that order.
        SelectDisks(RaidLevel.RAID10, {FoundDisks(1), FoundDisks(3)})
        RunAnalysis()
        window.ShowResults()
        Return window
    End Function

    <Fact>
    Public Sub SavedLayoutHoldsTheLayoutAndClosingThenAsksNothing()
        Dim volume() As Byte = Nothing
        Dim folder As String = Nothing
        Dim window As MainWnd = ResultsWindow(volume, folder)
        Using answers As New Dialogs
            ' The name is set before the click because Dialogs accepts the save dialog with
            ' whatever name it already holds.
            window.SaveFileXml.FileName = folder & ".xml"
            window.BtnSaveLayout.PerformClick()
            Dim layout As XElement = XDocument.Load(folder & ".xml").Root.Element("Layout")
            ' 64 KB is 128 sectors of 512 bytes, and the two selected drives are the only members.
            Assert.Equal({"RAID10", "128", "0", "2"}, {"level", "chunkSectors", "offset", "rows"}.Select(Function(a) layout.Attribute(a).Value))
            Assert.Equal({"disk2.img", "disk4.img"}, layout.Elements("Member").Select(Function(m) m.Attribute("name").Value))
            Assert.Equal(4, layout.Elements("Unit").Count())
            ' Once the save has succeeded, closing goes through without the unsaved-results
            ' question, so no message is recorded.
            window.Close()
            Assert.Empty(answers.Messages)
            Assert.True(window.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub ImportFileIsWrittenWhereTheUserSays()
        Dim volume() As Byte = Nothing
        Dim folder As String = Nothing
        Using window As MainWnd = ResultsWindow(volume, folder), answers As New Dialogs
            window.SaveFileXml.FileName = folder & "-import.xml"
            ' The import file has one Member element for each of the two selected drives.
            window.BtnResRunFenmeRio.PerformClick()
            Assert.Equal(2, XDocument.Load(folder & "-import.xml").Descendants("Member").Count())
        End Using
    End Sub

    <Fact>
    Public Sub InstructionsNameTheLayoutAndAreCopied()
        Dim volume() As Byte = Nothing
        Dim folder As String = Nothing
        Using window As MainWnd = ResultsWindow(volume, folder)
            ' Every instruction text names the level, the chunk size in KB, the members in order,
            ' and the offset of 0 sectors.
            For Each text As RichTextBox In {window.RichTextInstrGeneral, window.RichTextInstrFileScavenger, window.RichTextInstrRStudio, window.RichTextInstrUfs, window.RichTextInstrZar8, window.RichTextInstrZar9}
                Assert.Contains("RAID-1+0", text.Text)
                Assert.Contains("64 KB", text.Text)
                Assert.Contains("1. disk2.img" & vbLf & "  2. disk4.img", text.Text)
                Assert.Contains("Versatz: 0 Sektoren", text.Text)
            Next
            ' Copy takes the text of whichever tab is selected.
            window.TabControlInstructions.SelectedTab = window.TabInstrRStudio
            window.BtnCopyInstructions.PerformClick()
            Assert.Equal(window.RichTextInstrRStudio.Text, Clipboard.GetText())
        End Using
    End Sub

    <Fact>
    Public Sub ImagesHoldTheVolume()
        Dim volume() As Byte = Nothing
        Dim folder As String = Nothing
        Using window As MainWnd = ResultsWindow(volume, folder), answers As New Dialogs
            For Each format As String In {"raw", "vpc", "vhdx"}
                window.SaveImageDialog.FileName = folder & "." & format
                ' The menu item is picked by format: raw, VHD for the vpc format, and VHDX
                ' otherwise.
                CType(If(format = "raw", window.mWriteImageRaw, If(format = "vpc", window.mWriteImageVhd, window.mWriteImageVhdx)), ToolStripMenuItem).PerformClick()
                ' The external tool must read each image and convert it back to raw. The result
                ' must equal the 32 MB volume exactly, length included, so no header or padding
                ' may remain in the data.
                Assert.Equal(0, QemuImg("info -f " & format & " " & folder & "." & format))
                Assert.Equal(0, QemuImg("convert -f " & format & " -O raw " & folder & "." & format & " " & folder & ".back"))
                Assert.True(IO.File.ReadAllBytes(folder & ".back").SequenceEqual(volume))
            Next
        End Using
    End Sub

    Private Shared Function QemuImg(ByVal arguments As String) As Integer
        ' With UseShellExecute off, the tool is started directly from the PATH, and its exit code
        ' can be read after WaitForExit.
        Using tool As Process = Process.Start(New ProcessStartInfo("qemu-img", arguments) With {.UseShellExecute = False})
            tool.WaitForExit()
            Return tool.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub WritingToTheSpareLeavesTheVolumeThere()
        Dim volume() As Byte = Nothing
        Dim folder As String = Nothing
        Using window As MainWnd = ResultsWindow(volume, folder), answers As New Dialogs With {.Answer = DialogResult.Yes}
            window.BtnResWriteToDisk.PerformClick()
            ' The items are read before the menu is closed. The two selected members are not
            ' offered as targets.
            Dim items As List(Of ToolStripItem) = window.ContextMenuDisks.Items.Cast(Of ToolStripItem)().ToList()
            window.ContextMenuDisks.Close()
            Assert.Equal({"disk1.img", "disk3.img", "spare.img"}, items.Select(Function(i) i.Text))
            ' A drive smaller than the result is refused.
            items(0).PerformClick()
            ' disk1.img holds only 16 MB, less than the 32 MB volume, so choosing it gives the
            ' refusal message.
            Assert.Equal("Der ausgewählte Datenträger kann nicht verwendet werden.", answers.Messages.Single())
            ' disk2.img, a member of the result, is refused as a target as well.
            Assert.False(SelectTargetDrive("disk2.img"))
            items(2).PerformClick()
            Dim spare() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(folder, "spare.img"))
            ' Only the first 32 MB are compared, because the rest of the 64 MB spare lies outside
            ' the volume.
            Assert.True(spare.Take(volume.Length).SequenceEqual(volume))
            Assert.Equal("Die Daten wurden erfolgreich geschrieben.", answers.Messages.Last())
        End Using
    End Sub

    <Fact>
    Public Sub ClosingWithUnsavedResultsAsksAndNoKeepsTheWindow()
        Dim volume() As Byte = Nothing
        Dim folder As String = Nothing
        Dim window As MainWnd = ResultsWindow(volume, folder)
        Using answers As New Dialogs With {.Answer = DialogResult.No}
            ' Answering No cancels the close, so the window stays open after the question.
            window.Close()
            Assert.Equal("Die Ergebnisse wurden noch nicht gesichert. Trotzdem beenden?", answers.Messages.Single())
            Assert.False(window.IsDisposed)
            answers.Answer = DialogResult.Yes
            ' Answering Yes lets the same close go through.
            window.Close()
            Assert.True(window.IsDisposed)
        End Using
    End Sub

End Class

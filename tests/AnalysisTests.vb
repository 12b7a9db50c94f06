Public Class AnalysisTests

    <Theory>
    <InlineData("RAID0", 3, 64)>
    <InlineData("RAID5", 3, 64)>
    <InlineData("RAID5", 4, 64)>
    <InlineData("RAID5E", 3, 64)>
    <InlineData("RAID6", 4, 64)>
    Public Sub EachLevelReadsBackItsVolume(ByVal level As String, ByVal disks As Integer, ByVal chunkKB As Integer)
        Dim volume() As Byte = Analyse(level, disks, chunkKB)
        Assert.NotNull(WhatWasFound)
        Assert.Equal(chunkKB * 2L, WhatWasFound.Chunk)
        Assert.True(WhatWasFound.Size >= volume.Length \ 512)
        Assert.True(ReadsBack(WhatWasFound, volume))
        ' The parity bar of RAID-5, 5E and 6 has moved in the last round.
        Assert.Equal(level <> "RAID0", WhatHasBeenDone.ParityCalculations > 0)
    End Sub

    <Fact>
    Public Sub Raid1EKeepsEachUnitWithItsMirror()
        Dim volume() As Byte = Analyse("RAID1E", 3, 64)
        Assert.True(ReadsBack(WhatWasFound, volume))
        ' Adjacent copies: the mirror of cell c is cell c + 1.
        Assert.All(WhatWasFound.Units, Sub(unit) Assert.Equal({unit.Cells(0) + 1}, unit.Members))
    End Sub

    <Fact>
    Public Sub Raid6MembersLeaveOutTheQColumn()
        Analyse("RAID6", 4, 64)
        ' The stand-in puts P on disk 3 - row Mod 4 and Q on the disk after it.
        For Each unit As IRaidArray.Stripe In WhatWasFound.Units
            Dim row As Long = unit.Cells(0) \ 4
            Dim q As Long = ((3 - row) + 1) Mod 4
            Assert.Equal(3, unit.Members.Count)
            Assert.DoesNotContain(row * 4 + q, unit.Members)
        Next
    End Sub

    <Fact>
    Public Sub MissingRaid5MemberIsRebuiltFromTheOthers()
        Dim volume() As Byte = Nothing
        Dim whole As List(Of gDisk) = ScanFolder(MakeSet("RAID5", 3, 64, volume))
        SelectDisks(RaidLevel.RAID5, whole)
        Dim last As gDiskBase = Nothing
        Assert.True(FindMissingDisk(last))
        Assert.Same(whole(2), last)

        SelectDisks(RaidLevel.RAID5, ScanFolder(MakeSet("RAID5", 4, 64, volume, missing:=1)))
        Assert.False(FindMissingDisk(last))
        ' As StartParityAnalysis does when the check finds a member missing: three drives become four.
        SelectDisks(RaidLevel.RAID5, SelectedDisks.Concat({New gVirtualDisk(SelectedDisks)}))
        Assert.Equal(4, SelectedDiskCount)
        RunAnalysis()
        Assert.True(ReadsBack(WhatWasFound, volume))
    End Sub

    <Fact>
    Public Sub UnreliableMirrorDropsTheRaid1EArray()
        Dim volume() As Byte = Nothing
        Dim folder As String = MakeSet("RAID1E", 3, 64, volume)
        ' Disk 2 keeps its record headers, but every second sector, and so every chunk, no longer
        ' matches its mirror.
        Dim disk() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(folder, "disk2.img"))
        Dim noise(511) As Byte
        Dim random As New Random(7)
        For at As Integer = 512 To disk.Length - 1 Step 1024
            random.NextBytes(noise)
            noise.CopyTo(disk, at)
        Next
        IO.File.WriteAllBytes(IO.Path.Combine(folder, "disk2.img"), disk)
        SelectDisks(RaidLevel.RAID1E, ScanFolder(folder))
        RunAnalysis()
        Assert.Null(WhatWasFound)
    End Sub

    <Fact>
    Public Sub BrokenChainGivesNoArray()
        Dim volume() As Byte = Nothing
        Dim members As List(Of gDisk) = ScanFolder(MakeSet("RAID0", 3, 64, volume))
        ' The middle member of another set: no step leads from it to the third disk.
        Dim stranger As gDisk = ScanFolder(MakeSet("RAID0", 3, 32, volume))(1)
        SelectDisks(RaidLevel.RAID0, {members(0), stranger, members(2)})
        RunAnalysis()
        Assert.Null(WhatWasFound)
    End Sub

    <Fact>
    Public Sub ChunkSizeIsTheLargestThatThreeQuartersOfTheBoundariesShare()
        ' Boundaries of 64-sector chunks at offset 6; one in four lies elsewhere.
        Dim boundaries As New List(Of Segments.Segment)
        For i As Integer = 1 To 12
            boundaries.Add(New Segments.Segment With {.FromSector = i * 64 + 5, .ToSector = i * 64 + 6})
        Next
        boundaries.AddRange(Enumerable.Range(1, 4).Select(Function(i) New Segments.Segment With {.FromSector = i * 64 + 20, .ToSector = i * 64 + 21}))
        Phases.ChooseChunk(boundaries)
        Assert.Equal(64L, Segments.FoundChunkSize)
        Assert.Equal(6L, Segments.FoundOffset)

        ' Below three quarters no chunk size is chosen.
        boundaries.AddRange(Enumerable.Range(1, 2).Select(Function(i) New Segments.Segment With {.FromSector = i * 64 + 40, .ToSector = i * 64 + 41}))
        Phases.ChooseChunk(boundaries)
        Assert.Equal(0L, Segments.FoundChunkSize)
    End Sub

    <Fact>
    Public Sub ConfidenceFollowsTheGaugesBetweenTheirLimits()
        Gauges.RoundConfidence = 100
        Gauges.LimitConfidence("records", 500, 0, 1000)
        Assert.Equal(50.0, Gauges.RoundConfidence)
        Gauges.LimitConfidence("more records", 2000, 0, 1000)
        Assert.Equal(50.0, Gauges.RoundConfidence)
        Gauges.LimitConfidence("equal limits", 1, 1, 1)
        Assert.Equal(50.0, Gauges.RoundConfidence)
        Gauges.LimitConfidence("below equal limits", 0, 1, 1)
        Assert.Equal(0.0, Gauges.RoundConfidence)
    End Sub

End Class

Public Class AnalysisTests

    <Theory>
    <InlineData("RAID0", 3, 64)>
    <InlineData("RAID5", 3, 64)>
    <InlineData("RAID5", 4, 64)>
    <InlineData("RAID5E", 3, 64)>
    <InlineData("RAID6", 4, 64)>
    <InlineData("RAID0", 2, 16)>
    <InlineData("RAID5", 3, 128)>
    <InlineData("RAID1E", 3, 64)>
    <InlineData("RAID1E", 4, 32)>
    Public Sub EachLevelReadsBackItsVolume(ByVal level As String, ByVal disks As Integer, ByVal chunkKB As Integer)
        Dim volume() As Byte = Nothing
        Dim folder As String = MakeSet(level, disks, chunkKB, volume)
        SelectDisks([Enum].Parse(GetType(RaidLevel), level), ScanFolder(folder))
        RunAnalysis()
        Assert.NotNull(WhatWasFound)
        Assert.Equal(chunkKB * 2L, WhatWasFound.Chunk)
        Dim sectors As Long = volume.Length \ 512
        Assert.True(WhatWasFound.Size >= sectors)
        Assert.True(volume.SequenceEqual(ReadAll(WhatWasFound, sectors)))
    End Sub

End Class

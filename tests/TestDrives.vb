<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Stand-in drive sets made by the stubs/ program, opened as the program opens drives.
''' </summary>
Friend Module TestDrives

    ''' <summary>
    ''' Makes a set in a new folder and returns it; volume is the striped volume's bytes.
    ''' </summary>
    Friend Function MakeSet(ByVal level As String, ByVal disks As Integer, ByVal chunkKB As Integer, ByRef volume() As Byte, Optional ByVal missing As Integer = -1, Optional ByVal spare As Boolean = False) As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "rr-tests", Guid.NewGuid().ToString("N"))
        volume = MakeDrives.StandInDrives.Make(New MakeDrives.StandInDrives.Options With {.Folder = folder, .Level = level, .Disks = disks, .ChunkKB = chunkKB, .Missing = missing, .Spare = spare})
        Return folder
    End Function

    ''' <summary>
    ''' The drives of the folder, scanned as the program scans them.
    ''' </summary>
    Friend Function ScanFolder(ByVal folder As String) As List(Of gDisk)
        Environment.SetEnvironmentVariable("RAIDRECOVERY_DRIVES", folder)
        ScanDisks(True)
        Return FoundDisks.ToList()
    End Function

    ''' <summary>
    ''' Selects the member drives (no spare) for an analysis, as the window does.
    ''' </summary>
    Friend Sub SelectDisks(ByVal level As RaidLevel, ByVal disks As IEnumerable(Of gDisk))
        Program.InstallTraceListener()
        SelectedRaidType = level
        SelectedDisks = disks.Cast(Of ik.IRaidArrayBase)().ToArray()
        SelectedDiskCount = SelectedDisks.Length
    End Sub

    ''' <summary>
    ''' All sectors of a disk.
    ''' </summary>
    Friend Function ReadAll(ByVal disk As ik.IRaidArrayBase, ByVal sectors As Long) As Byte()
        Dim data(CInt(sectors * 512 - 1)) As Byte
        Assert.True(disk.sg(0, sectors, data, True, 0))
        Return data
    End Function

End Module

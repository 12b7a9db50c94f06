<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Stand-in drive sets made by the stubs/ program, opened as the program opens drives.
''' </summary>
Friend Module TestDrives

    ''' <summary>
    ''' Makes a set in a new folder and returns the folder; volume is the striped volume's bytes.
    ''' </summary>
    Private ReadOnly Root As String = MakeRoot()

    ''' <summary>
    ''' The folder of this run's sets, removed when the run ends.
    ''' </summary>
    Private Function MakeRoot() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "rr-tests", Guid.NewGuid().ToString("N"))
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        Return folder
    End Function

    Friend Function MakeSet(ByVal level As String, ByVal disks As Integer, ByVal chunkKB As Integer, ByRef volume() As Byte, Optional ByVal missing As Integer = -1, Optional ByVal spare As Boolean = False, Optional ByVal recordMB As Integer = 8, Optional ByVal sizeMB As Integer = 16) As String
        Dim folder As String = IO.Path.Combine(Root, Guid.NewGuid().ToString("N"))
        volume = MakeDrives.StandInDrives.Make(New MakeDrives.StandInDrives.Options With {.Folder = folder, .Level = level, .Disks = disks, .ChunkKB = chunkKB, .Missing = missing, .Spare = spare, .RecordMB = recordMB, .MemberMB = sizeMB})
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
    ''' Selects disks for an analysis, as the window does before StartWorker.
    ''' </summary>
    Friend Sub SelectDisks(ByVal level As RaidLevel, ByVal disks As IEnumerable(Of BlockDevices.IRaidArrayBase))
        Program.InstallTraceListener()
        SelectedRaidType = level
        SelectedDisks = disks.ToArray()
        SelectedDiskCount = SelectedDisks.Length
    End Sub

    ''' <summary>
    ''' Makes a set, selects its member drives and runs the analysis; returns the volume.
    ''' </summary>
    Friend Function Analyse(ByVal level As String, ByVal disks As Integer, ByVal chunkKB As Integer) As Byte()
        Dim volume() As Byte = Nothing
        SelectDisks([Enum].Parse(GetType(RaidLevel), level), ScanFolder(MakeSet(level, disks, chunkKB, volume)))
        RunAnalysis()
        Return volume
    End Function

    ''' <summary>
    ''' True when the disk's first sectors are the volume.
    ''' </summary>
    Friend Function ReadsBack(ByVal disk As BlockDevices.IRaidArrayBase, ByVal volume() As Byte) As Boolean
        Dim data(volume.Length - 1) As Byte
        Return disk.ReadSectors(0, volume.Length \ 512, data, True, 0) AndAlso data.SequenceEqual(volume)
    End Function

End Module

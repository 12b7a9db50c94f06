''' <summary>
''' The analysis settings. Level, DiskCount and Disks are the window's SelectedRaidType,
''' SelectedDiskCount and SelectedDisks.
''' </summary>
Friend Module Configuration

    Friend Property Level() As RaidLevel
        Get
            Return SelectedRaidType
        End Get
        Set(ByVal value As RaidLevel)
            SelectedRaidType = value
        End Set
    End Property

    Friend Property DiskCount() As Integer
        Get
            Return SelectedDiskCount
        End Get
        Set(ByVal value As Integer)
            SelectedDiskCount = value
        End Set
    End Property

    Friend Property Disks() As BlockDevices.IRaidArrayBase()
        Get
            Return SelectedDisks
        End Get
        Set(ByVal value As BlockDevices.IRaidArrayBase())
            SelectedDisks = value
        End Set
    End Property

    ''' <summary>
    ''' The smallest member size in sectors.
    ''' </summary>
    Friend SmallestDiskSize As Long = 0

    ''' <summary>
    ''' Sectors analysed per round: 1000 rounds cover a disk.
    ''' </summary>
    Friend SectorsPerRound As Long = 4096

    ''' <summary>
    ''' The round, from 0.
    ''' </summary>
    Friend CurrentRound As Long = 0

    ''' <summary>
    ''' The array built by the last round.
    ''' </summary>
    Friend BuiltArray As IRaidArray = Nothing

    Friend Sub UpdateSizes()
        SmallestDiskSize = If(Disks.Length = 0, 0, Disks.Min(Function(d) d.Size))
        SectorsPerRound = Math.Max(SmallestDiskSize \ 1000, 4096)
    End Sub

    ''' <summary>
    ''' Resets the analysis state for a new run; the sizes stay.
    ''' </summary>
    Friend Sub ResetAnalysis()
        CurrentRound = 0
        BuiltArray = Nothing
        WhatWasFound = Nothing
        Phases.Records.Clear()
        Phases.Numbers.Clear()
        Segments.ByChunkSize.Clear()
        Segments.FoundChunkSize = 0
        Segments.FoundOffset = 0
        StripeSettings.ChunkSize = 0
        StripeSettings.BaseOffset = 0
        Gauges.RecordsFound = 0
        Gauges.BoundariesFound = 0
        Gauges.RoundsFinished = 0
        Gauges.RoundConfidence = 0
        SyncLock WhatHasBeenDone
            WhatHasBeenDone.TotalProgress = 0
            WhatHasBeenDone.Confidence = 0
            WhatHasBeenDone.CalculatedSectors = 0
            WhatHasBeenDone.EvaluatedPairs = 0
            WhatHasBeenDone.ParityCalculations = 0
            WhatHasBeenDone.CalculatedDataSector = 0
            WhatHasBeenDone.RoundCounter = 0
        End SyncLock
    End Sub

End Module

Friend Module Gauges

    ''' <summary>
    ''' File records found.
    ''' </summary>
    Friend RecordsFound As Long

    ''' <summary>
    ''' Boundary segments found.
    ''' </summary>
    Friend BoundariesFound As Long

    ''' <summary>
    ''' Rounds finished.
    ''' </summary>
    Friend RoundsFinished As Long

    ''' <summary>
    ''' Confidence of the current round in percent.
    ''' </summary>
    Friend RoundConfidence As Double

    ''' <summary>
    ''' Lowers the confidence to where value stands between min (0 %) and max (100 %).
    ''' </summary>
    Friend Sub LimitConfidence(ByVal name As String, ByVal value As Double, ByVal min As Double, ByVal max As Double)
        Dim level As Double
        If max = min Then
            level = If(value >= max, 100, 0)
        Else
            level = Math.Max(0, Math.Min(100, 100 * (value - min) / (max - min)))
        End If
        If level < RoundConfidence Then
            RoundConfidence = level
            Log.Write("Confidence limited by {0}: {1} gives {2:0.0} %", name, value, level)
        End If
    End Sub

End Module

''' <summary>
''' The signal: NTFS file records. A sector that begins with "FILE" starts a 1024-byte record whose
''' number is the UInt32 at byte &amp;H2C; records n and n+1 follow each other in the array.
''' </summary>
Friend Module Phases

    Friend Structure Place
        Friend Disk As Integer
        Friend Sector As Long
    End Structure

    ''' <summary>
    ''' Each record's places, kept across rounds.
    ''' </summary>
    Friend Records As New Dictionary(Of Long, List(Of Place))

    ''' <summary>
    ''' The record number found at each place.
    ''' </summary>
    Friend Numbers As New Dictionary(Of Long, Long)

    ''' <summary>
    ''' Reading phase: the round's sectors of every member.
    ''' </summary>
    Friend Sub ReadRecords()
        Const Batch As Integer = 256
        Dim first As Long = Configuration.CurrentRound * Configuration.SectorsPerRound
        Dim last As Long = Math.Min(first + Configuration.SectorsPerRound, Configuration.SmallestDiskSize)
        Dim buffer(Batch * 512 - 1) As Byte
        Dim total As Double = Math.Max(1, (last - first) * Configuration.DiskCount)
        Dim done As Long = 0
        For disk As Integer = 0 To Configuration.DiskCount - 1
            For sector As Long = first To last - 1 Step Batch
                Dim count As Integer = CInt(Math.Min(Batch, last - sector))
                Configuration.Disks(disk).ReadSectors(sector, count, buffer, True, 0)
                For i As Integer = 0 To count - 1
                    Dim at As Integer = i * 512
                    If buffer(at) = &H46 AndAlso buffer(at + 1) = &H49 AndAlso buffer(at + 2) = &H4C AndAlso buffer(at + 3) = &H45 Then
                        Dim number As Long = BitConverter.ToUInt32(buffer, at + &H2C)
                        If Not Records.ContainsKey(number) Then Records(number) = New List(Of Place)
                        Records(number).Add(New Place With {.Disk = disk, .Sector = sector + i})
                        Numbers(Key(disk, sector + i)) = number
                    End If
                Next
                done += count
                SyncLock WhatHasBeenDone
                    WhatHasBeenDone.CalculatedSectors = done / total
                End SyncLock
            Next
        Next
        Gauges.RecordsFound = Records.Count
    End Sub

    ''' <summary>
    ''' Pairing phase. For each record n with n + 1 found, a boundary segment runs from the last
    ''' place of n (its second sector) to the first place of n + 1, unless the two are one run (n + 1
    ''' two sectors after n on one disk). On RAID-1E the places are ordered by (sector, disk), the
    ''' run is that of the last places, and a record found twice also gives a mirror segment from
    ''' its first place to its last. Elsewhere a record found twice has a parity ghost (the Xor of
    ''' an odd number of records starts with "FILE" too), so the place is the one in the longer run
    ''' of records towards the boundary, and any place of n followed by n + 1 makes a run. The chunk
    ''' size and offset come from the boundary segments.
    ''' </summary>
    Friend Sub PairRecords()
        Dim boundaries As New List(Of Segments.Segment)
        Dim mirrors As New List(Of Segments.Segment)
        Dim mirrored As Boolean = Configuration.Level = RaidLevel.RAID1E
        Dim done As Long = 0
        For Each pair As KeyValuePair(Of Long, List(Of Place)) In Records
            Dim here As List(Of Place) = Ordered(pair.Value)
            If mirrored AndAlso here.Count > 1 Then
                mirrors.Add(NewSegment(here(0), here(here.Count - 1).Disk, here(here.Count - 1).Sector))
            End If
            Dim following As List(Of Place) = Nothing
            If Records.TryGetValue(pair.Key + 1, following) Then
                following = Ordered(following)
                Dim last As Place = here(here.Count - 1)
                Dim first As Place = following(0)
                Dim run As Boolean
                If mirrored Then
                    run = following(following.Count - 1).Disk = last.Disk AndAlso following(following.Count - 1).Sector = last.Sector + 2
                Else
                    run = here.Any(Function(p) following.Any(Function(q) q.Disk = p.Disk AndAlso q.Sector = p.Sector + 2))
                    If Not run AndAlso here.Count > 1 Then last = here.OrderByDescending(Function(p) RunLength(p, pair.Key, -1)).First()
                    If Not run AndAlso following.Count > 1 Then first = following.OrderByDescending(Function(q) RunLength(q, pair.Key + 1, 1)).First()
                End If
                If Not run Then
                    last.Sector += 1
                    boundaries.Add(NewSegment(last, first.Disk, first.Sector))
                End If
            End If
            done += 1
            If done Mod 1024 = 0 Then
                SyncLock WhatHasBeenDone
                    WhatHasBeenDone.EvaluatedPairs = done / Records.Count
                End SyncLock
            End If
        Next
        SyncLock WhatHasBeenDone
            WhatHasBeenDone.EvaluatedPairs = 1
        End SyncLock
        Gauges.BoundariesFound = boundaries.Count
        ChooseChunk(boundaries)
        Segments.ByChunkSize.Clear()
        If Segments.FoundChunkSize = 0 Then Return
        Dim size As Long = Segments.FoundChunkSize
        Dim offset As Long = Segments.FoundOffset
        Dim fitting As List(Of Segments.Segment) = boundaries.Where(Function(s) (s.FromSector + 1) Mod size = offset AndAlso s.ToSector Mod size = offset).ToList()
        fitting.AddRange(mirrors)
        Segments.ByChunkSize(size) = fitting
    End Sub

    Private Function Ordered(ByVal places As List(Of Place)) As List(Of Place)
        Return places.OrderBy(Function(p) p.Sector).ThenBy(Function(p) p.Disk).ToList()
    End Function

    ''' <summary>
    ''' How many records follow each other on the disk from the place of number, going backwards
    ''' (direction -1) or forwards (1).
    ''' </summary>
    Private Function RunLength(ByVal place As Place, ByVal number As Long, ByVal direction As Integer) As Integer
        Dim length As Integer = 0
        Dim found As Long
        Do While length < 4096 AndAlso Numbers.TryGetValue(Key(place.Disk, place.Sector + 2 * direction * (length + 1)), found) AndAlso found = number + direction * (length + 1)
            length += 1
        Loop
        Return length
    End Function

    Private Function Key(ByVal disk As Integer, ByVal sector As Long) As Long
        Return CLng(disk) << 48 Or sector
    End Function

    Private Function NewSegment(ByVal from As Place, ByVal toDisk As Long, ByVal toSector As Long) As Segments.Segment
        Return New Segments.Segment With {.FromDisk = from.Disk, .FromSector = from.Sector, .ToDisk = toDisk, .ToSector = toSector}
    End Function

    ''' <summary>
    ''' For chunk sizes 8..2048 sectors, the largest at which three quarters of the boundaries
    ''' (segment ends + 1 and starts) share one remainder; that remainder is the offset.
    ''' </summary>
    Friend Sub ChooseChunk(ByVal boundaries As List(Of Segments.Segment))
        Segments.FoundChunkSize = 0
        Segments.FoundOffset = 0
        If boundaries.Count = 0 Then Return
        Dim size As Long = 2048
        Do While size >= 8
            Dim counts As New Dictionary(Of Long, Integer)
            For Each s As Segments.Segment In boundaries
                For Each remainder As Long In {(s.FromSector + 1) Mod size, s.ToSector Mod size}
                    Dim n As Integer = 0
                    counts.TryGetValue(remainder, n)
                    counts(remainder) = n + 1
                Next
            Next
            Dim best As KeyValuePair(Of Long, Integer) = counts.OrderByDescending(Function(c) c.Value).First()
            If best.Value * 4 >= boundaries.Count * 2 * 3 Then
                Segments.FoundChunkSize = size
                Segments.FoundOffset = best.Key
                Return
            End If
            size \= 2
        Loop
    End Sub

End Module

Friend Module Segments

    ''' <summary>
    ''' Where the array's data goes on: from sector FromSector of disk FromDisk to sector ToSector
    ''' of disk ToDisk.
    ''' </summary>
    Friend NotInheritable Class Segment
        Friend FromDisk As Long
        Friend FromSector As Long
        Friend ToDisk As Long
        Friend ToSector As Long
    End Class

    ''' <summary>
    ''' For the chosen chunk size: the boundary segments that fit it, and the mirror segments.
    ''' </summary>
    Friend ByChunkSize As New Dictionary(Of Long, List(Of Segment))

    Friend FoundChunkSize As Long = 0
    Friend FoundOffset As Long = 0

End Module

Friend Module RoundTimer

    Private ReadOnly Watch As New Stopwatch

    Friend Sub StartTiming()
        Watch.Restart()
    End Sub

    Friend Sub StopTiming()
        Watch.Stop()
    End Sub

    Friend Function Summary() As String
        Return String.Format("Round {0}: {1} records, {2} boundaries, chunk {3}, offset {4}, confidence {5:0.0} %, {6} ms", Configuration.CurrentRound, Gauges.RecordsFound, Gauges.BoundariesFound, StripeSettings.ChunkSize, StripeSettings.BaseOffset, Gauges.RoundConfidence, Watch.ElapsedMilliseconds)
    End Function

End Module

Friend Module Rounds

    Friend Sub MarkFinished(ByVal round As Long)
        Gauges.RoundsFinished = round + 1
    End Sub

End Module

Friend Module Analysis

    ''' <summary>
    ''' The array of the last round whose RunRebuild returned True.
    ''' </summary>
    Friend WhatWasFound As IRaidArray = Nothing

    ''' <summary>
    ''' The worker: rounds of RunRebuild until the members are read to the end or the confidence
    ''' reaches 100 %.
    ''' </summary>
    Friend Sub RunAnalysis()
        Try
            Configuration.ResetAnalysis()
            Configuration.UpdateSizes()
            Select Case Configuration.Level
                Case RaidLevel.RAID5, RaidLevel.RAID5E, RaidLevel.RAID6
                    RowCount = Configuration.DiskCount
                Case Else
                    RowCount = 2
            End Select
            Do
                Try
                    If RunRebuild() Then WhatWasFound = Configuration.BuiltArray
                Catch ex As RaidException
                    Log.Write(ex)
                End Try
                If (Configuration.CurrentRound + 1) * Configuration.SectorsPerRound >= Configuration.SmallestDiskSize OrElse Gauges.RoundConfidence >= 100 Then Exit Do
                Configuration.CurrentRound += 1
            Loop
            SyncLock WhatHasBeenDone
                WhatHasBeenDone.CalculatedDataSector = 1
                WhatHasBeenDone.TotalProgress = 1
            End SyncLock
        Catch ex As Threading.ThreadAbortException
            Log.Write("Analysis stopped in round {0}", Configuration.CurrentRound)
        End Try
    End Sub

    ''' <summary>
    ''' Drops mirrored whole disks (RAID-1+0 becomes RAID-0) and tells which. False when the user
    ''' cancels.
    ''' </summary>
    Friend Function LayoutContainsOnlyFileSystemData() As Boolean
        Dim removed As New List(Of BlockDevices.IRaidArrayBase)
        Dim pruned As Boolean = RedundancyPruner.TryPruneColumns(removed)
        If IsProgressAborted() Then Return False
        If Not pruned Then Return True
        Dim names As String = String.Join(", ", removed.Select(Function(d) d.DisplayName))
        WriteToLog("MirrorsRemoved", names)
        Return MessageBox.Show(gMainWnd, "Diese Datenträger sind Spiegel eines anderen und werden nicht analysiert: " & names & ". Es werden " & SelectedDiskCount & " Datenträger analysiert.", "RAID Recovery - Spiegel", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = DialogResult.OK
    End Function

    ''' <summary>
    ''' Samples sectors of the selected disks. True when their Xor is zero, so the set holds every
    ''' member (disk is then the last one); else False.
    ''' </summary>
    Friend Function FindMissingDisk(ByRef disk As gDiskBase) As Boolean
        Configuration.UpdateSizes()
        Dim sum(511) As Byte
        Dim part(511) As Byte
        Dim tested As Integer = 0
        Dim zero As Integer = 0
        For i As Integer = 1 To 1000
            Dim position As Long = RandomNumbers.NextLong(0, Configuration.SmallestDiskSize)
            Array.Clear(sum, 0, sum.Length)
            Dim blank As Boolean = True
            For Each member As BlockDevices.IRaidArrayBase In Configuration.Disks
                member.ReadSectors(position, 1, part, True, 0)
                blank = blank AndAlso SectorBuffers.IsZero(part)
                SectorBuffers.XorInto(sum, part)
            Next
            If blank Then Continue For
            tested += 1
            If SectorBuffers.IsZero(sum) Then zero += 1
            If tested = 200 Then Exit For
        Next
        If tested = 0 OrElse zero * 10 < tested * 9 Then
            disk = Nothing
            Return False
        End If
        disk = CType(Configuration.Disks(Configuration.Disks.Length - 1), gDiskBase)
        Return True
    End Function

End Module

''' <summary>
''' RAID recovery framework
''' </summary>
Friend Module RaidRecovery

    ''' <summary>
    ''' Rows in one repeat period of the layout; cells number RowCount * DiskCount. Segment rows are
    ''' taken Mod RowCount, so it must be above zero once any segment is counted.
    ''' </summary>
    Friend RowCount As Long = 0

    ''' <summary>
    ''' One dictionary per cell (row * DiskCount + column). Each dictionary maps a following
    ''' cell to the number of segments that ran from this cell into it.
    ''' </summary>
    Friend RowCounters As New List(Of Dictionary(Of Long, Long))

    ''' <summary>
    ''' BuildArray sets this in RunRebuild, and AnalyzeParity or AnalyzeMirror set it back to
    ''' Nothing when their checks fail. GetActiveArray hands it out.
    ''' </summary>
    Private activeArray As IRaidArray = Nothing
    ''' <summary>
    ''' ReadDiskRows fills one list per disk with RowCount chunk buffers of ChunkSize * 512 bytes
    ''' each, refilled for every period.
    ''' </summary>
    Private rowBuffers As New List(Of List(Of Byte())) ' [disk][row]
    ''' <summary>
    ''' Sector where the period being read starts. ReadRoundRows sets and advances it, and
    ''' ReadDiskRows reads from it.
    ''' </summary>
    Private currentOffset As Long = 0
    ''' <summary>
    ''' AnalyzeParity builds three candidates per row, and their counts grow over every period of
    ''' the round.
    ''' </summary>
    Private candidates As New List(Of List(Of StripeCandidate))
    ''' <summary>
    ''' Indexed as usageGrid(first cell)(second cell) for mirrored pairs. Unlike candidates, it
    ''' persists across rounds until ResetUsageGrid runs.
    ''' </summary>
    Private usageGrid As New List(Of List(Of UsageCounter))

    ''' <summary>
    ''' One guess for a row: that leaving out column Disk makes the XOR of the remaining columns
    ''' zero. Disk -1 leaves out no column.
    ''' </summary>
    Private NotInheritable Class StripeCandidate
        ''' <summary>
        ''' Row on which this sector is
        ''' </summary>
        Friend Stripe As Long = 0

        ''' <summary>
        ''' Index of the disk within the data disks list in the array configuration
        ''' </summary>
        Friend Disk As Integer = 0

        ''' <summary>
        ''' Counted periods in which CheckCandidate's XOR came out all zero.
        ''' </summary>
        Friend Hits As Long = 0

        ''' <summary>
        ''' Periods counted by CheckCandidate. Rows where every other column is all zero are not
        ''' included.
        ''' </summary>
        Friend Total As Long = 0

        ''' <summary>
        ''' Share of hits: 45 of 50 gives 0.9. It is 0 when nothing was counted, so such a candidate
        ''' never wins in AnalyzeParity.
        ''' </summary>
        Friend Function Score() As Double
            If Total = 0 Then Return 0
            Return Hits / Total
        End Function
    End Class

    ''' <summary>
    ''' Tally of chunk comparisons between one pair of mirrored cells.
    ''' </summary>
    Private NotInheritable Class UsageCounter
        ''' <summary>
        ''' Comparisons in which SectorBuffers.Compare returned 0.
        ''' </summary>
        Friend Successes As Long

        ''' <summary>
        ''' Comparisons made, not counting pairs where both chunks are all zero.
        ''' </summary>
        Friend Attempts As Long

        ''' <summary>
        ''' For example, 9 successes in 10 attempts give 0.9, and no attempts give 0.
        ''' </summary>
        Friend Function Ratio() As Double
            If Attempts = 0 Then Return 0
            Return Successes / Attempts
        End Function

        ''' <summary>
        ''' The ratio must be strictly above 0.9: 9 of 10 fails, 19 of 20 passes, and a pair never
        ''' compared fails.
        ''' </summary>
        Friend Function IsReliable() As Boolean
            Return Ratio() > 0.9
        End Function
    End Class

    ''' <summary>
    ''' cell = row * DiskCount + column; AddPair passes the disk (column) first. Example:
    ''' DiskCount = 4, column 2, row 3 gives 14, and RowOf(14) = 3, ColumnOf(14) = 2.
    ''' </summary>
    Friend Function ToIndex(ByVal column As Long, ByVal row As Long) As Long
        Return row * Configuration.DiskCount + column
    End Function

    Friend Function ColumnOf(ByVal index As Long) As Long
        Return index Mod Configuration.DiskCount
    End Function

    Friend Function RowOf(ByVal index As Long) As Long
        Return index \ Configuration.DiskCount
    End Function

    ''' <summary>
    ''' Creates RowCount * DiskCount empty dictionaries. With RowCount 0 the list stays empty, and
    ''' BuildArray then returns Nothing.
    ''' </summary>
    Friend Sub ResetCounters()
        ' Clearing first keeps counts from an earlier round or chunk size out of this one.
        RowCounters.Clear()
        For i As Integer = 0 To CInt(RowCount * Configuration.DiskCount - 1)
            RowCounters.Add(New Dictionary(Of Long, Long))
        Next
    End Sub

    ''' <summary>
    ''' Adds one segment running from cell (disk1, stripeindex1) into cell (disk2, stripeindex2). A
    ''' missing key starts from 0, so the first call stores 1 and the second stores 2.
    ''' </summary>
    Private Sub AddPair(ByVal disk1 As Long, ByVal stripeindex1 As Long, ByVal disk2 As Long, ByVal stripeindex2 As Long)
        Dim index1 As Long = ToIndex(disk1, stripeindex1)
        Dim index2 As Long = ToIndex(disk2, stripeindex2)
        ' A segment that starts and ends in the same cell links nothing.
        If index1 = index2 Then Return
        Dim currentcount As Long = 0
        RowCounters(index1).TryGetValue(index2, currentcount)
        currentcount = currentcount + 1
        RowCounters(index1)(index2) = currentcount
    End Sub

    ''' <summary>
    ''' Renders a cell as its row and then its column, both in the same number format.
    ''' </summary>
    Private Function FormatIndex(ByVal index As Long) As String
        Dim row As Long = RowOf(index)
        Dim column As Long = ColumnOf(index)
        Return Text.aik(-1062896790) + row.ToString(Text.aik(-1062963065)) + Text.aik(-1062896798) + column.ToString(Text.aik(-1062963065))
    End Function

    ''' <summary>
    ''' Lists every cell, then one line per outgoing count. It reads RowCounters, so it is only
    ''' meaningful after the counting loop in RunRebuild.
    ''' </summary>
    Private Sub DumpCounters()
        ' Every tenth round the counters are also written to Journal. The Log copy is written on
        ' every call.
        If Configuration.CurrentRound Mod 10 = 0 Then
            Log.Write(Text.aik(-1062896870))
            ' This is the same walk as the Log copy below.
            For i As Long = 0 To RowCount * Configuration.DiskCount - 1
                Journal.Write(FormatIndex(i))
                For Each pair As KeyValuePair(Of Long, Long) In RowCounters(i)
                    Journal.Write(Text.aik(-1062942745) + FormatIndex(pair.Key) + Text.aik(-1062941455) + CStr(pair.Value))
                Next
            Next
            Log.Write(Text.aik(-1062896870))
        End If
        Log.Write(Text.aik(-1062896870))
        For i As Long = 0 To RowCount * Configuration.DiskCount - 1
            Log.Write(FormatIndex(i))
            For Each pair As KeyValuePair(Of Long, Long) In RowCounters(i)
                Log.Write(Text.aik(-1062942745) + FormatIndex(pair.Key) + Text.aik(-1062941455) + CStr(pair.Value))
            Next
        Next
        Log.Write(Text.aik(-1062896870))
    End Sub

    ''' <summary>
    ''' True only when RoundConfidence ends above 1. Finally runs on every exit, including the
    ''' no-data return and exceptions.
    ''' </summary>
    Friend Function RunRebuild() As Boolean
        ' Start time for the Journal summary and for the timing in Finally.
        Dim tStart As DateTime = Now
        Try

            ' WhatHasBeenDone is read and written under this lock throughout the module.
            SyncLock WhatHasBeenDone
                ' Keeps the last RoundConfidence in Confidence unless 100. The no-data exit restores
                ' it from there.
                WhatHasBeenDone.Confidence = IIf(Gauges.RoundConfidence <> 100, Gauges.RoundConfidence, 0)
                ' Per-round counters start from zero. ReadRoundRows and BuildArray later write
                ' progress fractions into ParityCalculations.
                WhatHasBeenDone.CalculatedSectors = 0
                WhatHasBeenDone.EvaluatedPairs = 0
                WhatHasBeenDone.ParityCalculations = 0
                WhatHasBeenDone.CalculatedDataSector = 0
            End SyncLock
            ' Every round starts at 100 before the LimitConfidence calls below.
            Gauges.RoundConfidence = 100

            Dim chosenChunk, chosenOffset As Long

            ' These are defaults only; GetChosen overwrites both.
            chosenChunk = 0
            chosenOffset = 0

            Log.Write(Text.aik(-1062896837))
            Log.Write(Text.aik(-1062896697), Configuration.CurrentRound)

            ' Records must be read and paired before GetChosen, which takes the chunk size and
            ' offset found by the pairing phase.
            Phases.ReadRecords()
            RoundTimer.StartTiming()
            Log.Write(Text.aik(-1062896668), Configuration.CurrentRound)
            RoundTimer.StopTiming()
            Phases.PairRecords()

            Log.Write(Text.aik(-1062896763), Configuration.CurrentRound)
            StripeSettings.GetChosen(chosenChunk, chosenOffset)

            ' This is compared before the two assignments below overwrite the old values. For
            ' example, last round 128 / 0 and this round 64 / 0 give True.
            Dim chunkChanged As Boolean = (StripeSettings.ChunkSize <> chosenChunk) Or (StripeSettings.BaseOffset <> chosenOffset)

            StripeSettings.ChunkSize = chosenChunk
            StripeSettings.BaseOffset = chosenOffset

            Log.Write(Text.aik(-1062896734), chosenChunk, chosenOffset)

            ' No segments for this chunk size: RoundConfidence is restored and nothing is
            ' analysed.
            If Not Segments.ByChunkSize.ContainsKey(chosenChunk) Then
                SyncLock WhatHasBeenDone
                    Gauges.RoundConfidence = WhatHasBeenDone.Confidence
                End SyncLock
                Return False ' No data to work with
            End If

            '--- Copy data into optimized structures

            If chunkChanged AndAlso Configuration.Level = Raid.RaidLevel.RAID1E Then
                ' A new chunk or offset puts different cells into mirror pairs, so earlier mirror
                ' counts are dropped. With the same layout the counts keep adding up across
                ' rounds.
                ResetUsageGrid()
            End If

            ' AddPair indexes RowCounters directly: all RowCount * DiskCount dictionaries must exist
            ' first.
            ResetCounters()

            ' The asserts check that both disks lie within 0 to DiskCount - 1 before they are used
            ' to index cells.
            For Each item As Segments.Segment In Segments.ByChunkSize(StripeSettings.ChunkSize)
                Trace.Assert(item.FromDisk >= 0, Text.aik(-1062940851))
                Trace.Assert(item.ToDisk >= 0, Text.aik(-1062940857))
                Trace.Assert(item.FromDisk < Configuration.DiskCount, Text.aik(-1062940815))
                Trace.Assert(item.ToDisk < Configuration.DiskCount, Text.aik(-1062940819))
                Dim fromDisk As Long = item.FromDisk
                Dim toDisk As Long = item.ToDisk
                ' \ binds tighter than Mod. BaseOffset 0, ChunkSize 128, RowCount 4, FromSector
                ' 1000 gives 1000 \ 128 = 7, and 7 Mod 4 = 3.
                Dim firstStripeWholeRowNo As Long = (item.FromSector - StripeSettings.BaseOffset) \ StripeSettings.ChunkSize Mod RowCount
                Dim lastStripeWholeRowNo As Long = (item.ToSector - StripeSettings.BaseOffset) \ StripeSettings.ChunkSize Mod RowCount
                ' A segment is counted only when it ends in its start row or the next one, with
                ' the last row wrapping into row 0. With RowCount 4, rows 1 to 2 count, 1 to 3 and
                ' 2 to 1 are skipped, 3 to 0 counts, and 3 to 2 is skipped.
                If firstStripeWholeRowNo <> RowCount - 1 Then
                    If lastStripeWholeRowNo < firstStripeWholeRowNo Then
                        Continue For
                    End If
                Else
                    ' firstStripeWholeRowNo = RowCount - 1
                    If Not (lastStripeWholeRowNo = 0 OrElse lastStripeWholeRowNo = RowCount - 1) Then
                        Continue For
                    End If
                End If
                ' For the last row, both allowed ends pass this test. For other rows it removes
                ' ends more than one row ahead.
                If lastStripeWholeRowNo <= firstStripeWholeRowNo + 1 Then
                    AddPair(fromDisk, firstStripeWholeRowNo, toDisk, lastStripeWholeRowNo)
                End If
            Next

            ' Written after counting and before the gauges, so the log shows the raw counts that
            ' BuildArray will use.
            DumpCounters()

            Gauges.LimitConfidence(Text.aik(-1062897595), Gauges.RecordsFound, 1, 1000)
            Gauges.LimitConfidence(Text.aik(-1062897551), Gauges.BoundariesFound, 1, 50)
            Gauges.LimitConfidence(Text.aik(-1062897555), Gauges.RoundsFinished, 1, 10)

            '--- Actually analyze
            If Configuration.Level = Raid.RaidLevel.RAID1E Then
                ' For RAID1E the counters are written a second time in the same round.
                DumpCounters()
            End If

            ' Gauges the strongest single link before the layout is built.
            ReportProgress()

            ' Nothing here means no layout could be chained from the counts.
            activeArray = BuildArray()

            If activeArray Is Nothing Then
                Gauges.LimitConfidence(Text.aik(-1062897639), 0, 1, 1)
            Else
                ' This is set before the parity or mirror analysis, so BuiltArray keeps this array
                ' even if that analysis later drops activeArray.
                Configuration.BuiltArray = activeArray
            End If

            ' Only RAID6 gets the per-row parity test, and only when a layout was built.
            If Configuration.Level = Raid.RaidLevel.RAID6 AndAlso activeArray IsNot Nothing Then
                AnalyzeParity()
            End If

            If Configuration.Level = Raid.RaidLevel.RAID1E AndAlso activeArray IsNot Nothing Then
                AnalyzeMirror()
            End If

            ' Checked again because either analysis may have set activeArray to Nothing.
            If activeArray IsNot Nothing Then
                activeArray.PrepareReading()
                activeArray.LogLayout()
            End If

            Journal.Write(Text.aik(-1062897653), Gauges.RoundConfidence, Now.Subtract(tStart).TotalMinutes, Gauges.RecordsFound, Gauges.BoundariesFound, Gauges.RoundsFinished)
            SyncLock WhatHasBeenDone
                Log.Write(Text.aik(-1062897464), Configuration.CurrentRound, Gauges.RoundConfidence, WhatHasBeenDone.RoundCounter)
            End SyncLock

            ' Any RoundConfidence of 1 or less reports failure.
            Return Gauges.RoundConfidence > 1
        Finally
            ' This runs even after the early no-data return, so every call counts as a finished
            ' round.
            SyncLock WhatHasBeenDone
                Rounds.MarkFinished(Configuration.CurrentRound)
                WhatHasBeenDone.RoundCounter += 1
                ' Progress is RoundCounter / 1000, so 250 rounds give 0.25.
                WhatHasBeenDone.TotalProgress = WhatHasBeenDone.RoundCounter / 1000
            End SyncLock
            Dim executionTimeMs As Long = Now.Subtract(tStart).TotalMilliseconds
            ' Logs the chunk size and offset in force when the round ended.
            Log.Write(Text.aik(-1062897525), StripeSettings.ChunkSize, StripeSettings.BaseOffset)
            Log.Write(RoundTimer.Summary())
            Journal.Write(RoundTimer.Summary())
        End Try
    End Function

    ''' <summary>
    ''' Reads RowCount consecutive chunks of disk id starting at currentOffset, one buffer per row.
    ''' With ChunkSize 128 the buffers hold 65536 bytes and start at sectors currentOffset, +128,
    ''' +256 and so on.
    ''' </summary>
    Private Sub ReadDiskRows(ByVal id As Integer)
        ' Drops the previous period's rows, so row k indexes chunk k of this period.
        rowBuffers(id).Clear()
        Dim current As Long = currentOffset
        For rowId As Integer = 0 To CInt(RowCount - 1)
            Dim sector(CInt(StripeSettings.ChunkSize * 512 - 1)) As Byte
            Configuration.Disks(id).ReadSectors(current, StripeSettings.ChunkSize, sector, True, 0UI)
            rowBuffers(id).Add(sector)
            current += StripeSettings.ChunkSize
        Next
    End Sub

    ''' <summary>
    ''' Tests one candidate on the current period by XOR-ing the chunk of every column in row
    ''' sector.Stripe except sector.Disk. With DiskCount 4 and Disk 2, that is columns 0, 1 and 3,
    ''' and Disk -1 XORs all columns. An all-zero result counts as a hit.
    ''' </summary>
    Private Sub CheckCandidate(ByVal sector As StripeCandidate)
        Dim tempbuf(CInt(StripeSettings.ChunkSize * 512 - 1)) As Byte ' Initializes to all zeros
        ' Stays True only while every other column's chunk is all zero.
        Dim isSame As Boolean = True
        For column As Integer = 0 To CInt(Configuration.DiskCount - 1)
            If column = sector.Disk Then Continue For
            SectorBuffers.XorInto(tempbuf, rowBuffers(column)(sector.Stripe))
            If Not SectorBuffers.IsZero(rowBuffers(column)(sector.Stripe)) Then
                isSame = False
            End If
        Next
        ' Rows where every other column passes SectorBuffers.IsZero are not counted at all.
        If Not isSame Then
            sector.Total += 1
            If SectorBuffers.IsZero(tempbuf) Then
                sector.Hits += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every row of activeArray must have exactly two columns where UsesCell is False. Each row gets
    ''' three candidates: either of those columns, or neither.
    ''' </summary>
    Private Sub AnalyzeParity()
        ' Rebuilt on every call, so the counts start fresh each round.
        candidates.Clear()
        For row As Integer = 0 To CInt(activeArray.Rows - 1)
            Dim candidateColumns As New List(Of Integer)(2)
            For column As Integer = 0 To CInt(Configuration.DiskCount - 1)
                ' Only the columns the layout does not use in this row can be left out.
                If activeArray.UsesCell(row, column) Then Continue For
                candidateColumns.Add(column)
            Next
            Trace.Assert(candidateColumns.Count = 2, Text.aik(-1062897493))
            candidates.Add(New List(Of StripeCandidate)(3))
            ' The order matters because ties in Score keep the first candidate:
            ' candidateColumns(1) beats candidateColumns(0), which beats -1.
            candidates(row).Add(New StripeCandidate With {.Stripe = row, .Disk = candidateColumns(1)})
            candidates(row).Add(New StripeCandidate With {.Stripe = row, .Disk = candidateColumns(0)})
            candidates(row).Add(New StripeCandidate With {.Stripe = row, .Disk = -1})
        Next

        ' Every period read in the round adds to the same candidates, so the scores cover the
        ' whole round.
        ReadRoundRows(Sub()
                          ' Analyze from the newly read data
                          For row As Integer = 0 To CInt(candidates.Count - 1)
                              For column As Integer = 0 To CInt(candidates(row).Count - 1)
                                  CheckCandidate(candidates(row)(column))
                              Next
                          Next
                      End Sub)

        '--- Print analysis results
        Dim ex As RaidException
        Try
            For i As Integer = 0 To CInt(activeArray.Rows - 1)
                ' Because this starts at 0 and the comparison is strict, a row whose candidates
                ' all score 0 keeps currentMaxSector at Nothing and is skipped.
                Dim currentMax As Double = 0
                Dim currentMaxSector As StripeCandidate = Nothing
                For Each sector As StripeCandidate In candidates(i)
                    Log.Write(Text.aik(-1062897499), sector.Stripe, sector.Disk, sector.Hits, sector.Total)
                    If sector.Score() > currentMax Then
                        currentMax = sector.Score()
                        currentMaxSector = sector
                    End If
                Next
                If currentMaxSector Is Nothing Then Continue For
                Log.Write(Text.aik(-1062897295), i, currentMaxSector.Disk, currentMax)

                ' A unit belongs to row i when its first cell divided by DiskCount gives i; with
                ' DiskCount 4, cell 9 is in row 2.
                For k As Integer = 0 To CInt(activeArray.Units.Count - 1)
                    Dim expectedL1Start As Integer = activeArray.Units(k).Cells(0)
                    Dim expectedRowNo As Integer = expectedL1Start \ Configuration.DiskCount
                    If i = expectedRowNo Then
                        ' Members must still be empty here, so each unit is filled only once.
                        Trace.Assert(activeArray.Units(k).Members.Count = 0, Text.aik(-1062897390))
                        For j As Integer = 0 To CInt(Configuration.DiskCount - 1)
                            ' If the winner is Disk -1, all DiskCount columns of the row are
                            ' added.
                            If j <> currentMaxSector.Disk Then
                                ' For example, DiskCount 4, row 2 and winner Disk 1 give members
                                ' 8, 10 and 11.
                                Dim item As Integer = j + i * Configuration.DiskCount
                                activeArray.Units(k).Members.Add(item)
                            End If
                        Next
                    End If
                Next
            Next
        Catch ex
            ' Any RaidException in the loop drops the whole layout instead of keeping a partly
            ' filled one.
            activeArray = Nothing
            Log.Write(Text.aik(-1062897396) + ex.Message)
            Gauges.LimitConfidence(Text.aik(-1062897357), 1, 1, 100)
        End Try
    End Sub

    ''' <summary>
    ''' Reads this round's sectors of every disk, one period of activeArray.Rows rows at a time into
    ''' rowBuffers, and runs analyze on each period.
    ''' </summary>
    Private Sub ReadRoundRows(ByVal analyze As Action)
        ' One empty list per disk, which ReadDiskRows fills.
        rowBuffers.Clear()
        For disk As Integer = 0 To CInt(Configuration.DiskCount - 1)
            rowBuffers.Add(New List(Of Byte()))
        Next
        ' Round r covers sectors r * SectorsPerRound up to, but not including, (r + 1) *
        ' SectorsPerRound. With 10000 sectors per round, round 2 runs from 20000 to 29999.
        Dim roundEnd As Long = (Configuration.CurrentRound + 1) * Configuration.SectorsPerRound
        Dim roundStart As Long = Configuration.CurrentRound * Configuration.SectorsPerRound
        Dim periodSectors As Long = activeArray.Rows * StripeSettings.ChunkSize
        currentOffset = roundStart + periodSectors
        ' This rounds to the first multiple of periodSectors above roundStart. Example: roundStart
        ' 1000, periodSectors 300 gives 1300 - 100 = 1200, and roundStart 900 also gives 1200.
        currentOffset -= currentOffset Mod periodSectors
        ' Only whole periods that end before roundEnd are read. With roundEnd 30000 and periods of
        ' 300, the period at 29700 would end at 30000 and is skipped.
        While currentOffset + periodSectors < roundEnd
            SyncLock WhatHasBeenDone
                ' Fraction of the round already passed: offset 25000 in a round starting at 20000
                ' with 10000 sectors gives 0.5.
                WhatHasBeenDone.ParityCalculations = (currentOffset - roundStart) / Configuration.SectorsPerRound
            End SyncLock
            ' Read data for all disks
            For i As Integer = 0 To CInt(Configuration.DiskCount - 1)
                ' All disks are read before analyze runs, because the checks compare chunks across
                ' disks.
                ReadDiskRows(i)
            Next
            analyze()
            currentOffset += periodSectors
        End While
    End Sub

    Private Sub ReportProgress()
        ' ChunkSize 128, RowCount 4, DiskCount 4 gives 65536 / 128 = 512, then / 4 * 4 = 512.
        ' The limit never drops below 100.
        Dim recommendedLimit As Long = Math.Max(Math.Ceiling((65536 / StripeSettings.ChunkSize) / RowCount * Configuration.DiskCount), 100)

        ' Largest count of any single cell-to-cell link; counts 3, 40 and 17 give 40.
        Dim analyzedToBlock As Long = 0
        For i As Integer = 0 To CInt(RowCounters.Count - 1)
            For Each analysisResult As Long In RowCounters(i).Values
                analyzedToBlock = Math.Max(analysisResult, analyzedToBlock)
            Next
        Next

        Gauges.LimitConfidence(Text.aik(-1062897374), analyzedToBlock, 1, recommendedLimit)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the last build or analysis failed.
    ''' </summary>
    Friend Function GetActiveArray() As IRaidArrayBase
        Return activeArray
    End Function

    ''' <summary>
    ''' Chains units from the counts. It starts at the strongest link found by the scan below, then
    ''' from each unit's cell follows its strongest outgoing link, skipping cells set aside as RAID5
    ''' parity, until the chain returns to the start. It returns Nothing when there is no start, a
    ''' link is missing, a cell repeats, or the chain length differs from the expected unit count.
    ''' </summary>
    Private Function BuildArray() As IRaidArrayBase
        If RowCounters.Count = 0 Then Return Nothing
        ' Expected units per period. With RowCount 4 and 5 disks this is 20 for RAID0, 16 for
        ' RAID5 and 12 for RAID6.
        Dim recoveredWebCapacity As Long = -1
        Dim numDisks As Long = Configuration.Disks.Length
        Dim numStripes As Long = RowCount
        Select Case Configuration.Level
            Case Raid.RaidLevel.RAID0, Raid.RaidLevel.RAID10
                recoveredWebCapacity = numStripes * numDisks
            Case Raid.RaidLevel.RAID1E
                recoveredWebCapacity = numStripes * numDisks
            Case Raid.RaidLevel.RAID5, Raid.RaidLevel.RAID5E
                recoveredWebCapacity = numStripes * (numDisks - 1) ' In RAID5, one disk is used for parity
            Case Raid.RaidLevel.RAID6
                recoveredWebCapacity = numStripes * (numDisks - 2)
            Case Else
                Throw New NotImplementedException
        End Select
        Log.Write(Text.aik(-1062897188), numStripes, recoveredWebCapacity)
        Dim webLayout As List(Of IRaidArray.Stripe) = New List(Of IRaidArray.Stripe)
        ' lastOffset holds the best count so far, and the strict comparison below keeps the first
        ' of equal counts.
        Dim lastDisk As Long = -1
        Dim lastOffset As Long = -1
        ' Scans the last Disks.Length cells and keeps only targets below Disks.Length. That is the
        ' final row wrapping into row 0 when Disks.Length equals DiskCount.
        For i As Integer = RowCounters.Count - Configuration.Disks.Length To CInt(RowCounters.Count - 1)
            For Each pair As KeyValuePair(Of Long, Long) In RowCounters(i)
                If pair.Key >= Configuration.Disks.Length Then
                    Continue For
                End If
                If pair.Value <= lastOffset Then Continue For
                lastOffset = pair.Value
                lastDisk = pair.Key
            Next
        Next
        ' No qualifying link was found in the scanned cells, so there is no start cell.
        If lastDisk < 0 Then Return Nothing
        Log.Write(Text.aik(-1062897156), lastDisk, lastOffset)
        Dim sparedPhysDisks As HashSet(Of Long) = New HashSet(Of Long)
        Dim sparedStripeUnits As HashSet(Of Long) = New HashSet(Of Long)
        If Configuration.Level = Raid.RaidLevel.RAID5 OrElse Configuration.Level = Raid.RaidLevel.RAID5E Then
            Dim maxOffset As Long = 0
            For Each sector As Dictionary(Of Long, Long) In RowCounters
                For Each offset As Long In sector.Values
                    maxOffset = Math.Max(maxOffset, offset)
                Next
            Next
            ' Half of the largest count anywhere, so 80 gives 40. Only cells whose strongest link
            ' stays below this can be set aside.
            Dim minRecommendation As Long = maxOffset \ 2
            Log.Write(Text.aik(-1062897251), minRecommendation)
            For i As Integer = 0 To CInt(numStripes - 1)
                SyncLock WhatHasBeenDone
                    ' Progress fraction: row i of 4 reports (i + 1) / 4.
                    WhatHasBeenDone.ParityCalculations = (i + 1) / numStripes
                End SyncLock
                ' In each row, the cell whose strongest outgoing count is lowest, and strictly
                ' below minRecommendation, is set aside. Ties keep the lower column, and a row
                ' with no such cell sets nothing aside.
                Dim currentPhysDisk As Integer = -1
                Dim currentMinOffset As Long = Long.MaxValue
                For j As Integer = CInt(i * numDisks) To CInt((i + 1) * numDisks - 1)
                    Dim currentDepth As Integer = 0
                    For Each offset As Long In RowCounters(j).Values
                        currentDepth = Math.Max(currentDepth, offset)
                    Next
                    If currentDepth < currentMinOffset AndAlso currentDepth < minRecommendation Then
                        currentPhysDisk = j
                        currentMinOffset = currentDepth
                    End If
                Next
                If currentPhysDisk < 0 Then Continue For
                sparedPhysDisks.Add(currentPhysDisk)
            Next
            Dim curIndex As Integer = 0
            For Each physDisk As Integer In sparedPhysDisks
                Dim stripeOfDisk As Integer = physDisk \ numDisks
                Dim subOfDisk As Integer = physDisk Mod numDisks
                Log.Write(Text.aik(-1062897280), curIndex, stripeOfDisk, subOfDisk)
                curIndex += 1
            Next
        End If
        ' The start cell is the first unit. sparedStripeUnits records every cell already placed in
        ' the chain.
        Dim webAtom As IRaidArray.Stripe = New IRaidArray.Stripe
        webAtom.Cells.Add(lastDisk)
        webLayout.Add(webAtom)
        sparedStripeUnits.Add(lastDisk)
        Log.Write(Text.aik(-1062897245) + webAtom.ToString)
        While True
            Dim currentL2StripeStart As Long = webLayout(webLayout.Count - 1).Cells(0)
            Dim nearestDisk As Long = -1
            Dim nearestOffset As Long = -1
            ' Takes the strongest outgoing link of the latest unit's cell. Set-aside cells are
            ' skipped, and equal counts keep the first one met.
            For Each pair As KeyValuePair(Of Long, Long) In RowCounters(CInt(currentL2StripeStart))
                If pair.Value <= nearestOffset Then Continue For
                If sparedPhysDisks.Contains(pair.Key) Then Continue For
                nearestOffset = pair.Value
                nearestDisk = pair.Key
            Next
            If nearestDisk < 0 Then
                Log.Write(Text.aik(-1062898093))
                Return Nothing ' No solution
            End If
            ' Returning to the start cell closes the chain.
            If nearestDisk = lastDisk Then
                ' Homogeneous loop, stop searching
                Log.Write(Text.aik(-1062898100))
                Exit While
            End If
            ' Reaching any other cell already in the chain means the links do not form a single
            ' loop.
            If sparedStripeUnits.Contains(nearestDisk) Then
                Log.Write(Text.aik(-1062898052) + CStr(nearestDisk))
                Return Nothing ' Requested remapping twice
            Else
                sparedStripeUnits.Add(nearestDisk)
            End If
            Dim nextAtom As IRaidArray.Stripe = New IRaidArray.Stripe
            nextAtom.Cells.Add(nearestDisk)
            webLayout.Add(nextAtom)
            Dim nearestRow As Integer = nearestDisk \ numDisks
            Dim nearestColumn As Integer = nearestDisk Mod numDisks
            Log.Write(Text.aik(-1062898072), nearestOffset, nearestRow, nearestColumn, nextAtom.ToString)
        End While
        ' For example, RAID5 with RowCount 4 and 5 disks needs exactly 16 units.
        If webLayout.Count <> recoveredWebCapacity Then
            Log.Write(Text.aik(-1062898162), webLayout.Count, recoveredWebCapacity)
            Return Nothing
        End If
        If Configuration.Level = Raid.RaidLevel.RAID5 OrElse Configuration.Level = Raid.RaidLevel.RAID5E Then
            ' Each unit's other columns in the same row become its members. Example: DiskCount 4 and
            ' unit 9 (row 2, column 1) give 8, 10 and 11.
            For disk As Integer = 0 To CInt(webLayout.Count - 1)
                Dim firstUnit As Long = webLayout(disk).Cells(0)
                Dim stripeRow As Long = firstUnit \ Configuration.DiskCount
                Dim stripeColumn As Long = firstUnit Mod Configuration.DiskCount
                For d2 As Integer = 0 To CInt(Configuration.DiskCount - 1)
                    If stripeColumn = d2 Then Continue For
                    Dim member As Long = d2 + stripeRow * Configuration.DiskCount
                    webLayout(disk).Members.Add(member)
                Next
            Next
        End If
        ' Each unit holds one cell; RAID5 units also carry the other cells of their row as
        ' members.
        Dim result As IRaidArray = New IRaidArray(StripeSettings.ChunkSize, numStripes, webLayout)
        result.AddOption(ArrayOption.RepeatsEveryPeriod)
        For id As Integer = 0 To CInt(Configuration.Disks.Length - 1)
            ' Every disk region starts at BaseOffset and runs SmallestDiskSize - BaseOffset.
            result.AddRegion(New DiskRegion(StripeSettings.BaseOffset, (Configuration.SmallestDiskSize - StripeSettings.BaseOffset), Configuration.Disks(id), String.Empty))
        Next
        result.SetName(Text.aik(-1062898122) + Configuration.Level.ToString() + Text.aik(-1062965858))
        Return result
    End Function

    ''' <summary>
    ''' RunRebuild calls this when a RAID1E round's chunk size or offset changes; otherwise the
    ''' counters keep adding up.
    ''' </summary>
    Friend Sub ResetUsageGrid()
        usageGrid.Clear()
        ' The grid is 2 * DiskCount by 2 * DiskCount, with fresh counters.
        For i As Integer = 0 To CInt(Configuration.DiskCount * 2 - 1)
            usageGrid.Add(New List(Of UsageCounter))
            For n As Integer = 0 To CInt(Configuration.DiskCount * 2 - 1)
                usageGrid(i).Add(New UsageCounter)
            Next
        Next
    End Sub

    ''' <summary>
    ''' RAID-1E: the units Units(2k) and Units(2k + 1) are a chunk and its copy. Each pair is
    ''' compared chunk by chunk in usageGrid (pairs of two all-zero chunks are skipped). When every
    ''' pair is reliable, the first copy keeps the second's cell as its one member and the second
    ''' copies leave Units; otherwise the array is dropped.
    ''' </summary>
    Private Sub AnalyzeMirror()
        ReadRoundRows(Sub()
                          ' Units are taken two at a time. With 5 units, k runs from 0 to 1 and
                          ' the last unit is not compared.
                          For k As Integer = 0 To activeArray.Units.Count \ 2 - 1
                              Dim first As Long = activeArray.Units(2 * k).Cells(0)
                              Dim second As Long = activeArray.Units(2 * k + 1).Cells(0)
                              ' The column picks the disk buffer and the row picks the chunk; with
                              ' DiskCount 4, cell 6 reads disk 2, row 1.
                              Dim firstChunk() As Byte = rowBuffers(CInt(ColumnOf(first)))(CInt(RowOf(first)))
                              Dim secondChunk() As Byte = rowBuffers(CInt(ColumnOf(second)))(CInt(RowOf(second)))
                              If SectorBuffers.IsZero(firstChunk) AndAlso SectorBuffers.IsZero(secondChunk) Then Continue For
                              Dim counter As UsageCounter = usageGrid(CInt(first))(CInt(second))
                              counter.Attempts += 1
                              If SectorBuffers.Compare(firstChunk, secondChunk, CULng(firstChunk.Length)) = 0 Then counter.Successes += 1
                          Next
                      End Sub)
        Dim kept As New List(Of IRaidArray.Stripe)
        For k As Integer = 0 To activeArray.Units.Count \ 2 - 1
            Dim first As IRaidArray.Stripe = activeArray.Units(2 * k)
            Dim second As IRaidArray.Stripe = activeArray.Units(2 * k + 1)
            ' This is the counter the reading pass filled, covering every period of this round and
            ' of earlier rounds with the same layout.
            Dim counter As UsageCounter = usageGrid(CInt(first.Cells(0)))(CInt(second.Cells(0)))
            Log.Write("Mirror {0} / {1}: {2} of {3}", first.Cells(0), second.Cells(0), counter.Successes, counter.Attempts)
            ' A single unreliable pair drops the whole array, and Units is left as built.
            If Not counter.IsReliable() Then
                activeArray = Nothing
                Gauges.LimitConfidence("Mirror", 0, 1, 1)
                Return
            End If
            first.Members.Add(second.Cells(0))
            kept.Add(first)
        Next
        ' Units now holds only the first copies, so its count halves.
        activeArray.Units.Clear()
        activeArray.Units.AddRange(kept)
    End Sub

End Module

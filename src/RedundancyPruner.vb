''' <summary>
''' Finds disks whose data duplicates another disk's data and drops them from Configuration. It
''' reads the same random sector position on every disk many times, counts how often each pair of
''' disks is byte-equal, and removes any disk that matches a later disk in more than 95% of samples.
''' TryPruneColumns runs the sampling and then compares against a copy of the old list to report
''' which disks were dropped. removedPairs keeps the name pairs from the latest run for
''' JoinRemovedPairs. While IsBusy is set, TryPruneColumns does nothing and returns False.
''' </summary>
Module RedundancyPruner

    Friend IsBusy As Boolean = False

    Private removedPairs As New List(Of String)
    Friend Function JoinRemovedPairs() As String
        Dim result As String = String.Empty
        For i As Integer = 0 To removedPairs.Count - 1
            ' Each pair is preceded by a separator, so the result is empty when no disk was
            ' removed.
            result &= Text.aik(-1062963647) & removedPairs(i)
        Next
        Return result
    End Function

    Private Sub FindRedundantColumns()
        removedPairs.Clear()
        Dim removedIndices As New List(Of Integer)()
        ' This is a 1x1 placeholder. The real size is set inside Try once DiskCount is read.
        Dim matchRates(,) As Double = New Double(0, 0) {}
        Dim equalCount As Integer
        SetProgress(0.0)
        ShowTaskbarProgress(Text.aik(-1062900079), True, False, Nothing)
        Try
            matchRates = New Double(Configuration.DiskCount - 1, Configuration.DiskCount - 1) {}
            Dim sampleCount As Integer = 0

            Dim position As Long
            Dim percent As Double
            Dim progress As Double

            Dim startDate As DateTime = Now
            ' Sampling stops at 10000 counted samples or 300 seconds, whichever comes first.
            While sampleCount < (10000S) And Now.Subtract(startDate).TotalSeconds < 300

                percent = sampleCount / (10000S)
                ' Progress is the larger of the sample fraction and the time fraction. For
                ' example, 2000 samples after 150 s gives max(0.2, 0.5) = 0.5.
                progress = Math.Max(percent, Now.Subtract(startDate).TotalSeconds / 300)
                SetProgress(progress)
                If IsProgressAborted() Then
                    Exit While
                End If
                Dim buckets(Configuration.DiskCount - 1) As BlockDevices.SectorBucket
                ' The position stays 1024 away from both ends of the smallest disk, so every disk
                ' can be read there.
                position = RandomNumbers.NextLong(1024L, Configuration.SmallestDiskSize - 1024L)
                equalCount = 0
                For column As Integer = 0 To Configuration.DiskCount - 1
                    If Not Configuration.Disks(column).ReadSector(position, buckets(column)) Then
                        ' A failed read on any disk abandons this position without counting it. If
                        ' every read fails, the loop runs until the 300-second limit.
                        Continue While
                    End If
                    ProcessEvents()
                    Dim isMatch As Boolean = SectorBuffers.IsZero(buckets(column).Data)
                    If isMatch Then
                        equalCount += 1
                    End If
                    ' A position where more than one column is all zero is discarded and not
                    ' counted.
                    If equalCount > 1 Then
                        Continue While
                    End If
                Next
                For first As Integer = 0 To Configuration.DiskCount - 1
                    For second As Integer = 0 To Configuration.DiskCount - 1
                        ' Only pairs with first < second are counted. Entries where row >= col
                        ' stay zero.
                        If first >= second Then
                            Continue For
                        End If
                        ' Only the first 512 bytes of each sector are compared.
                        Dim isEqual As Boolean = SectorBuffers.Compare(buckets(first).Data, buckets(second).Data, 512UL) = 0
                        If isEqual Then
                            matchRates(first, second) += 1.0
                        End If
                    Next
                Next
                sampleCount += 1
            End While
            Log.Write(Text.aik(-1062900039), sampleCount)
            ' Under 100 samples nothing is pruned. Finally still runs CloseProgress.
            If sampleCount < 100 Then
                Exit Sub
            End If
            Log.Write(Text.aik(-1062900064))
            For row As Integer = 0 To Configuration.DiskCount - 1
                Dim message As String = Text.aik(-1062966941) & CStr(row)
                For col As Integer = 0 To Configuration.DiskCount - 1
                    ' Dividing turns counts into fractions. For example, 9700 matches in 10000
                    ' samples gives 0.97.
                    matchRates(row, col) = matchRates(row, col) / sampleCount
                    message &= Text.aik(-1062963590) & matchRates(row, col).ToString(Text.aik(-1062972463))
                Next
                Log.Write(message)
            Next
            removedIndices = New List(Of Integer)()
            For row As Integer = 0 To Configuration.DiskCount - 1
                For col As Integer = 0 To Configuration.DiskCount - 1
                    ' The lower-indexed disk of a matching pair is the one dropped, and Exit For
                    ' adds each row at most once. With disks 0, 1 and 2 all identical, disks 0 and
                    ' 1 are removed and disk 2 is kept.
                    If matchRates(row, col) > 0.95 Then
                        removedPairs.Add(String.Format(Text.aik(-1062899889), Configuration.Disks(row).DisplayName, Configuration.Disks(col).DisplayName))
                        removedIndices.Add(row)
                        Log.Write(Text.aik(-1062899855), row, Configuration.Disks(row).DevicePath)
                        Exit For
                    End If
                Next
            Next
            Journal.Write(Text.aik(-1062899948), sampleCount, Now.Subtract(startDate).TotalMinutes, removedIndices.Count)
            Log.Write(Text.aik(-1062899773), sampleCount, Now.Subtract(startDate).TotalMilliseconds, removedIndices.Count)
            ' With nothing to remove, Disks and DiskCount are left as they were.
            If removedIndices.Count = 0 Then
                Log.Write(Text.aik(-1062899781))
                Return
            End If
            Dim keptArrays As New List(Of BlockDevices.IRaidArrayBase)
            ' Kept disks stay in their original order.
            For index As Integer = 0 To Configuration.DiskCount - 1
                If Not removedIndices.Contains(index) Then
                    keptArrays.Add(Configuration.Disks(index))
                End If
            Next
            ' Disks and DiskCount are replaced together so the count matches the kept list.
            Configuration.Disks = New BlockDevices.IRaidArrayBase(keptArrays.Count - 1) {}
            keptArrays.CopyTo(Configuration.Disks, 0)
            Configuration.DiskCount = keptArrays.Count
        Finally
            CloseProgress()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the disk count changed. If removed is given, it is cleared and filled with
    ''' the disks that are no longer in Disks, in their original order.
    ''' </summary>
    Friend Function TryPruneColumns(ByVal removed As List(Of BlockDevices.IRaidArrayBase)) As Boolean
        If IsBusy Then
            Return False
        End If
        Dim originalCount As Integer = Configuration.DiskCount
        ' Copied first because FindRedundantColumns replaces Disks. The copy is how removed disks
        ' are found afterwards.
        Dim originalArrays As New List(Of BlockDevices.IRaidArrayBase)(Configuration.Disks)
        Configuration.UpdateSizes()
        Configuration.ResetAnalysis()
        FindRedundantColumns()
        ' UpdateSizes runs again only when disks were actually dropped.
        If Configuration.DiskCount <> originalCount Then
            Configuration.UpdateSizes()
        End If
        If removed IsNot Nothing Then
            removed.Clear()
            For Each item As BlockDevices.IRaidArrayBase In originalArrays
                If Array.IndexOf(Configuration.Disks, item) < 0 Then
                    removed.Add(item)
                End If
            Next
        End If
        Return Configuration.DiskCount <> originalCount
    End Function

End Module

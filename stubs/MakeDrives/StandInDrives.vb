''' <summary>
''' Stand-in for the drives of a broken RAID array: writes the member disks of a striped volume
''' into a folder, as files that RAIDRECOVERY_DRIVES hands to the program as drives. The volume is
''' random bytes holding NTFS-like file records near its start ("FILE", the record number at
''' &amp;H2C), striped as RAID-0, 1+0, 1E, 5, 5E or 6 (Q in GF(2^8)).
''' Usage: MakeDrives folder level disks chunkKB [--size MB] [--records MB] [--prefix name]
'''        [--missing index] [--spare] [--volume path] [--seed n]
''' The spare is a blank drive named spare.img.
''' </summary>
Public Module StandInDrives

    Public Class Options
        Public Folder As String
        Public Level As String = "RAID5"
        Public Disks As Integer = 3
        Public ChunkKB As Integer = 64
        Public MemberMB As Integer = 16
        Public RecordMB As Integer = 8
        Public Prefix As String = "disk"
        Public Missing As Integer = -1
        Public Spare As Boolean = False
        Public VolumePath As String = Nothing
        Public Seed As Integer = 1
    End Class

    Public Function Main(ByVal args() As String) As Integer
        If args.Length < 4 Then
            Console.Error.WriteLine("MakeDrives folder RAID0|RAID10|RAID1E|RAID5|RAID5E|RAID6 disks chunkKB [--size MB] [--records MB] [--prefix name] [--missing index] [--spare] [--volume path] [--seed n]")
            Return 2
        End If
        Dim o As New Options With {.Folder = args(0), .Level = args(1).ToUpperInvariant(), .Disks = CInt(args(2)), .ChunkKB = CInt(args(3))}
        For i As Integer = 4 To args.Length - 1
            Select Case args(i)
                Case "--size" : i += 1 : o.MemberMB = CInt(args(i))
                Case "--records" : i += 1 : o.RecordMB = CInt(args(i))
                Case "--prefix" : i += 1 : o.Prefix = args(i)
                Case "--missing" : i += 1 : o.Missing = CInt(args(i))
                Case "--spare" : o.Spare = True
                Case "--volume" : i += 1 : o.VolumePath = args(i)
                Case "--seed" : i += 1 : o.Seed = CInt(args(i))
            End Select
        Next
        Dim volume() As Byte = Make(o)
        Console.WriteLine("{0}: {1} member disks of {2} MB, volume {3} bytes", o.Level, o.Disks, o.MemberMB, volume.Length)
        Return 0
    End Function

    ''' <summary>
    ''' Writes the members (and the spare and volume when asked) and returns the volume.
    ''' </summary>
    Public Function Make(ByVal o As Options) As Byte()
        Dim chunk As Integer = o.ChunkKB * 1024
        Dim member As Long = CLng(o.MemberMB) * 1024 * 1024
        Dim n As Integer = o.Disks
        ' Data chunks per row, and rows that hold data (RAID-5E keeps an eighth of each disk as spare).
        Dim dataPerRow As Integer
        Select Case o.Level
            Case "RAID0" : dataPerRow = n
            Case "RAID10" : dataPerRow = n \ 2
            Case "RAID1E"
                dataPerRow = n
            Case "RAID5", "RAID5E" : dataPerRow = n - 1
            Case "RAID6" : dataPerRow = n - 2
            Case Else : Throw New ArgumentException("Unknown level " & o.Level)
        End Select
        ' Whole periods of rows: n for the parity levels, 2 for the others.
        Dim period As Integer = If(o.Level.StartsWith("RAID5") OrElse o.Level = "RAID6", n, 2)
        Dim rows As Long = ((member \ chunk) \ period) * period
        If o.Level = "RAID5E" Then rows = (rows * 7 \ 8 \ n) * n
        Dim volumeChunks As Long = rows * dataPerRow
        If o.Level = "RAID1E" Then volumeChunks = rows * n \ 2
        Dim volume() As Byte = MakeVolume(volumeChunks * chunk, o.RecordMB, o.Seed)

        Dim disks(n - 1)() As Byte
        For d As Integer = 0 To n - 1
            disks(d) = New Byte(CInt(member - 1)) {}
        Next
        For k As Long = 0 To volumeChunks - 1
            Select Case o.Level
                Case "RAID0"
                    Place(volume, k, disks(CInt(k Mod n)), k \ n, chunk)
                Case "RAID10"
                    Dim pair As Integer = CInt(k Mod (n \ 2))
                    Place(volume, k, disks(2 * pair), k \ (n \ 2), chunk)
                    Place(volume, k, disks(2 * pair + 1), k \ (n \ 2), chunk)
                Case "RAID1E"
                    ' Adjacent copies: the chunk and its copy take the next two cells of the rows.
                    For copy As Long = 2 * k To 2 * k + 1
                        Place(volume, k, disks(CInt(copy Mod n)), copy \ n, chunk)
                    Next
                Case "RAID5", "RAID5E"
                    Dim row As Long = k \ (n - 1)
                    Dim parity As Integer = CInt((n - 1) - row Mod n)
                    Place(volume, k, disks(CInt((parity + 1 + k Mod (n - 1)) Mod n)), row, chunk)
                Case "RAID6"
                    Dim row As Long = k \ (n - 2)
                    Dim p As Integer = CInt((n - 1) - row Mod n)
                    Place(volume, k, disks(CInt((p + 2 + k Mod (n - 2)) Mod n)), row, chunk)
            End Select
        Next
        If o.Level.StartsWith("RAID5") OrElse o.Level = "RAID6" Then
            For row As Long = 0 To rows - 1
                Dim p As Integer = CInt((n - 1) - row Mod n)
                Dim data As New List(Of Integer)
                For i As Integer = 0 To dataPerRow - 1
                    data.Add(CInt((p + If(o.Level = "RAID6", 2, 1) + i) Mod n))
                Next
                For b As Long = row * chunk To (row + 1) * chunk - 1
                    Dim px As Byte = 0
                    Dim q As Byte = 0
                    For i As Integer = data.Count - 1 To 0 Step -1
                        px = px Xor disks(data(i))(CInt(b))
                        q = CByte(Times2(q) Xor disks(data(i))(CInt(b)))
                    Next
                    disks(p)(CInt(b)) = px
                    If o.Level = "RAID6" Then disks((p + 1) Mod n)(CInt(b)) = q
                Next
            Next
        End If

        IO.Directory.CreateDirectory(o.Folder)
        For d As Integer = 0 To n - 1
            If d = o.Missing Then Continue For
            IO.File.WriteAllBytes(IO.Path.Combine(o.Folder, o.Prefix & (d + 1) & ".img"), disks(d))
        Next
        ' The spare holds as much as all members together, so any result of the set fits on it.
        If o.Spare Then IO.File.WriteAllBytes(IO.Path.Combine(o.Folder, "spare.img"), New Byte(CInt(member * n - 1)) {})
        If o.VolumePath IsNot Nothing Then IO.File.WriteAllBytes(o.VolumePath, volume)
        Return volume
    End Function

    ''' <summary>
    ''' Random bytes; the first recordMB megabytes (from sector 66) are 1024-byte file records
    ''' numbered from 0.
    ''' </summary>
    Private Function MakeVolume(ByVal size As Long, ByVal recordMB As Integer, ByVal seed As Integer) As Byte()
        Dim random As New Random(seed)
        Dim volume(CInt(size - 1)) As Byte
        random.NextBytes(volume)
        Dim records As Integer = CInt(Math.Min(CLng(recordMB) * 1024, (size - 66 * 512) \ 1024))
        For r As Integer = 0 To records - 1
            Dim at As Integer = 66 * 512 + r * 1024
            System.Text.Encoding.ASCII.GetBytes("FILE0").CopyTo(volume, at)
            BitConverter.GetBytes(CUShort(&H30)).CopyTo(volume, at + 4)
            BitConverter.GetBytes(CUShort(3)).CopyTo(volume, at + 6)
            BitConverter.GetBytes(CUShort(&H38)).CopyTo(volume, at + &H14)
            BitConverter.GetBytes(1024).CopyTo(volume, at + &H1C)
            BitConverter.GetBytes(CUInt(r)).CopyTo(volume, at + &H2C)
        Next
        Return volume
    End Function

    Private Sub Place(ByVal volume() As Byte, ByVal k As Long, ByVal disk() As Byte, ByVal row As Long, ByVal chunk As Integer)
        Array.Copy(volume, k * chunk, disk, row * chunk, chunk)
    End Sub

    ''' <summary>
    ''' Multiplication by 2 in GF(2^8) with the polynomial &amp;H11D.
    ''' </summary>
    Private Function Times2(ByVal value As Byte) As Byte
        Return CByte(((CInt(value) << 1) Xor If(value >= &H80, &H11D, 0)) And &HFF)
    End Function

End Module

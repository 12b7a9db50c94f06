Imports System.Runtime.InteropServices

Friend Module BlockDevices

    ''' <summary>
    ''' A block device of 512-byte sectors.
    ''' </summary>
    Friend MustInherit Class IRaidArrayBase
        ''' <summary>
        ''' Size in sectors.
        ''' </summary>
        Friend Size As Long

        ''' <summary>
        ''' The name shown.
        ''' </summary>
        Friend DisplayName As String = String.Empty

        ''' <summary>
        ''' Path or device.
        ''' </summary>
        Friend DevicePath As String = String.Empty

        ''' <summary>
        ''' Reads count sectors into buffer at bufferOffset. False when any read failed; failed
        ''' sectors are zero-filled when fillOnError.
        ''' </summary>
        Friend MustOverride Function ReadSectors(ByVal sector As Long, ByVal count As Long, ByVal buffer() As Byte, ByVal fillOnError As Boolean, ByVal bufferOffset As Long) As Boolean

        ''' <summary>
        ''' Reads one sector into bucket.Data, creating the bucket when it is Nothing.
        ''' </summary>
        Friend Function ReadSector(ByVal sector As Long, ByRef bucket As SectorBucket) As Boolean
            If bucket Is Nothing Then bucket = New SectorBucket
            Return ReadSectors(sector, 1, bucket.Data, True, 0)
        End Function

        ''' <summary>
        ''' DisplayName with the characters that file names don't allow replaced.
        ''' </summary>
        Friend Function GetEscapedName() As String
            Dim name As String = DisplayName
            For Each c As Char In IO.Path.GetInvalidFileNameChars()
                name = name.Replace(c, "_"c)
            Next
            Return name
        End Function
    End Class

    ''' <summary>
    ''' One sector.
    ''' </summary>
    Friend NotInheritable Class SectorBucket
        Friend Data(511) As Byte
    End Class

End Module

Friend MustInherit Class gDiskBase
    Inherits BlockDevices.IRaidArrayBase
End Class

''' <summary>
''' A drive of the machine, read through a stream on its device (or on the file standing in for it).
''' </summary>
Friend Class gDisk
    Inherits gDiskBase

    Private Reader As IO.Stream

    Public Sub New(ByVal path As String, ByVal name As String)
        DevicePath = path
        DisplayName = name
        Reader = OpenStream(IO.FileAccess.Read)
        Size = DeviceLength(Reader) \ 512
    End Sub

    Friend Function GetInfoString() As String
        Return DisplayName & " - " & DevicePath
    End Function

    Friend Sub ReadSector512(ByVal sector As Long, ByVal h As gHDRLight)
        ReadSectors(sector, 1, h.Data, True, 0)
    End Sub

    Friend Overrides Function ReadSectors(ByVal sector As Long, ByVal count As Long, ByVal buffer() As Byte, ByVal fillOnError As Boolean, ByVal bufferOffset As Long) As Boolean
        Dim length As Integer = CInt(count * 512)
        Dim done As Integer = 0
        SyncLock Reader
            Try
                If sector >= 0 AndAlso sector + count <= Size Then
                    Reader.Position = sector * 512
                    Do While done < length
                        Dim n As Integer = Reader.Read(buffer, CInt(bufferOffset) + done, length - done)
                        If n <= 0 Then Exit Do
                        done += n
                    Loop
                End If
            Catch ex As IO.IOException
                Log.Write(ex)
            End Try
        End SyncLock
        If done < length AndAlso fillOnError Then Array.Clear(buffer, CInt(bufferOffset) + done, length - done)
        Return done = length
    End Function

    ''' <summary>
    ''' A stream on the device; Windows drives are opened through kernel32.
    ''' </summary>
    Friend Function OpenStream(ByVal access As IO.FileAccess) As IO.Stream
        If DevicePath.StartsWith("\\.\") Then
            Dim handle As Microsoft.Win32.SafeHandles.SafeFileHandle = CreateFile(DevicePath, If(access = IO.FileAccess.Read, GENERIC_READ, GENERIC_READ Or GENERIC_WRITE), FILE_SHARE_READ Or FILE_SHARE_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
            If handle.IsInvalid Then Throw New IO.IOException("Der Datenträger " & DevicePath & " kann nicht geöffnet werden.")
            Return New IO.FileStream(handle, access)
        End If
        Return New IO.FileStream(DevicePath, IO.FileMode.Open, access, IO.FileShare.ReadWrite)
    End Function

    Private Shared Function DeviceLength(ByVal stream As IO.Stream) As Long
        Dim file As IO.FileStream = TryCast(stream, IO.FileStream)
        If file IsNot Nothing AndAlso file.Name.StartsWith("\\.\") Then
            Dim length As Long = 0
            Dim returned As Integer = 0
            If DeviceIoControl(file.SafeFileHandle, IOCTL_DISK_GET_LENGTH_INFO, IntPtr.Zero, 0, length, 8, returned, IntPtr.Zero) Then Return length
            Return 0
        End If
        Return stream.Length
    End Function

    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const FILE_SHARE_READ As Integer = 1
    Private Const FILE_SHARE_WRITE As Integer = 2
    Private Const OPEN_EXISTING As Integer = 3
    Private Const IOCTL_DISK_GET_LENGTH_INFO As Integer = &H7405C

    <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function CreateFile(ByVal fileName As String, ByVal access As Integer, ByVal share As Integer, ByVal security As IntPtr, ByVal creation As Integer, ByVal flags As Integer, ByVal template As IntPtr) As Microsoft.Win32.SafeHandles.SafeFileHandle
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function DeviceIoControl(ByVal device As Microsoft.Win32.SafeHandles.SafeFileHandle, ByVal code As Integer, ByVal input As IntPtr, ByVal inputSize As Integer, ByRef output As Long, ByVal outputSize As Integer, ByRef returned As Integer, ByVal overlapped As IntPtr) As Boolean
    End Function
End Class

''' <summary>
''' A disk read from a file.
''' </summary>
Friend Class gDiskImage
    Inherits gDisk

    Public Sub New(ByVal path As String)
        MyBase.New(path, IO.Path.GetFileName(path))
        If Size = 0 Then Throw New IO.IOException("Die Datei ist kleiner als ein Sektor.")
    End Sub

    Friend Function GetFileName() As String
        Return DevicePath
    End Function
End Class

''' <summary>
''' An image the user opens: the file's bytes are the disk.
''' </summary>
Friend NotInheritable Class gImageFile
    Inherits gDiskImage

    Public Sub New(ByVal path As String)
        MyBase.New(path)
    End Sub
End Class

''' <summary>
''' Every sector is the Xor of the given disks' sectors: the one missing member of a RAID-5.
''' </summary>
Friend NotInheritable Class gVirtualDisk
    Inherits gDiskBase

    Private ReadOnly Members() As BlockDevices.IRaidArrayBase

    Public Sub New(ByVal disks() As BlockDevices.IRaidArrayBase)
        Members = CType(disks.Clone(), BlockDevices.IRaidArrayBase())
        Size = Members.Min(Function(d) d.Size)
        DisplayName = "Virtueller Datenträger"
        DevicePath = DisplayName
    End Sub

    Friend Overrides Function ReadSectors(ByVal sector As Long, ByVal count As Long, ByVal buffer() As Byte, ByVal fillOnError As Boolean, ByVal bufferOffset As Long) As Boolean
        Dim sum(CInt(count * 512 - 1)) As Byte
        Dim part(sum.Length - 1) As Byte
        Dim ok As Boolean = True
        For Each disk As BlockDevices.IRaidArrayBase In Members
            ok = disk.ReadSectors(sector, count, part, True, 0) And ok
            SectorBuffers.XorInto(sum, part)
        Next
        If ok OrElse fillOnError Then Array.Copy(sum, 0, buffer, bufferOffset, sum.Length)
        Return ok
    End Function
End Class

Friend Module DiskScan

    ''' <summary>
    ''' The drives of the machine, filled by ScanDisks.
    ''' </summary>
    Friend FoundDisks As New List(Of gDisk)

    ''' <summary>
    ''' Shows the progress and removes the drives from the list; opened images stay.
    ''' </summary>
    Friend Sub PrepareDiskScan(ByVal listView As ListView)
        ShowTaskbarProgress("Datenträger werden gesucht ...", False, False, gMainWnd)
        For i As Integer = listView.Items.Count - 1 To 0 Step -1
            If TypeOf listView.Items(i).Tag IsNot gImageFile Then listView.Items.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' The drives of the machine. Where RAIDRECOVERY_DRIVES names a folder, its files stand in
    ''' for them.
    ''' </summary>
    Friend Sub ScanDisks(ByVal refresh As Boolean)
        If Not refresh AndAlso FoundDisks.Count > 0 Then Return
        FoundDisks.Clear()
        Dim folder As String = Environment.GetEnvironmentVariable("RAIDRECOVERY_DRIVES")
        If Not String.IsNullOrEmpty(folder) AndAlso IO.Directory.Exists(folder) Then
            Dim files() As String = IO.Directory.GetFiles(folder)
            Array.Sort(files, StringComparer.Ordinal)
            For Each file As String In files
                AddDrive(file, IO.Path.GetFileName(file))
            Next
        ElseIf Environment.OSVersion.Platform = PlatformID.Win32NT Then
            For i As Integer = 0 To 31
                AddDrive("\\.\PhysicalDrive" & i, "PhysicalDrive" & i)
            Next
        End If
    End Sub

    Private Sub AddDrive(ByVal path As String, ByVal name As String)
        Try
            FoundDisks.Add(New gDisk(path, name))
        Catch ex As Exception
            Log.Write("Drive {0} not opened: {1}", path, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' An item with the disk as Tag and its name, capacity and free space (the space outside the
    ''' partitions of its MBR; the whole disk without one).
    ''' </summary>
    Friend Function CreateListViewItem(ByVal disk As gDisk, ByVal listView As ListView) As ListViewItem
        Dim item As New ListViewItem(disk.DisplayName)
        item.Tag = disk
        item.SubItems.Add(FormatSize(disk.Size * 512))
        item.SubItems.Add(FormatSize(FreeSectors(disk) * 512))
        Return item
    End Function

    Friend Function FreeSectors(ByVal disk As gDisk) As Long
        Dim mbr As New gHDRLight
        disk.ReadSector512(0, mbr)
        If mbr.Data(510) <> &H55 OrElse mbr.Data(511) <> &HAA Then Return disk.Size
        Dim used As Long = 0
        For entry As Integer = 0 To 3
            Dim at As Integer = 446 + entry * 16
            If mbr.Data(at + 4) <> 0 Then used += BitConverter.ToUInt32(mbr.Data, at + 12)
        Next
        Return Math.Max(0, disk.Size - used)
    End Function

    Friend Function FormatSize(ByVal bytes As Long) As String
        Dim units() As String = {"Bytes", "KB", "MB", "GB", "TB"}
        Dim value As Double = bytes
        Dim unit As Integer = 0
        Do While value >= 1024 AndAlso unit < units.Length - 1
            value /= 1024
            unit += 1
        Loop
        Return value.ToString(If(unit = 0, "0", "0.0")) & " " & units(unit)
    End Function

End Module

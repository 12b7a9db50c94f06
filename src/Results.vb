Friend Enum gImageType
    Raw
    Vhd
    Vhdx
End Enum

''' <summary>
''' What the results page does with a found array: the layout document, the instructions, images
''' and writing to a drive.
''' </summary>
Friend Module Results

    Friend XmlSettings As New Xml.XmlWriterSettings With {.Indent = True}

    ''' <summary>
    ''' The drive chosen by SelectTargetDrive.
    ''' </summary>
    Private TargetDrive As gDisk = Nothing

    ''' <summary>
    ''' Opens the document's root element with the program and its version.
    ''' </summary>
    Friend Sub WriteXmlHeader(ByVal writer As Xml.XmlWriter)
        writer.WriteStartElement("RaidRecovery")
        writer.WriteAttributeString("program", "RaidRecovery")
        writer.WriteAttributeString("version", GetAppVersion().ToString())
    End Sub

    ''' <summary>
    ''' Asks for a file name (in the layout's dialog) and writes the layout document there as the
    ''' import file.
    ''' </summary>
    Friend Function DoSaveAsImportFile(ByVal array As IRaidArray, ByVal owner As IWin32Window) As Boolean
        Dim dialog As SaveFileDialog = gMainWnd.SaveFileXml
        If dialog.ShowDialog(owner) <> DialogResult.OK Then Return False
        Try
            Using writer As Xml.XmlWriter = Xml.XmlWriter.Create(dialog.FileName, XmlSettings)
                writer.WriteStartDocument()
                WriteXmlHeader(writer)
                array.WriteXml(writer)
                writer.WriteEndDocument()
            End Using
            Return True
        Catch ex As Exception
            MessageBox.Show(owner, "Fehler beim Speichern: " & ex.Message, "RAID Recovery - Speichern", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Level, chunk size, drive order and offset of the found array, one per line.
    ''' </summary>
    Private Function LayoutFacts() As String
        Dim array As IRaidArray = WhatWasFound
        Dim columns As New List(Of Long)
        For Each unit As IRaidArray.Stripe In array.Units
            For Each cell As Long In unit.Cells.Concat(unit.Members)
                If Not columns.Contains(cell Mod array.Files.Count) Then columns.Add(cell Mod array.Files.Count)
            Next
        Next
        For column As Long = 0 To array.Files.Count - 1
            If Not columns.Contains(column) Then columns.Add(column)
        Next
        Dim facts As String = "RAID-Level: " & LevelName() & vbLf &
            "Blockgröße: " & (array.Chunk * 512 \ 1024) & " KB" & vbLf &
            "Versatz: " & array.Files(0).Start & " Sektoren (" & array.Files(0).Start * 512 & " Bytes)" & vbLf &
            "Reihenfolge der Datenträger:"
        For i As Integer = 0 To columns.Count - 1
            facts &= vbLf & "  " & (i + 1) & ". " & array.Files(CInt(columns(i))).Files(0).DisplayName
        Next
        Return facts
    End Function

    Private Function LevelName() As String
        Select Case Configuration.Level
            Case RaidLevel.RAID10
                Return "RAID-1+0"
            Case Else
                Return Configuration.Level.ToString().Replace("RAID", "RAID-")
        End Select
    End Function

    Friend Function GetInstrGeneral() As String
        Return "Das Layout des RAID-Verbunds wurde gefunden. Jedes Programm, das ein RAID aus seinen Datenträgern zusammensetzt, braucht diese Angaben:" & vbLf & vbLf & LayoutFacts()
    End Function

    Friend Function GetInstrFileScavenger() As String
        Return "File Scavenger: Als Datenträger ""RAID"" wählen, die Datenträger in dieser Reihenfolge hinzufügen und die Werte eintragen:" & vbLf & vbLf & LayoutFacts()
    End Function

    Friend Function GetInstrRStudio() As String
        Return "R-Studio: Ein virtuelles RAID anlegen, die Datenträger in dieser Reihenfolge hineinziehen und die Werte eintragen:" & vbLf & vbLf & LayoutFacts()
    End Function

    Friend Function GetInstrUfs() As String
        Return "UFS Explorer: Mit ""RAID erstellen"" die Datenträger in dieser Reihenfolge hinzufügen und die Werte eintragen:" & vbLf & vbLf & LayoutFacts()
    End Function

    Friend Function GetInstrZar8() As String
        Return "ZAR 8: Die Datenträger in dieser Reihenfolge als RAID auswählen und die Werte eintragen:" & vbLf & vbLf & LayoutFacts()
    End Function

    Friend Function GetInstrZar9() As String
        Return "ZAR 9: In der RAID-Konfiguration die Datenträger in dieser Reihenfolge anordnen und die Werte eintragen:" & vbLf & vbLf & LayoutFacts()
    End Function

    ''' <summary>
    ''' A short summary of the analysis.
    ''' </summary>
    Friend Function GetWhatHappenedString() As String
        Return vbLf & vbLf & "Analyse: " & Gauges.RecordsFound & " Dateieinträge und " & Gauges.BoundariesFound & " Blockgrenzen in " & Gauges.RoundsFinished & " Runden gefunden, Größe " & FormatSize(WhatWasFound.Size * 512) & "."
    End Function

    ''' <summary>
    ''' Asks for a file and writes the array there as an image of the given type.
    ''' </summary>
    Friend Function WriteImage(ByVal array As IRaidArray, ByVal type As gImageType) As Boolean
        Dim dialog As SaveFileDialog = gMainWnd.SaveImageDialog
        dialog.DefaultExt = {"img", "vhd", "vhdx"}(type)
        If dialog.ShowDialog(gMainWnd) <> DialogResult.OK Then Return False
        Return WriteImageFile(array, type, dialog.FileName)
    End Function

    ''' <summary>
    ''' Raw: the array's bytes. VHD: the bytes and a fixed-disk footer. VHDX: headers, region
    ''' tables, metadata and BAT, then the bytes as payload blocks.
    ''' </summary>
    Friend Function WriteImageFile(ByVal array As IRaidArray, ByVal type As gImageType, ByVal path As String) As Boolean
        Try
            Using stream As New IO.FileStream(path, IO.FileMode.Create)
                If type = gImageType.Vhdx Then Vhdx.WriteHeaders(stream, array.Size * 512)
                If Not CopyArray(array, stream, "Image wird geschrieben ...") Then Return False
                If type = gImageType.Vhd Then
                    Dim footer() As Byte = Vhd.Footer(array.Size * 512)
                    stream.Write(footer, 0, footer.Length)
                End If
                If type = gImageType.Vhdx Then stream.SetLength(stream.Length + (Vhdx.BlockSize - (array.Size * 512) Mod Vhdx.BlockSize) Mod Vhdx.BlockSize)
            End Using
            Return True
        Catch ex As Exception
            Log.Write(ex)
            MessageBox.Show(gMainWnd, "Das Image konnte nicht geschrieben werden: " & ex.Message, "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the array's sectors into the stream with progress; False when cancelled.
    ''' </summary>
    Private Function CopyArray(ByVal array As IRaidArray, ByVal stream As IO.Stream, ByVal text As String) As Boolean
        Const Batch As Long = 2048
        Dim buffer(CInt(Batch * 512 - 1)) As Byte
        ShowTaskbarProgress(text, True, True, gMainWnd)
        Try
            For sector As Long = 0 To array.Size - 1 Step Batch
                Dim count As Long = Math.Min(Batch, array.Size - sector)
                array.ReadSectors(sector, count, buffer, True, 0)
                stream.Write(buffer, 0, CInt(count * 512))
                SetProgress((sector + count) / array.Size)
                If IsProgressAborted() Then Return False
            Next
            Return True
        Finally
            CloseProgress()
        End Try
    End Function

    ''' <summary>
    ''' The scanned drives that are no member of the result.
    ''' </summary>
    Friend Function GetWritableDrives() As List(Of String)
        Dim members As List(Of String) = WhatWasFound.Files.Select(Function(r) r.Files(0).DevicePath).ToList()
        Return FoundDisks.Where(Function(d) Not members.Contains(d.DevicePath)).Select(Function(d) d.DisplayName).ToList()
    End Function

    ''' <summary>
    ''' False for a name that is no such drive, or a drive too small for the result.
    ''' </summary>
    Friend Function SelectTargetDrive(ByVal name As String) As Boolean
        TargetDrive = Nothing
        If Not GetWritableDrives().Contains(name) Then Return False
        Dim drive As gDisk = FoundDisks.First(Function(d) d.DisplayName = name)
        If drive.Size < WhatWasFound.Size Then Return False
        TargetDrive = drive
        Return True
    End Function

    ''' <summary>
    ''' Writes the result to the selected drive with progress; True when done.
    ''' </summary>
    Friend Function WriteResultToDrive() As Boolean
        Try
            Using stream As IO.Stream = TargetDrive.OpenStream(IO.FileAccess.Write)
                Return CopyArray(WhatWasFound, stream, "Daten werden auf " & TargetDrive.DisplayName & " geschrieben ...")
            End Using
        Catch ex As Exception
            Log.Write(ex)
            MessageBox.Show(gMainWnd, "Fehler beim Schreiben: " & ex.Message, "RAID Recovery - Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

End Module

''' <summary>
''' The footer of a fixed VHD (big-endian fields).
''' </summary>
Friend Module Vhd

    Friend Function Footer(ByVal size As Long) As Byte()
        Dim f(511) As Byte
        System.Text.Encoding.ASCII.GetBytes("conectix").CopyTo(f, 0)
        PutBigEndian(f, 8, 2, 4)
        PutBigEndian(f, 12, &H10000, 4)
        PutBigEndian(f, 16, -1, 8)
        PutBigEndian(f, 24, CLng((Now.ToUniversalTime() - New DateTime(2000, 1, 1)).TotalSeconds), 4)
        ' Creator "win ": readers take the size from the footer, not from the geometry.
        System.Text.Encoding.ASCII.GetBytes("win ").CopyTo(f, 28)
        PutBigEndian(f, 32, &H10000, 4)
        System.Text.Encoding.ASCII.GetBytes("Wi2k").CopyTo(f, 36)
        PutBigEndian(f, 40, size, 8)
        PutBigEndian(f, 48, size, 8)
        PutBigEndian(f, 56, Geometry(size \ 512), 4)
        PutBigEndian(f, 60, 2, 4)
        Guid.NewGuid().ToByteArray().CopyTo(f, 68)
        Dim sum As UInteger = 0
        For Each b As Byte In f
            sum += b
        Next
        PutBigEndian(f, 64, Not sum, 4)
        Return f
    End Function

    ''' <summary>
    ''' Cylinders, heads and sectors per track as the VHD format computes them.
    ''' </summary>
    Private Function Geometry(ByVal sectors As Long) As Long
        Dim total As Long = Math.Min(sectors, 65535L * 16 * 255)
        Dim perTrack, heads, cylinderTimesHeads As Long
        If total >= 65535L * 16 * 63 Then
            perTrack = 255
            heads = 16
            cylinderTimesHeads = total \ perTrack
        Else
            perTrack = 17
            cylinderTimesHeads = total \ perTrack
            heads = Math.Max(4, (cylinderTimesHeads + 1023) \ 1024)
            If cylinderTimesHeads >= heads * 1024 OrElse heads > 16 Then
                perTrack = 31
                heads = 16
                cylinderTimesHeads = total \ perTrack
            End If
            If cylinderTimesHeads >= heads * 1024 Then
                perTrack = 63
                heads = 16
                cylinderTimesHeads = total \ perTrack
            End If
        End If
        Return (cylinderTimesHeads \ heads) << 16 Or heads << 8 Or perTrack
    End Function

    Private Sub PutBigEndian(ByVal buffer() As Byte, ByVal at As Integer, ByVal value As Long, ByVal length As Integer)
        For i As Integer = length - 1 To 0 Step -1
            buffer(at + i) = CByte(value And &HFF)
            value >>= 8
        Next
    End Sub

End Module

''' <summary>
''' The VHDX structures before the payload: file identifier, two headers, two region tables, log,
''' metadata and BAT (little-endian fields, CRC-32C checksums).
''' </summary>
Friend Module Vhdx

    Friend Const BlockSize As Integer = 1024 * 1024
    Private Const MB As Integer = 1024 * 1024
    Private ReadOnly BatGuid As New Guid("2DC27766-F623-4200-9D64-115E9BFD4A08")
    Private ReadOnly MetadataGuid As New Guid("8B7CA206-4790-4B9A-B8FE-575F050F886E")

    ''' <summary>
    ''' Writes everything up to the first payload block; the stream is then positioned there.
    ''' </summary>
    Friend Sub WriteHeaders(ByVal stream As IO.Stream, ByVal size As Long)
        Dim blocks As Long = (size + BlockSize - 1) \ BlockSize
        Dim chunkRatio As Long = (1L << 23) * 512 \ BlockSize
        Dim entries As Long = blocks + (blocks - 1) \ chunkRatio
        Dim batLength As Integer = CInt((entries * 8 + MB - 1) \ MB) * MB
        Dim payload As Long = 3 * MB + batLength

        Dim identifier(65535) As Byte
        System.Text.Encoding.ASCII.GetBytes("vhdxfile").CopyTo(identifier, 0)
        System.Text.Encoding.Unicode.GetBytes("RaidRecovery").CopyTo(identifier, 8)
        WriteAt(stream, 0, identifier)

        For copy As Integer = 1 To 2
            Dim header(4095) As Byte
            System.Text.Encoding.ASCII.GetBytes("head").CopyTo(header, 0)
            Put(header, 8, copy, 8)
            Guid.NewGuid().ToByteArray().CopyTo(header, 16)
            Guid.NewGuid().ToByteArray().CopyTo(header, 32)
            Put(header, 66, 1, 2)
            Put(header, 68, MB, 4)
            Put(header, 72, MB, 8)
            WriteAt(stream, copy * 65536L, Checksummed(header))

            Dim regions(65535) As Byte
            System.Text.Encoding.ASCII.GetBytes("regi").CopyTo(regions, 0)
            Put(regions, 8, 2, 4)
            RegionEntry(regions, 16, BatGuid, 3 * MB, batLength)
            RegionEntry(regions, 48, MetadataGuid, 2 * MB, MB)
            WriteAt(stream, (copy + 2) * 65536L, Checksummed(regions))
        Next

        Dim metadata(MB - 1) As Byte
        System.Text.Encoding.ASCII.GetBytes("metadata").CopyTo(metadata, 0)
        Put(metadata, 10, 5, 2)
        ' Item, offset in the region, length, flags (2 virtual disk, 4 required), value.
        MetadataEntry(metadata, 0, "CAA16737-FA36-4D43-B3B6-33F0AA44E76B", 4, BlockSize, 8)
        MetadataEntry(metadata, 1, "2FA54224-CD1B-4876-B211-5DBED83BF4B8", 6, size, 8)
        MetadataEntry(metadata, 2, "BECA12AB-B2E6-4523-93EF-C309E000C746", 6, 0, 16)
        Guid.NewGuid().ToByteArray().CopyTo(metadata, 65536 + 2 * 256)
        MetadataEntry(metadata, 3, "8141BF1D-A96F-4709-BA47-F233A8FAAB5F", 6, 512, 4)
        MetadataEntry(metadata, 4, "CDA348C7-445D-4471-9CC9-E9885251C556", 6, 512, 4)
        WriteAt(stream, 2 * MB, metadata)

        Dim bat(batLength - 1) As Byte
        For block As Long = 0 To blocks - 1
            ' Payload block fully present (6) at its offset in MB.
            Put(bat, CInt((block + block \ chunkRatio) * 8), (payload + block * BlockSize) \ MB << 20 Or 6, 8)
        Next
        WriteAt(stream, 3 * MB, bat)
        stream.Position = payload
    End Sub

    Private Sub RegionEntry(ByVal table() As Byte, ByVal at As Integer, ByVal id As Guid, ByVal offset As Long, ByVal length As Integer)
        id.ToByteArray().CopyTo(table, at)
        Put(table, at + 16, offset, 8)
        Put(table, at + 24, length, 4)
        Put(table, at + 28, 1, 4)
    End Sub

    ''' <summary>
    ''' Entry index's value lies at 64 KB + index * 256 in the metadata region.
    ''' </summary>
    Private Sub MetadataEntry(ByVal table() As Byte, ByVal index As Integer, ByVal id As String, ByVal flags As Integer, ByVal value As Long, ByVal length As Integer)
        Dim at As Integer = 32 + index * 32
        Dim valueAt As Integer = 65536 + index * 256
        Call New Guid(id).ToByteArray().CopyTo(table, at)
        Put(table, at + 16, valueAt, 4)
        Put(table, at + 20, length, 4)
        Put(table, at + 24, flags, 4)
        Put(table, valueAt, value, Math.Min(length, 8))
    End Sub

    Private Function Checksummed(ByVal block() As Byte) As Byte()
        Put(block, 4, Crc32Utility.ComputeCrc32(block), 4)
        Return block
    End Function

    Private Sub Put(ByVal buffer() As Byte, ByVal at As Integer, ByVal value As Long, ByVal length As Integer)
        Array.Copy(BitConverter.GetBytes(value), 0, buffer, at, length)
    End Sub

    Private Sub WriteAt(ByVal stream As IO.Stream, ByVal position As Long, ByVal data() As Byte)
        stream.Position = position
        stream.Write(data, 0, data.Length)
    End Sub

End Module

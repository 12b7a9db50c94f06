''' <summary>
''' Options recorded on a found array.
''' </summary>
Friend Enum ArrayOption
    ''' <summary>
    ''' The layout repeats after each period of Rows rows.
    ''' </summary>
    RepeatsEveryPeriod
End Enum

''' <summary>
''' A folder of disks.
''' </summary>
Friend Class gFolder
    Friend Files As New List(Of BlockDevices.IRaidArrayBase)
End Class

''' <summary>
''' The part of a member disk that holds the array: length sectors from start.
''' </summary>
Friend NotInheritable Class DiskRegion
    Inherits gFolder

    Friend Start As Long
    Friend Length As Long
    Friend Name As String

    Public Sub New(ByVal start As Long, ByVal length As Long, ByVal disk As BlockDevices.IRaidArrayBase, ByVal name As String)
        Me.Start = start
        Me.Length = length
        Me.Name = name
        Files.Add(disk)
    End Sub
End Class

''' <summary>
''' A found layout, read as one disk. Its units follow each other in the array; a unit is a chunk
''' at a cell (row * columns + column) of the period of Rows rows.
''' </summary>
Friend NotInheritable Class IRaidArray
    Inherits BlockDevices.IRaidArrayBase

    Friend NotInheritable Class Stripe
        ''' <summary>
        ''' The cells the unit uses; Cells(0) holds its data.
        ''' </summary>
        Friend Cells As New List(Of Long)

        ''' <summary>
        ''' The member cells it is rebuilt from when its own read fails.
        ''' </summary>
        Friend Members As New List(Of Long)

        Public Overrides Function ToString() As String
            Return "[" & String.Join(",", Cells) & "] <- [" & String.Join(",", Members) & "]"
        End Function
    End Class

    ''' <summary>
    ''' Chunk size in sectors.
    ''' </summary>
    Friend ReadOnly Chunk As Long
    Friend ReadOnly Rows As Long
    Friend ReadOnly Units As List(Of Stripe)
    Friend Files As New List(Of DiskRegion)
    Friend Options As New List(Of ArrayOption)

    Public Sub New(ByVal chunk As Long, ByVal rows As Long, ByVal stripes As List(Of Stripe))
        Me.Chunk = chunk
        Me.Rows = rows
        Units = stripes
    End Sub

    ''' <summary>
    ''' True when a unit uses the cell.
    ''' </summary>
    Friend Function UsesCell(ByVal row As Long, ByVal column As Long) As Boolean
        Dim cell As Long = row * Configuration.DiskCount + column
        Return Units.Any(Function(s) s.Cells.Contains(cell))
    End Function

    Friend Sub AddRegion(ByVal region As DiskRegion)
        Files.Add(region)
    End Sub

    Friend Sub AddOption(ByVal [option] As ArrayOption)
        Options.Add([option])
    End Sub

    Friend Sub SetName(ByVal name As String)
        DisplayName = name
    End Sub

    ''' <summary>
    ''' Prepares reading: the size is the whole periods in the shortest region.
    ''' </summary>
    Friend Sub PrepareReading()
        Dim shortest As Long = Files.Min(Function(r) r.Length)
        Size = (shortest \ (Rows * Chunk)) * Units.Count * Chunk
    End Sub

    ''' <summary>
    ''' Writes the layout to the log.
    ''' </summary>
    Friend Sub LogLayout()
        Log.Write("Layout {0}: chunk {1}, rows {2}, size {3}", DisplayName, Chunk, Rows, Size)
        For Each region As DiskRegion In Files
            Log.Write("  member {0} from {1}, {2} sectors", region.Files(0).DisplayName, region.Start, region.Length)
        Next
        For Each unit As Stripe In Units
            Log.Write("  unit {0}", unit)
        Next
    End Sub

    Friend Overrides Function ReadSectors(ByVal sector As Long, ByVal count As Long, ByVal buffer() As Byte, ByVal fillOnError As Boolean, ByVal bufferOffset As Long) As Boolean
        Dim ok As Boolean = True
        Do While count > 0
            Dim k As Long = sector \ Chunk
            Dim within As Long = sector Mod Chunk
            Dim n As Long = Math.Min(count, Chunk - within)
            Dim unit As Stripe = Units(CInt(k Mod Units.Count))
            Dim period As Long = k \ Units.Count
            If Not ReadCell(unit.Cells(0), period, within, n, buffer, bufferOffset) Then
                ok = ReadFromMembers(unit, period, within, n, buffer, bufferOffset, fillOnError) And ok
            End If
            sector += n
            count -= n
            bufferOffset += n * 512
        Loop
        Return ok
    End Function

    Private Function ReadCell(ByVal cell As Long, ByVal period As Long, ByVal within As Long, ByVal count As Long, ByVal buffer() As Byte, ByVal bufferOffset As Long) As Boolean
        Dim region As DiskRegion = Files(CInt(cell Mod Files.Count))
        Dim row As Long = cell \ Files.Count
        Return region.Files(0).ReadSectors(region.Start + (period * Rows + row) * Chunk + within, count, buffer, False, bufferOffset)
    End Function

    ''' <summary>
    ''' One member is the mirror copy; several are Xor-ed.
    ''' </summary>
    Private Function ReadFromMembers(ByVal unit As Stripe, ByVal period As Long, ByVal within As Long, ByVal count As Long, ByVal buffer() As Byte, ByVal bufferOffset As Long, ByVal fillOnError As Boolean) As Boolean
        Dim sum(CInt(count * 512 - 1)) As Byte
        Dim part(sum.Length - 1) As Byte
        Dim ok As Boolean = unit.Members.Count > 0
        For Each member As Long In unit.Members
            If member = unit.Cells(0) Then Continue For
            ok = ok AndAlso ReadCell(member, period, within, count, part, 0)
            SectorBuffers.XorInto(sum, part)
        Next
        If ok Then
            Array.Copy(sum, 0, buffer, bufferOffset, sum.Length)
        ElseIf fillOnError Then
            Array.Clear(buffer, CInt(bufferOffset), sum.Length)
        End If
        Return ok
    End Function

    ''' <summary>
    ''' The layout document: level, chunk size, offset, rows, the members in order and the units.
    ''' </summary>
    Friend Sub WriteXml(ByVal writer As Xml.XmlWriter)
        writer.WriteStartElement("Layout")
        writer.WriteAttributeString("level", Configuration.Level.ToString())
        writer.WriteAttributeString("chunkSectors", Chunk.ToString())
        writer.WriteAttributeString("offset", Files(0).Start.ToString())
        writer.WriteAttributeString("rows", Rows.ToString())
        writer.WriteAttributeString("sectors", Size.ToString())
        If Options.Contains(ArrayOption.RepeatsEveryPeriod) Then writer.WriteAttributeString("repeatsEveryRows", Rows.ToString())
        For column As Integer = 0 To Files.Count - 1
            writer.WriteStartElement("Member")
            writer.WriteAttributeString("column", column.ToString())
            writer.WriteAttributeString("name", Files(column).Files(0).DisplayName)
            writer.WriteAttributeString("path", Files(column).Files(0).DevicePath)
            writer.WriteAttributeString("start", Files(column).Start.ToString())
            writer.WriteAttributeString("length", Files(column).Length.ToString())
            writer.WriteEndElement()
        Next
        For Each unit As Stripe In Units
            writer.WriteStartElement("Unit")
            writer.WriteAttributeString("cell", unit.Cells(0).ToString())
            writer.WriteAttributeString("members", String.Join(" ", unit.Members))
            writer.WriteEndElement()
        Next
        writer.WriteEndElement()
    End Sub

End Class

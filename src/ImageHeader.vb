''' <summary>
''' Holds an image header's label, version, header size, attribute byte, sections and data blocks,
''' each read and written through a Get/Set pair with no checks. The array getters return the stored
''' arrays themselves, so a caller's edits change this header's contents.
''' </summary>
Friend NotInheritable Class ImageHeader

    Private sections() As Section

    Private headerSize As Integer
    Private label As String
    Private version As Integer
    Private entries() As DataBlock
    Private attributes As Byte
    Public Function GetEntries() As DataBlock()
        Return entries
    End Function
    Public Sub SetEntries(ByVal value As DataBlock())
        entries = value
    End Sub
    Public Function GetSections() As Section()
        Return sections
    End Function
    Public Sub SetSections(ByVal value As Section())
        sections = value
    End Sub
    Public Function GetLabel() As String
        Return label
    End Function
    Public Sub SetLabel(ByVal value As String)
        label = value
    End Sub
    Public Function GetVersion() As Integer
        Return version
    End Function
    Public Sub SetVersion(ByVal value As Integer)
        version = value
    End Sub
    Public Function GetHeaderSize() As Integer
        Return headerSize
    End Function
    Public Sub SetHeaderSize(ByVal value As Integer)
        headerSize = value
    End Sub
    Public Function GetAttributes() As Byte
        Return attributes
    End Function
    Public Sub SetAttributes(ByVal value As Byte)
        attributes = value
    End Sub
    Public Function IsReadOnly() As Boolean
        ' Only the attribute bit with value 2 decides the result: attributes 3 gives True and 1
        ' gives False.
        Return Me.GetAttributes And 2
    End Function
End Class

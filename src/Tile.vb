''' <summary>
''' An entry with type code 4 that holds a width and a height, set and read through plain accessors
''' with no checks on the values.
''' </summary>
Friend NotInheritable Class Tile
    Inherits EntryBase

    Private tileWidth As Integer

    Private tileHeight As Integer

    Public Function GetWidth() As Integer
        Return tileWidth
    End Function

    Public Sub SetWidth(ByVal value As Integer)
        tileWidth = value
    End Sub

    Public Function GetHeight() As Integer
        Return tileHeight
    End Function

    Public Sub SetHeight(ByVal value As Integer)
        tileHeight = value
    End Sub

    Public Overrides Function TypeCode() As Byte
        Return 4
    End Function
End Class

''' <summary>
''' Holds a System.Array as a [Variant] with type tag 17. GetValue and SetValue go through GetArray
''' and SetArray. Clone and CopyFrom carry over the array reference and pass the duj value into duk.
''' </summary>
Friend NotInheritable Class ArrayVariant
    Inherits [Variant]
    Private items As System.Array
    Public Function GetArray() As System.Array
        Return items
    End Function
    Public Sub SetArray(ByVal value As System.Array)
        items = value
    End Sub
    Public Overrides Function GetValue() As Object
        Return GetArray()
    End Function
    Public Overrides Sub SetValue(ByVal value As Object)
        SetArray(CType(value, System.Array))
    End Sub
    Public Overrides Function Clone() As [Variant]
        Dim copy As New ArrayVariant
        ' SetArray only stores the reference, so the clone shares the same array object and
        ' element changes show in both.
        copy.SetArray(items)
        copy.duk(duj())
        Return copy
    End Function
    Public Overrides Function GetTypeTag() As Integer
        Return 17
    End Function
    Public Overrides Function CopyFrom(ByVal source As [Variant]) As [Variant]
        ' This runs before the tag check, so it has already taken effect when an unknown tag then
        ' throws.
        duk(source.duj())
        Select Case source.GetTypeTag()
            Case 17
                SetArray(CType(source, ArrayVariant).GetArray())
            Case 14
                SetArray(CType(source, ArrayHolder).zo())
            Case Else
                Throw New ArgumentOutOfRangeException()
        End Select
        Return Me
    End Function
End Class

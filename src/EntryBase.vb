''' <summary>
''' Base for entries that each report a one-byte type code.
''' </summary>
Friend MustInherit Class EntryBase
    Public MustOverride Function TypeCode() As Byte
End Class

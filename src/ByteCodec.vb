''' <summary>
''' Helpers for packed records. Descriptor parses five separated fields and writes them back with
''' the same separator. SelectByte picks a low byte from a Descriptor, Extent holds a start and a
''' length, and MaskHighByte keeps a value's top byte.
''' </summary>
Friend Module ByteCodec

    Friend NotInheritable Class Descriptor
        Friend Ordinal As Integer

        Friend Width As Integer

        Friend Signature As ULong

        Friend Kind As Integer

        Friend Enabled As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The fields come in the order ordinal, width, signature, kind, enabled. Any nonzero
        ''' number enables, and a string with fewer than five parts makes the indexing throw.
        ''' </summary>
        Public Sub New(ByVal extractStrFromFile As String)
            Dim values() As String = Split(extractStrFromFile, Text.aik(-1062963590))
            Ordinal = CInt(values(0))
            Width = CInt(values(1))
            Signature = CULng(values(2))
            Kind = CInt(values(3))
            Enabled = CDbl(values(4)) <> 0
        End Sub

        Public Overrides Function ToString() As String
            Return Ordinal & Text.aik(-1062963590) & Width & Text.aik(-1062963590) & Signature & Text.aik(-1062963590) & Kind & Text.aik(-1062963590) & IIf(Enabled, Text.aik(-1062974525), Text.aik(-1062975241)).ToString
        End Function
    End Class

    ''' <summary>
    ''' Categories 190, 194 and 231 with Kind 0 set ok and give Signature's low byte. Every other
    ''' case clears ok and gives Ordinal's low byte, so Ordinal 300 gives 44.
    ''' </summary>
    Friend Function SelectByte(ByVal category As Byte, ByVal shift As Descriptor, ByRef ok As Boolean) As Byte
        Dim cat As Byte = category
        Select Case cat
            Case 190, 194, 231
                If shift.Kind = 0 Then
                    ok = True
                    Return shift.Signature And 255
                End If
        End Select
        ok = False
        Return shift.Ordinal And 255
    End Function
End Module

Friend NotInheritable Class Extent
    Friend Start As Long
    Friend Length As Long
    Public Sub New(ByVal offset As Long, ByVal size As Long)
        Start = offset
        Length = size
    End Sub
    ''' <summary>
    ''' Only an exact match of both start and length counts.
    ''' </summary>
    Friend Function Covers(ByVal offset As Long, ByVal size As Long) As Boolean
        Return Start = offset And size = Length
    End Function
    ''' <summary>
    ''' This is the last position inside the range: Start 10 with Length 4 gives 13.
    ''' </summary>
    Friend Function [End]() As Long
        Return Start + Length - 1
    End Function
End Class

Friend Module AddressMasks

    ''' <summary>
    ''' For example, &amp;H12345678 gives &amp;H12000000.
    ''' </summary>
    Public Function MaskHighByte(ByVal value As Integer) As Integer
        Return value And &HFF000000
    End Function

End Module

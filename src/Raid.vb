Friend Module Raid

    Friend Enum RaidLevel
        RAID0
        RAID10
        RAID1E
        RAID5
        RAID5E
        RAID6
    End Enum

    ''' <summary>
    ''' The progress dialog that is open, registered by its Load handler.
    ''' </summary>
    Friend OpenProgressDialog As ProgressDialog = Nothing

    Friend Sub RegisterProgressDialog(ByVal dialog As ProgressDialog)
        OpenProgressDialog = dialog
    End Sub

End Module

''' <summary>
''' Sector buffer helpers.
''' </summary>
Friend Module SectorBuffers

    ''' <summary>
    ''' True when every byte is 0.
    ''' </summary>
    Friend Function IsZero(ByVal buffer() As Byte) As Boolean
        For i As Integer = 0 To buffer.Length - 1
            If buffer(i) <> 0 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' destination Xor= source.
    ''' </summary>
    Friend Sub XorInto(ByVal destination() As Byte, ByVal source() As Byte)
        For i As Integer = 0 To destination.Length - 1
            destination(i) = destination(i) Xor source(i)
        Next
    End Sub

    ''' <summary>
    ''' Compares count bytes; 0 when they are equal, else the difference of the first that is not.
    ''' </summary>
    Friend Function Compare(ByVal first() As Byte, ByVal second() As Byte, ByVal count As ULong) As Integer
        For i As Integer = 0 To CInt(count) - 1
            If first(i) <> second(i) Then Return CInt(first(i)) - CInt(second(i))
        Next
        Return 0
    End Function

End Module

Friend Module RandomNumbers

    Private ReadOnly Generator As New Random()

    ''' <summary>
    ''' A random Long in [minimum, maximum).
    ''' </summary>
    Friend Function NextLong(ByVal minimum As Long, ByVal maximum As Long) As Long
        SyncLock Generator
            Return minimum + CLng(Math.Floor(Generator.NextDouble() * (maximum - minimum)))
        End SyncLock
    End Function

End Module

''' <summary>
''' One sector of 512 bytes.
''' </summary>
Friend NotInheritable Class gHDRLight
    Friend Data(511) As Byte
End Class

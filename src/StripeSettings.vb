Friend Module StripeSettings

    Friend ChunkSize As Long

    ''' <summary>
    ''' Counted in 512-byte units, since reads allocate ChunkSize * 512 bytes.
    ''' </summary>
    Friend BaseOffset As Long

    Friend Revision As Integer = 0

    ''' <summary>
    ''' The chunk size and offset the pairing phase chose; 0, 0 when it found none.
    ''' </summary>
    Friend Sub GetChosen(ByRef chunk As Long, ByRef offset As Long)
        chunk = Segments.FoundChunkSize
        offset = Segments.FoundOffset
    End Sub

End Module

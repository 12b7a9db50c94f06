Friend Module StripeSettings

    Friend ChunkSize As Long

    ''' <summary>
    ''' Counted in 512-byte units, since reads allocate ChunkSize * 512 bytes.
    ''' </summary>
    Friend BaseOffset As Long

    Friend Revision As Integer = 0

End Module

' Computes a 32-bit CRC of a byte array with a table-driven algorithm that shifts right, built on
' HashAlgorithm. ComputeCrc32 creates a hasher for a given polynomial, runs ComputeHash (which
' calls HashCore and then HashFinal), and reads the four result bytes back as a UInt32. Initialize
' resets the running CRC to all ones and rebuilds the 256-entry table from the polynomial.
' HashFinal returns the complement of the register.
Imports System.Security.Cryptography

Friend Module Crc32Utility
    Friend Function ComputeCrc32(ByVal data() As Byte) As UInt32
        Dim hash As New Crc32Algorithm(-2097792136)
        Dim buffer() As Byte = hash.ComputeHash(data)
        ' BitConverter.GetBytes in HashFinal and ToUInt32 here use the same machine byte order, so
        ' the bits of the complemented register come back unchanged.
        Return BitConverter.ToUInt32(buffer, 0)
    End Function

    Friend Class Crc32Algorithm
        Inherits HashAlgorithm

        ' Fields
        Private lookupTable() As Integer
        Private currentCrc As Integer = -1
        Private polynomialValue As Integer

        ' Methods
        Public Sub New()
            HashSizeValue = 32
            polynomialValue = &HEDB88320
            Initialize()
        End Sub

        Public Sub New(ByVal polynomial As Integer)
            HashSizeValue = 32
            polynomialValue = polynomial
            Initialize()
        End Sub

        Protected Overrides Sub HashCore(ByVal input() As Byte, ByVal offset As Integer, ByVal length As Integer)
            For i As Integer = 0 To CInt(length - 1)
                ' The table index is the low byte of the register XORed with the next input byte.
                Dim index As Integer = ((CInt(currentCrc) And 255) Xor input(offset + i))
                ' This shifts right by 8 through an exact division, because the low byte is
                ' cleared first. The mask with &HFFFFFF then clears the top byte, so a negative
                ' register does not spread its sign bit.
                currentCrc = ((currentCrc And &HFFFFFF00) \ CLng(&H100)) And &HFFFFFF
                currentCrc = (currentCrc Xor lookupTable(index))
            Next
        End Sub

        Protected Overrides Function HashFinal() As Byte()
            Return BitConverter.GetBytes(Not currentCrc)
        End Function

        Public Overrides Sub Initialize()
            currentCrc = -1
            lookupTable = BuildTable(polynomialValue)
        End Sub

        Private Shared Function BuildTable(ByVal polynomial As Integer) As Integer()
            Dim table() As Integer = New Integer(&HFF) {}
            For i As Integer = 0 To 255
                Dim value As Integer = i
                For bit As Integer = 0 To 7
                    If (value And 1) = 1 Then
                        ' The value is widened to Long and masked with &HFFFFFFFE, which gives its
                        ' unsigned form with bit 0 cleared, so halving it is a logical shift. For
                        ' example, -1 becomes &HFFFFFFFE, and halving gives &H7FFFFFFF.
                        value = (Convert.ToInt32(((value And &HFFFFFFFEL) \ CLng(&H2))) And &H7FFFFFFF)
                        value = (value Xor polynomial)
                    Else
                        value = (Convert.ToInt32(((value And &HFFFFFFFEL) \ CLng(&H2))) And &H7FFFFFFF)
                    End If
                Next
                table(i) = value
            Next
            Return table
        End Function

    End Class
End Module

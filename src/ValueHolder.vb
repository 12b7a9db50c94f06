''' <summary>
''' Stores two signed and four unsigned 32-bit values, each with its own getter and setter, with no
''' validation or links between fields, so each field starts at zero and returns whatever was last
''' set.
''' </summary>
Friend NotInheritable Class ValueHolder

    ''' <summary>
    ''' The signed fields accept negative values, and each reads back as 0 until its setter runs.
    ''' </summary>
    Private firstInt As Integer
    Private secondInt As Integer
    ''' <summary>
    ''' The unsigned fields hold 0 to 4294967295, and each setter stores the value as given.
    ''' </summary>
    Private firstUint As UInteger
    Private secondUint As UInteger

    Private thirdUint As UInteger
    Private fourthUint As UInteger


    Public Function GetFirstInt() As Integer
        Return firstInt
    End Function

    Public Sub SetFirstInt(ByVal value As Integer)
        ' Each setter overwrites only its own field and checks nothing.
        firstInt = value
    End Sub

    Public Function GetSecondInt() As Integer
        Return secondInt
    End Function

    Public Sub SetSecondInt(ByVal value As Integer)
        secondInt = value
    End Sub

    Public Function GetFirstUint() As UInteger
        Return firstUint
    End Function

    Public Sub SetFirstUint(ByVal value As UInteger)
        firstUint = value
    End Sub

    Public Function GetSecondUint() As UInteger
        Return secondUint
    End Function

    Public Sub SetSecondUint(ByVal value As UInteger)
        secondUint = value
    End Sub

    Public Function GetThirdUint() As UInteger
        Return thirdUint
    End Function

    Public Sub SetThirdUint(ByVal value As UInteger)
        thirdUint = value
    End Sub

    Public Function GetFourthUint() As UInteger
        Return fourthUint
    End Function

    Public Sub SetFourthUint(ByVal value As UInteger)
        fourthUint = value
    End Sub

End Class

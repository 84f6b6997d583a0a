' The hidden table of 004 (DESIGN.md, Hidden strings): the program reads its strings, numbers and
' one object by offset from a table that the project does not hold. These classes read nothing:
' every string comes back String.Empty, every number 0 and the object Nothing. No string is
' decoded here and none is put in place of the table.
Namespace Licensing

    Friend NotInheritable Class EmbeddedText
        ''' <summary>The string at offset in the hidden table: String.Empty, as the table is not held.</summary>
        Friend Shared Function ReadString(ByVal offset As Integer) As String
            Return String.Empty
        End Function
    End Class

    Friend NotInheritable Class EmbeddedValues
        ''' <summary>The numbers at offset in the hidden table: 0, as the table is not held.</summary>
        Friend Shared Function ReadInt32(ByVal offset As Integer) As Integer
            Return 0
        End Function

        Friend Shared Function ReadSingle(ByVal offset As Integer) As Single
            Return 0
        End Function

        Friend Shared Function ReadDouble(ByVal offset As Integer) As Double
            Return 0
        End Function
    End Class

    Friend NotInheritable Class ObjectHolder
        ''' <summary>The object kept in the hidden table: Nothing, as the table is not held.</summary>
        Friend Shared ReadOnly Property Value() As Object
            Get
                Return Nothing
            End Get
        End Property
    End Class

End Namespace

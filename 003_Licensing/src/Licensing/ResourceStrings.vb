' ResourceStrings stands in for the hidden string table that the Licensing files read by number.
' The project does not hold that table: nothing is decoded and no text is put in its place, so
' every number gives String.Empty (see DESIGN.md, Hidden strings).
Namespace Licensing
Friend NotInheritable Class ResourceStrings
    Private Sub New()
    End Sub

    ''' <summary>Reads nothing: always String.Empty.</summary>
    Friend Shared Function DecodeString(ByVal id As Integer) As String
        Return String.Empty
    End Function
End Class
End Namespace

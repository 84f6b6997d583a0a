Namespace place_designators
''' <summary>The entries of the program's string table (support_files\string_table.txt).</summary>
Public Enum OurResID
    Checking_PCB_document
    Getting_layers
    Open_PCB_document
    No_PCB_document_
    Input_Section
    Ready
End Enum

Public Module scripting_helper
    ''' <summary>
    ''' Returns the text of the entry named like id in support_files\string_table.txt beside the
    ''' program (lines "name~text", as in config.txt); String.Empty when the file or the entry is
    ''' missing.
    ''' </summary>
    Public Function ReadStringTableString(ByVal id As OurResID) As String
        Dim path As String = System.Windows.Forms.Application.StartupPath & "\support_files\string_table.txt"
        If Not IO.File.Exists(path) Then Return String.Empty
        For Each line As String In read_file(path)
            Dim parts() As String = Split(line, "~", 2)
            If parts.Length = 2 AndAlso parts(0) = id.ToString() Then Return parts(1)
        Next
        Return String.Empty
    End Function
End Module
End Namespace

' Attaches to a running PCB application over COM, takes its active document, and loads the
' settings needed to find it. OpenDocument first calls LoadConfiguration, which fills
' LastErrorCode and SelectedFile from a text file in a special folder or, failing that, from two
' registry keys. LastErrorCode then forms part of the class name used on the second attach
' attempt. All state sits in the module's public fields, shared by every caller, and
' ReleaseDocument drops the COM references. The remaining helpers read text files into ArrayLists
' and write text to a file, asking for a name through MainForm's dialogs when none is given.
Imports MGCPCB
Imports Microsoft.Win32
Imports System.IO
Imports RF_and_Power_Pin_Exit
Namespace Licensing
Partial Module PcbHelpers
    Public PcbApplication As MGCPCB.Application
    Public PcbDocument As MGCPCB.Document
    Public PcbGui As MGCPCB.Gui
    ''' <summary>
    ''' Outcome flags set by OpenDocument and the registry readers; the values they get come from
    ''' EmbeddedValues.
    ''' </summary>
    Public ShouldRetry As Boolean
    Public UserConfirmed As Boolean
    ''' <summary>
    ''' Filled by LoadConfiguration from the config file or the registry; OpenDocument appends it to
    ''' the class name on its second attach attempt.
    ''' </summary>
    Public LastErrorCode As Integer
    Public SelectedFile As String
    Public IsLoaded As Boolean
    Public ConfigPath As String
    Public ConfigFilePath As String
    Public Sub OpenDocument()
        LoadConfiguration()
        Dim state As Short
        Try
            ' GetObject with the path omitted attaches to an already running instance; if none is
            ' found it throws, and the empty Catch leaves PcbDocument as it was.
            PcbApplication = CType(GetObject(, EmbeddedText.ReadString(3593)), MGCPCB.Application)
            PcbDocument = PcbApplication.ActiveDocument
            state = IsReadOnly(PcbDocument)
            ' IsReadOnly's result is turned into 1 or 0 by comparing it with one embedded value,
            ' and the document is dropped when that equals a second one, which makes the second
            ' attempt below run.
            If If(state = EmbeddedValues.ReadInt32(6744), 1, 0) = EmbeddedValues.ReadInt32(6748) Then
                PcbDocument = Nothing
            End If
        Catch ex As System.Exception
        End Try
        If PcbDocument Is Nothing Then
            Try
                ' Same steps again, but the class name has LastErrorCode appended as text, so a
                ' code of 5 appends "5".
                PcbApplication = CType(GetObject(, EmbeddedText.ReadString(3656) & LastErrorCode.ToString()), MGCPCB.Application)
                PcbDocument = PcbApplication.ActiveDocument
                state = IsReadOnly(PcbDocument)
                If If(state = EmbeddedValues.ReadInt32(6752), 1, 0) = EmbeddedValues.ReadInt32(6756) Then
                    PcbDocument = Nothing
                End If
            Catch ex As System.Exception
            End Try
        End If
        ' Tells the caller how it went: UserConfirmed is set when no document was taken,
        ' ShouldRetry when one was.
        If PcbDocument Is Nothing Then
            UserConfirmed = EmbeddedValues.ReadInt32(6760) <> 0
        Else
            ShouldRetry = EmbeddedValues.ReadInt32(6764) <> 0
        End If
    End Sub
    ''' <summary>
    ''' After this, OpenDocument must run again before PcbDocument or PcbApplication is used.
    ''' </summary>
    Public Sub ReleaseDocument()
        PcbDocument = Nothing
        PcbApplication = Nothing
    End Sub
    Public Sub LoadConfiguration()
        Dim lines As ArrayList = New ArrayList
        ' Resets all three results first, so values from an earlier call never carry into this
        ' one.
        ConfigPath = ""
        LastErrorCode = EmbeddedValues.ReadInt32(6768)
        SelectedFile = ""
        ' The config name is the special folder's path plus a fixed suffix; ConfigPath is set only
        ' when that file exists, and it is that name plus a further suffix.
        ConfigFilePath = Environment.GetFolderPath(CType(EmbeddedValues.ReadInt32(6772), Environment.SpecialFolder)) & EmbeddedText.ReadString(1618)
        If File.Exists(ConfigFilePath) Then
            ConfigPath = ConfigFilePath & EmbeddedText.ReadString(3721)
        End If
        Dim li As Integer
        Dim s() As String
        If ConfigPath <> "" Then
            If File.Exists(ConfigPath) Then
                lines = ReadLinesToList(ConfigPath)
                ' Each line holding the separator is split; lines naming either known key set
                ' LastErrorCode or SelectedFile, and a key repeated later in the file overrides
                ' the earlier value.
                For li = EmbeddedValues.ReadInt32(6788) To lines.Count - EmbeddedValues.ReadInt32(6784) Step EmbeddedValues.ReadInt32(6840)
                    If InStr(CStr(lines(li)), EmbeddedText.ReadString(1699), CType(EmbeddedValues.ReadInt32(6792), CompareMethod)) > EmbeddedValues.ReadInt32(6796) Then
                        s = Split(CStr(lines(li)), EmbeddedText.ReadString(1699), EmbeddedValues.ReadInt32(6800), CType(EmbeddedValues.ReadInt32(6804), CompareMethod))
                        If s(EmbeddedValues.ReadInt32(6808)) = EmbeddedText.ReadString(3764) Then
                            ' CInt throws if the value text is not numeric.
                            LastErrorCode = CInt(s(EmbeddedValues.ReadInt32(6820)))
                        End If
                        If s(EmbeddedValues.ReadInt32(6824)) = EmbeddedText.ReadString(3769) Then
                            SelectedFile = s(EmbeddedValues.ReadInt32(6836))
                        End If
                    End If
                Next
            End If
        End If
        ' When LastErrorCode equals an embedded sentinel or no file was named, both registry
        ' readers run, and they overwrite both fields even if the file set one of them.
        If LastErrorCode = EmbeddedValues.ReadInt32(6844) Or SelectedFile = "" Then
            ReadRegistryPath()
            ReadRegistryFallback()
        End If
    End Sub
    ''' <summary>
    ''' Reads LastErrorCode from the default value of an HKLM key; a missing key shows a message box
    ''' and sets UserConfirmed instead, leaving the code unchanged.
    ''' </summary>
    Public Sub ReadRegistryPath()
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(EmbeddedText.ReadString(3796), EmbeddedValues.ReadInt32(6856) <> 0)
        Dim line As String
        If key Is Nothing Then
            line = EmbeddedText.ReadString(3907)
            line = line & EmbeddedText.ReadString(4079)
            line = line & EmbeddedText.ReadString(4166)
            Dim result As MsgBoxResult = MsgBox(line, CType(EmbeddedValues.ReadInt32(6860), MsgBoxStyle))
            UserConfirmed = EmbeddedValues.ReadInt32(6864) <> 0
        Else
            line = CStr(key.GetValue(""))
            ' InStrRev gives a 1-based position used here as a 0-based index, so the text starts
            ' just after the separator: found at position 4, Substring(4) keeps the fifth
            ' character onward; not found gives 0 and keeps the whole value.
            line = line.Substring(InStrRev(line, EmbeddedText.ReadString(4241), EmbeddedValues.ReadInt32(6868), CType(EmbeddedValues.ReadInt32(6872), CompareMethod)))
            LastErrorCode = CInt(line)
            key.Close()
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as ReadRegistryPath, but the key's default value becomes SelectedFile
    ''' unchanged.
    ''' </summary>
    Public Sub ReadRegistryFallback()
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(EmbeddedText.ReadString(4244), EmbeddedValues.ReadInt32(6876) <> 0)
        Dim line As String
        If key Is Nothing Then
            line = EmbeddedText.ReadString(3907)
            line = line & EmbeddedText.ReadString(4079)
            line = line & EmbeddedText.ReadString(4166)
            Dim result As MsgBoxResult = MsgBox(line, CType(EmbeddedValues.ReadInt32(6880), MsgBoxStyle))
            UserConfirmed = EmbeddedValues.ReadInt32(6884) <> 0
        Else
            SelectedFile = CStr(key.GetValue(""))
            key.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns the file's lines in order with the first line at index 0; StreamReader throws if the
    ''' path cannot be opened.
    ''' </summary>
    Public Function ReadLinesToList(ByVal path As String) As ArrayList
        Dim temparray As ArrayList = New ArrayList
        temparray.Clear()
        Dim pos As Integer
        Using sr As StreamReader = New StreamReader(path)
            ' Peek's result is compared with embedded values to decide whether more text remains.
            Do While If(sr.Peek() = EmbeddedValues.ReadInt32(6976), 1, 0) = EmbeddedValues.ReadInt32(6980)
                pos = temparray.Add(sr.ReadLine())
            Loop
        End Using
        Return temparray
    End Function
    Public Function OpenFileToList(ByVal filter As String, ByVal fileName As String) As ArrayList
        Dim tempfile As ArrayList = New ArrayList
        If fileName = "" Then
            MainForm.dlg_open.Filter = filter
            fileName = ""
            ' Only a dialog result equal to the embedded DialogResult lets the chosen file name be
            ' used.
            If MainForm.dlg_open.ShowDialog() = CType(EmbeddedValues.ReadInt32(6992), DialogResult) Then
                fileName = MainForm.dlg_open.FileName
            End If
        End If
        If fileName <> "" Then
            tempfile.Clear()
            Dim i As Integer = tempfile.Add("")
            Using sw As StreamReader = New StreamReader(fileName)
                Do While If(sw.Peek() = EmbeddedValues.ReadInt32(7004), 1, 0) = EmbeddedValues.ReadInt32(7008)
                    i = tempfile.Add(sw.ReadLine())
                Loop
            End Using
        End If
        Return tempfile
    End Function
    ''' <summary>
    ''' Returns False when neither the argument nor the save dialog yields a name.
    ''' </summary>
    Public Function SaveTextToFile(ByVal text As String, ByVal filter As String, ByVal fileName As String) As Boolean
        Dim er As SaveFileDialog
        If fileName = "" Then
            er = MainForm.dlg_save
            er.Filter = filter
            er.FileName = ""
            er.Title = EmbeddedText.ReadString(4838)
            er.DefaultExt = EmbeddedText.ReadString(4847)
            If er.ShowDialog() = CType(EmbeddedValues.ReadInt32(7020), DialogResult) Then
                fileName = er.FileName
            End If
            er = Nothing
        End If
        If fileName = "" Then
            Return False
        End If
        ' Deleting first means the file ends up holding only this text, whatever the append flag
        ' passed to StreamWriter.
        If File.Exists(fileName) Then
            File.Delete(fileName)
        End If
        Using sw As StreamWriter = New StreamWriter(fileName, EmbeddedValues.ReadInt32(7024) <> 0)
            ' WriteLine adds a line terminator after the text.
            sw.WriteLine(text)
            sw.Flush()
        End Using
        Return EmbeddedValues.ReadInt32(7028) <> 0
    End Function
End Module
''' <summary>
''' Exception type that carries only a message.
''' </summary>
Friend NotInheritable Class PcbException
    Inherits System.Exception
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace

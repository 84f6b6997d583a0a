' Test helper shared by every part's tests (linked into each test project): while it lives, a
' WinForms timer (it fires inside the nested loop of a modal dialog) closes every message box or
' modal dialog that opens, answering with Answer, and records its text in Messages.

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Public Class ModalWatcher
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The answer given to each dialog (OK / Yes / No ...).</summary>
    Public Property Answer As DialogResult = DialogResult.OK
    ''' <summary>Called with each dialog before it is closed (to fill an input box, say).</summary>
    Public Property OnDialog As Action(Of Form)

    Private ReadOnly timer As New Timer With {.Interval = 50}
    Private ReadOnly known As New HashSet(Of Form)

    Public Sub New()
        ' Mono's file dialog opens in the desktop folder and refuses every file while that folder is missing.
        IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
        For Each f As Form In Application.OpenForms
            known.Add(f)
        Next
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If known.Contains(f) OrElse Not f.Modal Then Continue For
            known.Add(f)
            Messages.Add(TextOf(f))
            If OnDialog IsNot Nothing Then OnDialog.Invoke(f)
            f.DialogResult = Answer
            f.Close()
        Next
    End Sub

    ''' <summary>The dialog's caption, message (a private string field of the message box) and controls' texts.</summary>
    Public Shared Function TextOf(f As Form) As String
        Dim parts As New List(Of String) From {f.Text}
        Dim t = f.GetType()
        While t IsNot Nothing AndAlso t IsNot GetType(Form)
            For Each fi In t.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
                If fi.FieldType Is GetType(String) Then parts.Add(CStr(fi.GetValue(f)))
            Next
            t = t.BaseType
        End While
        For Each c As Control In f.Controls
            parts.Add(c.Text)
        Next
        Return String.Join(" | ", parts.Where(Function(s) Not String.IsNullOrEmpty(s)))
    End Function

    ''' <summary>All recorded texts in one string.</summary>
    Public ReadOnly Property AllText As String
        Get
            Return String.Join(vbLf, Messages)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Stop()
        timer.Dispose()
    End Sub
End Class

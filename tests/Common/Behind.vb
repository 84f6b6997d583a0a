' Test helper shared by every part's tests (linked into each test project): starts tests behind
' the licence checks as DESIGN.md says - loads a copy of a sample design as the running design of
' the host stand-in, sets a program's module globals and runs its Private members by reflection.

Public Module Behind
    ''' <summary>Copies stubs/designs/name (the design and its Config folder) to a new temp folder and
    ''' makes its design file the running design. Returns the copied design file's path.</summary>
    Public Function LoadDesign(name As String, Optional file As String = Nothing) As String
        Dim src = Path.Combine(RepoRoot(), "stubs", "designs", name)
        Dim dst = Path.Combine(Path.GetTempPath(), "pcbtest_" & Guid.NewGuid().ToString("N"), name)
        CopyDir(src, dst)
        Dim designFile = Path.Combine(dst, If(file, name & ".pcb"))
        Environment.SetEnvironmentVariable("PCB_DESIGN", designFile)
        StandIn.Design.Current = StandIn.Design.Load(designFile)
        Return designFile
    End Function

    Public Function RepoRoot() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While d IsNot Nothing AndAlso Not IO.File.Exists(Path.Combine(d.FullName, "All.sln"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    Private Sub CopyDir(src As String, dst As String)
        Directory.CreateDirectory(dst)
        For Each f In Directory.GetFiles(src)
            IO.File.Copy(f, Path.Combine(dst, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(src)
            CopyDir(d, Path.Combine(dst, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>Sets a Shared field or property (a module global) of typeName in asm.</summary>
    Public Sub SetGlobal(asm As Assembly, typeName As String, member As String, value As Object)
        Dim t = asm.GetTypes().First(Function(x) x.Name = typeName OrElse x.FullName = typeName)
        Dim f = t.GetField(member, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        If f IsNot Nothing Then f.SetValue(Nothing, value) Else t.GetProperty(member, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).SetValue(Nothing, value)
    End Sub

    Public Function GetGlobal(asm As Assembly, typeName As String, member As String) As Object
        Dim t = asm.GetTypes().First(Function(x) x.Name = typeName OrElse x.FullName = typeName)
        Dim f = t.GetField(member, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
        If f IsNot Nothing Then Return f.GetValue(Nothing)
        Return t.GetProperty(member, BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(Nothing)
    End Function

    ''' <summary>The window the program itself starts: its default instance My.Forms.name.</summary>
    Public Function MyForm(asm As Assembly, name As String) As Object
        Return Field(GetGlobal(asm, "MyProject", "Forms"), name)
    End Function

    ''' <summary>Runs an instance member (Private too) of obj by name.</summary>
    Public Function Run(obj As Object, member As String, ParamArray args As Object()) As Object
        Dim m = obj.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).First(Function(x) x.Name = member AndAlso x.GetParameters().Length = args.Length)
        Try
            Return m.Invoke(obj, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>A field or property (Private too) of obj by name, e.g. a form's control.</summary>
    Public Function Field(obj As Object, member As String) As Object
        Dim t = obj.GetType()
        While t IsNot Nothing
            Dim f = t.GetField(member, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(obj)
            Dim p = t.GetProperty(member, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(obj)
            t = t.BaseType
        End While
        Throw New MissingMemberException(obj.GetType().Name, member)
    End Function
End Module

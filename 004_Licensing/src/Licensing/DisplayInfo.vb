Namespace Licensing
    ''' <summary>
    ''' The operating-system calls of the Licensing library: the named seat semaphore (taken with
    ''' 003's NamedSemaphore), the strong-name check of an assembly file (LicenseClient.
    ''' VerifyAssemblyFile catches the DllNotFoundException where the runtime lacks it) and the
    ''' colour depth of the screen (SessionInfo).
    ''' </summary>
    Friend NotInheritable Class DisplayInfo

        <DllImport("kernel32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)>
        Friend Shared Function CreateSemaphore(ByVal attributes As IntPtr, ByVal initialCount As Integer, ByVal maximumCount As Integer, ByVal name As String) As IntPtr
        End Function

        <DllImport("kernel32.dll", SetLastError:=True)>
        Friend Shared Function ReleaseSemaphore(ByVal handle As IntPtr, ByVal releaseCount As Integer, ByRef previousCount As Integer) As Boolean
        End Function

        ''' <summary>Strong-name check of file; verified tells whether a check was made.</summary>
        <DllImport("mscoree.dll", CharSet:=CharSet.Unicode, EntryPoint:="StrongNameSignatureVerificationEx")>
        Friend Shared Function Check(ByVal file As String, ByVal force As Boolean, ByRef verified As Boolean) As Boolean
        End Function

        Friend Shared Function GetColorDepth() As Integer
            Return Screen.PrimaryScreen.BitsPerPixel
        End Function
    End Class

    ''' <summary>
    ''' The strong-name check used when the runtime type named in the hidden table is absent: the
    ''' same check, passing only a file that was verified.
    ''' </summary>
    Friend NotInheritable Class FallbackVerifier
        Friend Shared Function Verify(ByVal file As String) As Boolean
            Dim verified As Boolean = False
            Dim value As Boolean = DisplayInfo.Check(file, True, verified)
            Return value AndAlso verified
        End Function
    End Class
End Namespace

' Wraps a named semaphore as a WaitHandle. The constructor creates it through
' DisplayInfo.CreateSemaphore and stores the handle, so the inherited wait methods act on it.
' Release hands counts back through DisplayInfo.ReleaseSemaphore.
Imports System.Threading

Namespace Licensing
    Friend Class NamedSemaphore : Inherits WaitHandle
        Friend Sub New(ByVal initialValue As Integer, ByVal semaphoreLimit As Integer, ByVal semaphoreName As String)
            Dim waitHandleValue As IntPtr = DisplayInfo.CreateSemaphore(IntPtr.Zero, initialValue, semaphoreLimit, semaphoreName)
            Me.Handle = waitHandleValue
        End Sub
        Friend Function Release() As Integer
            Return Release(1)
        End Function
        Friend Function Release(ByVal releaseCount As Integer) As Integer
            Dim counter As Integer = 0
            ' A False result becomes a bare exception, so callers get no count back when the
            ' release fails.
            If DisplayInfo.ReleaseSemaphore(Me.Handle, releaseCount, counter) = False Then
                Throw New System.Exception
            End If
            Return counter
        End Function
    End Class
End Namespace

' Defines an exception type that carries only a caller-supplied message.
Namespace Licensing
    Friend Class PlacementException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

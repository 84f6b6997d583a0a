' Part of the host stand-in's design model (see Design.vb).
Namespace StandIn
    ''' <summary>Marks the stand-in class that wraps design objects of a kind; the class needs Sub New(item As Item).</summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
    Public Class KindAttribute
        Inherits Attribute
        Public ReadOnly Kind As String
        Public Sub New(kind As String)
            Me.Kind = kind
        End Sub
    End Class
End Namespace

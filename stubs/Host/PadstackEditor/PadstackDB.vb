' Stands in for the padstack editor's database (PadstackEditorLib): the design's "padstack" lines.
Namespace PadstackEditorLib
    Partial Public Class PadstackDB
        Friend ReadOnly D As StandIn.Design

        Public Sub New(d As StandIn.Design)
            Me.D = d
        End Sub

        ''' <summary>The padstacks of a type (all for epsdbPadstackTypeAll) whose names match the filter (* wildcards).</summary>
        Default Public ReadOnly Property Padstacks(type As EPsDBPadstackType, Optional group As String = "(Default)", Optional filter As String = "*") As Padstacks
            Get
                Dim res As New Padstacks
                For Each it In D.OfKind("padstack")
                    Dim p As New Padstack(it)
                    If (type = EPsDBPadstackType.epsdbPadstackTypeAll OrElse p.Type = type) AndAlso it.Name Like filter Then res.Add(p)
                Next
                Return res
            End Get
        End Property
    End Class
End Namespace

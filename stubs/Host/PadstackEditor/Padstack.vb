' Stands in for the padstack editor's Padstack (PadstackEditorLib): one "padstack" line of the design.
Namespace PadstackEditorLib
    Partial Public Class Padstack
        Friend ReadOnly Def As StandIn.Item

        Public Sub New(def As StandIn.Item)
            Me.Def = def
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Def.Name
            End Get
        End Property

        Public ReadOnly Property Type As EPsDBPadstackType
            Get
                Select Case Def.Str("type")
                    Case "via" : Return EPsDBPadstackType.epsdbPadstackTypeVia
                    Case "mount" : Return EPsDBPadstackType.epsdbPadstackTypeMountingHole
                    Case Else : Return If(Def.Num("hole") = 0, EPsDBPadstackType.epsdbPadstackTypePinSMD, EPsDBPadstackType.epsdbPadstackTypePinThrough)
                End Select
            End Get
        End Property
    End Class
End Namespace

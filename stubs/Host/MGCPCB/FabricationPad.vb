' Stands in for the PCB host's FabricationPad (MGCPCB): the soldermask pad every pin and via has
' over its padstack's pad.
Namespace MGCPCB
    Partial Public Class FabricationPad
        Public ReadOnly Property Type As EPcbFabricationPadType
        Public ReadOnly Property Owner As PadstackObject

        Public Sub New(owner As PadstackObject, type As EPcbFabricationPadType)
            Me.Owner = owner
            Me.Type = type
        End Sub
    End Class

    ''' <summary>Stands in for the PCB host's FabricationPads collection (MGCPCB).</summary>
    Partial Public Class FabricationPads
        Inherits PcbCollection(Of FabricationPad)

        Public Sub New()
        End Sub

        Public Sub New(items As IEnumerable)
            MyBase.New(items)
        End Sub
    End Class

    Partial Public Class PadstackObject
        Public ReadOnly Property FabricationPads As FabricationPads
            Get
                Return New FabricationPads({New FabricationPad(Me, EPcbFabricationPadType.epcbFabPadSoldermask)})
            End Get
        End Property
    End Class
End Namespace

' Carries one fabrication-layer text object with its target position, height and width.
Imports MGCPCB

Namespace place_designators
Public Class fabtext_move_item
    Property x As Double
    Property y As Double
    Property ht As Double
    Property w As Double
    Property ftxt As FabricationLayerText
End Class

End Namespace

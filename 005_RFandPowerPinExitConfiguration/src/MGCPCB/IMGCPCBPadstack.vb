' COM interfaces for pins and padstack objects on a board. IMGCPCBPin inherits
' IMGCPCBPadstackObject and adds Net and Pads. It redeclares Name, PositionX, PositionY and
' Component with Shadows and the same DispIds, so a late-bound call through either interface
' reaches the same COM member.
Imports System.Runtime.InteropServices

Namespace MGCPCB
<ComImport(), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED09"), TypeIdentifier()> _
Public Interface IMGCPCBPin
    Inherits IMGCPCBPadstackObject

    ''' <summary>
    ''' Shadows hides the base declaration for early-bound callers, and the shared DispId keeps both
    ''' pointing at the same dispatch member.
    ''' </summary>
    <DispId(0)> _
    Shadows ReadOnly Property Name() As <MarshalAs(UnmanagedType.BStr)> String
    ''' <summary>
    ''' Leaving out the unit uses the current unit.
    ''' </summary>
    <DispId(2)> _
    Shadows Property PositionX(<[In]()> Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
    ''' <summary>
    ''' As with PositionX, omitting eUnit reads or writes the value in the current unit.
    ''' </summary>
    <DispId(3)> _
    Shadows Property PositionY(<[In]()> Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
    <DispId(8)> _
    Property Net() As <MarshalAs(UnmanagedType.Interface)> Net
    <DispId(16)> _
    Shadows ReadOnly Property Component() As <MarshalAs(UnmanagedType.Interface)> Component
    ''' <summary>
    ''' Omitted arguments pass layer 0 and leave negative pads out unless bIncludeNegativePads is
    ''' True.
    ''' </summary>
    <DispId(20)> _
    ReadOnly Property Pads(<[In]()> Optional ByVal nLayer As Integer = 0, <[In]()> Optional ByVal bIncludeNegativePads As Boolean = False) As <MarshalAs(UnmanagedType.Interface)> Pads
End Interface

''' <summary>
''' Base interface whose DispIds the pin interface repeats.
''' </summary>
<ComImport(), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED37"), TypeIdentifier()> _
Public Interface IMGCPCBPadstackObject
    <DispId(0)> _
    ReadOnly Property Name() As <MarshalAs(UnmanagedType.BStr)> String
    <DispId(2)> _
    Property PositionX(<[In]()> Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
    <DispId(3)> _
    Property PositionY(<[In]()> Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
    <DispId(16)> _
    ReadOnly Property Component() As <MarshalAs(UnmanagedType.Interface)> Component
End Interface
End Namespace

' COM interface types for a PCB application's view and utility objects, plus delegate types for a
' command's mouse-click, mouse-move and terminate events. On the view, MotionGfxPutPointsArray
' draws a points array under an integer tag, and the same kind of tag is read by MotionGfxGetTag
' and removed by MotionGfxDeleteByTag. The Color returned by IMGCPCBUtility.NewColor is the type
' the pColor parameter takes.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace MGCPCB
''' <summary>
''' DefaultMember("Name") makes Name the default member, matching its DispId 0, which COM treats as
''' the default value.
''' </summary>
<ComImport(), DefaultMember("Name"), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED03"), TypeIdentifier()> _
Public Interface IMGCPCBView
    <DispId(0)> _
    Property Name() As <MarshalAs(UnmanagedType.BStr)> String
    ''' <summary>
    ''' With ComImport, InternalCall means there is no managed body and the runtime forwards the
    ''' call to the COM object.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall), DispId(15)> _
    Sub MotionGfxDeleteByTag(<[In]()> ByVal nTagID As Integer)
    <MethodImpl(MethodImplOptions.InternalCall), DispId(16)> _
    Sub MotionGfxDrawAnyUndrawn()
    <MethodImpl(MethodImplOptions.InternalCall), DispId(21)> _
    Function MotionGfxGetTag() As Integer
    ''' <summary>
    ''' PointsArray is marshaled ByRef as a VARIANT; omitted arguments give width 0, no color and
    ''' the current unit.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall), DispId(43)> _
    Sub MotionGfxPutPointsArray(<[In](), MarshalAs(UnmanagedType.Struct)> ByRef PointsArray As Object, <[In]()> ByVal eMouse As EPcbMotionGfxPointType, <[In]()> ByVal nTagID As Integer, <[In]()> Optional ByVal dWidth As Double = 0.0R, <[In](), MarshalAs(UnmanagedType.Interface)> Optional ByVal pColor As Color = Nothing, <[In]()> Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent)
End Interface

<ComImport(), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED4B"), TypeIdentifier()> _
Public Interface IMGCPCBUtility
    ''' <summary>
    ''' Each channel defaults to 255, so a call with no arguments gives 255, 255, 255.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall), DispId(7)> _
    Function NewColor(<[In]()> Optional ByVal nRed As Short = 255S, <[In]()> Optional ByVal nGreen As Short = 255S, <[In]()> Optional ByVal nBlue As Short = 255S) As <MarshalAs(UnmanagedType.Interface)> Color
End Interface

''' <summary>
''' The scope GUID and type name let the runtime treat this delegate as equivalent to a type with
''' the same identity in other assemblies.
''' </summary>
<TypeIdentifier("ededed00-d5f6-4b04-8fe7-ededededed00", "MGCPCB._IMGCPCBCommandEvents_OnMouseClkEventHandler")> _
Public Delegate Function _IMGCPCBCommandEvents_OnMouseClkEventHandler(<[In]()> ByVal eButton As EPcbMouseButton, <[In]()> ByVal eFlags As EPcbKeyboardFlags, <[In]()> ByVal dX As Double, <[In]()> ByVal dY As Double) As Boolean

<TypeIdentifier("ededed00-d5f6-4b04-8fe7-ededededed00", "MGCPCB._IMGCPCBCommandEvents_OnMouseMoveEventHandler")> _
Public Delegate Function _IMGCPCBCommandEvents_OnMouseMoveEventHandler(<[In]()> ByVal eButton As EPcbMouseButton, <[In]()> ByVal eFlags As EPcbKeyboardFlags, <[In]()> ByVal dX As Double, <[In]()> ByVal dY As Double) As Boolean

<TypeIdentifier("ededed00-d5f6-4b04-8fe7-ededededed00", "MGCPCB._IMGCPCBCommandEvents_OnTerminateEventHandler")> _
Public Delegate Sub _IMGCPCBCommandEvents_OnTerminateEventHandler()
End Namespace

' Declares COM interop interfaces through which .NET code reaches the PCB server's geometry, hole,
' mounting hole and via objects. Each interface is bound by its GUID, and each member is bound by
' its DispId. Mounting holes expose Holes, which leads to Geometries and on to point data and
' enclosure tests. Vias expose nets, pads and a layer span.
Option Explicit On
Imports add_shield_walls
Imports System.Runtime.InteropServices

Namespace Global.MGCPCB
''' <summary>
''' ComImport with a Guid means instances come from the COM server, and casting to this interface
''' asks for that interface ID.
''' </summary>
<ComImport(), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED60")>
Public Interface IMGCPCBGeometry

    <DispId(1)>
    Property PointsArray(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Object

    <DispId(5)>
    Property LineWidth(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double

    <DispId(6)>
    Function IsCircle() As Boolean


    <DispId(7)>
    Function IsRect() As Boolean


    <DispId(8)>
    Function IsClosed() As Boolean


    <DispId(10)>
    ReadOnly Property CircleX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double

    <DispId(11)>
    ReadOnly Property CircleY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double

    <DispId(21)>
    ReadOnly Property Filled() As Boolean


    <DispId(23)>
    Function PutCutout(ByRef pSafeArrayOfPoints As Object, Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Objects

    <DispId(27)>
    Function IsPointEnclosed(ByVal dX As Double, ByVal dY As Double, Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Boolean

End Interface

<ComImport(), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED0F")>
Public Interface IMGCPCBHole
    <DispId(0)>
    ReadOnly Property Name() As String

    <DispId(1)>
    ReadOnly Property DrillSize(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double


    <DispId(6)>
    ReadOnly Property Geometries() As Geometries


End Interface

<ComImport(), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED26")>
Public Interface IMGCPCBMountingHole
    Inherits IMGCPCBPadstackObject


    <DispId(0)> ReadOnly Property Name() As String

    <DispId(2)> Property PositionX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double

    <DispId(3)> Property PositionY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double


    <DispId(25)> ReadOnly Property Holes() As Holes

End Interface

<ComImport(), Guid("E972C9A3-D5F6-4B04-8FE7-EDEDEDEDED0D")>
Public Interface IMGCPCBVia
    Inherits IMGCPCBPadstackObject

    <DispId(0)> ReadOnly Property Name() As String
    <DispId(2)> Property PositionX(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double
    <DispId(3)> Property PositionY(Optional ByVal eUnit As EPcbUnit = EPcbUnit.epcbUnitCurrent) As Double

    <DispId(8)> Property Net() As Net
    ''' <summary>
    ''' Called with no arguments, this passes layer 0 and leaves negative pads out.
    ''' </summary>
    <DispId(20)> ReadOnly Property Pads(Optional ByVal nLayer As Integer = 0, Optional ByVal bIncludeNegativePads As Boolean = False) As Pads
    <DispId(40)> ReadOnly Property StartLayer() As Integer
    <DispId(41)> ReadOnly Property EndLayer() As Integer

End Interface

End Namespace

' Builds a conductive plane shaped from the pad outline of each selected pin, so that the plane
' leaves the pin at its exit angle. Each pad outline is brought into a common frame: it is shifted
' by the pin position, turned against the component orientation, turned by the pin exit angle and,
' if set, by the side-exit direction. The outline is then reshaped by a bend or cut helper using
' the trace width. The same turns and shift are then applied in reverse order before the shape is
' placed on the component's layer and net.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Runtime.InteropServices
Imports Licensing

Namespace RF_and_Power_Pin_Exit
Partial Public Class Main_Form
	Inherits Form

	''' <summary>
	''' Handles the selected pins one at a time, and pad_pts is reused between them. A pin whose
	''' helper leaves UserConfirmed matching the stored flag ends the whole run, but planes already
	''' placed for earlier pins stay in the document.
	''' </summary>
	Public Sub draw_plane_on_pins()
		Dim lc_pins As MGCPCB.Pins
		Dim g_pcb_pin As MGCPCB.Pin
		Dim temp_pads As MGCPCB.Pads
		Dim my_offs_j As Integer
		Dim g_pcb_component As MGCPCB.Component
		Dim temp_dbl, neg_ang As Double
		Dim la_pt As New List(Of Point2D)
		Dim ga_pt As New List(Of Point2D)
		Dim ll_pt As New List(Of Point2D)
		Dim pin_angle As Integer
		Dim ga_pin As New ArrayList
		Dim temp_geom As MGCPCB.Geometry
		Dim temp_geoms As MGCPCB.Geometries
		Dim pad_pts As Object = Nothing
		Dim idx As Integer
		Dim temp_pad As MGCPCB.Pad = Nothing
		' Sized from a stored count, though each rotate_pt call below replaces this array with the
		' one it returns.
		Dim rot_pt(EmbeddedValues.ReadInt32(672) - 1) As Double

		lc_pins = PcbHelpers.PcbDocument.Pins(CType(EmbeddedValues.ReadInt32(676), MGCPCB.EPcbSelectionType)) 'get selected pins

		Dim trace_width, v_temp, expan_offset, z_u, z_temp As Double
		Dim temp_ext As MGCPCB.Extrema
		Dim boardOutlineLayer As MGCPCB.UserLayer
		Dim board_outline_layergfxs As MGCPCB.LayerObject
		Dim board_outline_layergfx As MGCPCB.UserLayerGfx
		Dim new_plane As MGCPCB.ConductiveArea
		Dim new_lgfx As MGCPCB.ConductorLayerGfx
		Dim pl_vals As Object
		Dim new_rule_area As MGCPCB.RuleArea

		For Each g_pcb_pin In lc_pins

			g_pcb_component = g_pcb_pin.Component 'get component pin is attached to

			'check if the component is rotated
			temp_dbl = g_pcb_component.Orientation(CType(EmbeddedValues.ReadInt32(680), MGCPCB.EPcbAngleUnit))
			' Uses a fixed stored angle when the orientation equals a stored value and the negated
			' orientation otherwise. The later un-rotation uses -neg_ang, so both turns come from
			' this one value.
			If temp_dbl = EmbeddedValues.ReadDouble(684) Then
				neg_ang = EmbeddedValues.ReadDouble(692)
			Else
				neg_ang = -temp_dbl
			End If

			'get the first pad from this pin
			temp_pads = g_pcb_pin.Pads(g_pcb_component.Layer, EmbeddedValues.ReadInt32(700) <> 0)
			' The loop exits at once, so temp_pad is the first pad returned. With no pads the
			' variable keeps whatever it held before.
			For Each temp_pad In temp_pads
				Exit For
			Next

			'get the outline points of the pad
			temp_geoms = temp_pad.Geometries
			' If a pad has several geometries, each one overwrites pad_pts, so only the last
			' geometry's points survive.
			For Each temp_geom In temp_geoms
				pad_pts = temp_geom.PointsArray(CType(EmbeddedValues.ReadInt32(704), MGCPCB.EPcbUnit))
			Next

			' Moves every outline point by the pin's X and Y position. The subtraction loop near
			' the end reverses this shift exactly.
			For idx = EmbeddedValues.ReadInt32(712) To UBound(pad_pts, EmbeddedValues.ReadInt32(708)) Step EmbeddedValues.ReadInt32(796)
				pad_pts(EmbeddedValues.ReadInt32(724), idx) = pad_pts(EmbeddedValues.ReadInt32(744), idx) + g_pcb_pin.PositionX(CType(EmbeddedValues.ReadInt32(752), MGCPCB.EPcbUnit))
				pad_pts(EmbeddedValues.ReadInt32(764), idx) = pad_pts(EmbeddedValues.ReadInt32(784), idx) + g_pcb_pin.PositionY(CType(EmbeddedValues.ReadInt32(792), MGCPCB.EPcbUnit))
			Next

			' The first turn, by neg_ang, cancels the component orientation so that every pin is
			' reshaped in a comparable frame.
			For idx = EmbeddedValues.ReadInt32(804) To UBound(pad_pts, EmbeddedValues.ReadInt32(800)) Step EmbeddedValues.ReadInt32(888)
				rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(816), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(832), idx)), neg_ang)
				pad_pts(EmbeddedValues.ReadInt32(848), idx) = rot_pt(EmbeddedValues.ReadInt32(860))
				pad_pts(EmbeddedValues.ReadInt32(872), idx) = rot_pt(EmbeddedValues.ReadInt32(884))
			Next

			pin_angle = get_pin_exit_angle(Me, g_pcb_pin)

			For idx = EmbeddedValues.ReadInt32(896) To UBound(pad_pts, EmbeddedValues.ReadInt32(892)) Step EmbeddedValues.ReadInt32(984)
				' The turn angle is a stored value minus the pin exit angle. The matching turn
				' back later uses pin_angle itself.
				rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(908), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(924), idx)), EmbeddedValues.ReadInt32(932) - pin_angle)
				pad_pts(EmbeddedValues.ReadInt32(944), idx) = rot_pt(EmbeddedValues.ReadInt32(956))
				pad_pts(EmbeddedValues.ReadInt32(968), idx) = rot_pt(EmbeddedValues.ReadInt32(980))
			Next

			' The side-exit turn is applied only when side_exit is on, and only for the two
			' direction codes tested here. Any other direction leaves the points unturned, and the
			' undo block after reshaping tests the same flag and direction.
			If mod_public_items.side_exit Then
				If mod_public_items.side_exit_dir = EmbeddedValues.ReadInt32(988) Then
					For idx = EmbeddedValues.ReadInt32(996) To UBound(pad_pts, EmbeddedValues.ReadInt32(992)) Step EmbeddedValues.ReadInt32(1088)
						rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(1008), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(1024), idx)), EmbeddedValues.ReadDouble(1032))
						pad_pts(EmbeddedValues.ReadInt32(1048), idx) = rot_pt(EmbeddedValues.ReadInt32(1060))
						pad_pts(EmbeddedValues.ReadInt32(1072), idx) = rot_pt(EmbeddedValues.ReadInt32(1084))
					Next
				ElseIf mod_public_items.side_exit_dir = EmbeddedValues.ReadInt32(1092) Then
					For idx = EmbeddedValues.ReadInt32(1100) To UBound(pad_pts, EmbeddedValues.ReadInt32(1096)) Step EmbeddedValues.ReadInt32(1192)
						rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(1112), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(1128), idx)), EmbeddedValues.ReadDouble(1136))
						pad_pts(EmbeddedValues.ReadInt32(1152), idx) = rot_pt(EmbeddedValues.ReadInt32(1164))
						pad_pts(EmbeddedValues.ReadInt32(1176), idx) = rot_pt(EmbeddedValues.ReadInt32(1188))
					Next
				End If
			End If

			' Reads the rule width for the pin's net on the component layer and divides it by a
			' stored factor before it sizes the reshaped tip.
			trace_width = get_trace_width(g_pcb_pin.Net.Name, g_pcb_pin.Component.Layer, EmbeddedText.ReadString(3325), CType(EmbeddedValues.ReadInt32(1196), MGCPCB.EPcbUnit)) / EmbeddedValues.ReadDouble(1200)

			' When the user's trace_width comparison matches the stored flag, the user value,
			' divided by its own stored factor, replaces the rule width.
			If If(mod_public_items.trace_width = EmbeddedValues.ReadDouble(1208), 1, 0) = EmbeddedValues.ReadInt32(1216) Then
				trace_width = mod_public_items.trace_width / EmbeddedValues.ReadDouble(1220)
			End If

			' The add_bend option selects the bend helper. Otherwise the helper is chosen by
			' whether PcbHelpers reports itself loaded. Each helper receives the rotated points
			' and returns a new point array.
			If If(mod_public_items.add_bend, 1, 0) = EmbeddedValues.ReadInt32(1228) Then
				pad_pts = get_bend_pt(Me, pad_pts, trace_width)
			Else
				If PcbHelpers.IsLoaded Then
					pad_pts = cut_top_newtip(Me, pad_pts, trace_width)
				Else
					pad_pts = cut_top_newline(Me, pad_pts, trace_width)
				End If
			End If

			' Leaves at once, skipping the reverse transforms and placement for this pin and for
			' every pin still left.
			If If(PcbHelpers.UserConfirmed, 1, 0) = EmbeddedValues.ReadInt32(1232) Then
				Exit Sub
			End If

			' Repeats the side-exit test from before reshaping, but with its own stored angles, to
			' take the points back out of the side-exit frame.
			If mod_public_items.side_exit Then
				If mod_public_items.side_exit_dir = EmbeddedValues.ReadInt32(1236) Then
					For idx = EmbeddedValues.ReadInt32(1244) To UBound(pad_pts, EmbeddedValues.ReadInt32(1240)) Step EmbeddedValues.ReadInt32(1336)
						rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(1256), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(1272), idx)), EmbeddedValues.ReadDouble(1280))
						pad_pts(EmbeddedValues.ReadInt32(1296), idx) = rot_pt(EmbeddedValues.ReadInt32(1308))
						pad_pts(EmbeddedValues.ReadInt32(1320), idx) = rot_pt(EmbeddedValues.ReadInt32(1332))
					Next
				ElseIf mod_public_items.side_exit_dir = EmbeddedValues.ReadInt32(1340) Then
					For idx = EmbeddedValues.ReadInt32(1348) To UBound(pad_pts, EmbeddedValues.ReadInt32(1344)) Step EmbeddedValues.ReadInt32(1440)
						rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(1360), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(1376), idx)), EmbeddedValues.ReadDouble(1384))
						pad_pts(EmbeddedValues.ReadInt32(1400), idx) = rot_pt(EmbeddedValues.ReadInt32(1412))
						pad_pts(EmbeddedValues.ReadInt32(1424), idx) = rot_pt(EmbeddedValues.ReadInt32(1436))
					Next
				End If
			End If

			For idx = EmbeddedValues.ReadInt32(1448) To UBound(pad_pts, EmbeddedValues.ReadInt32(1444)) Step EmbeddedValues.ReadInt32(1532)
				' Turns by pin_angle, reversing the earlier pin-exit turn in the opposite order
				' from how the turns were applied.
				rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(1460), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(1476), idx)), pin_angle)
				pad_pts(EmbeddedValues.ReadInt32(1492), idx) = rot_pt(EmbeddedValues.ReadInt32(1504))
				pad_pts(EmbeddedValues.ReadInt32(1516), idx) = rot_pt(EmbeddedValues.ReadInt32(1528))
			Next

			For idx = EmbeddedValues.ReadInt32(1540) To UBound(pad_pts, EmbeddedValues.ReadInt32(1536)) Step EmbeddedValues.ReadInt32(1624)
				' Restores the component orientation by turning through -neg_ang, the opposite of
				' the first turn.
				rot_pt = rotate_pt(CDbl(pad_pts(EmbeddedValues.ReadInt32(1552), idx)), CDbl(pad_pts(EmbeddedValues.ReadInt32(1568), idx)), -neg_ang)
				pad_pts(EmbeddedValues.ReadInt32(1584), idx) = rot_pt(EmbeddedValues.ReadInt32(1596))
				pad_pts(EmbeddedValues.ReadInt32(1608), idx) = rot_pt(EmbeddedValues.ReadInt32(1620))
			Next

			For idx = EmbeddedValues.ReadInt32(1632) To UBound(pad_pts, EmbeddedValues.ReadInt32(1628)) Step EmbeddedValues.ReadInt32(1716)
				pad_pts(EmbeddedValues.ReadInt32(1644), idx) = pad_pts(EmbeddedValues.ReadInt32(1664), idx) - g_pcb_pin.PositionX(CType(EmbeddedValues.ReadInt32(1672), MGCPCB.EPcbUnit))
				pad_pts(EmbeddedValues.ReadInt32(1684), idx) = pad_pts(EmbeddedValues.ReadInt32(1704), idx) - g_pcb_pin.PositionY(CType(EmbeddedValues.ReadInt32(1712), MGCPCB.EPcbUnit))
			Next

			'place the plane area
			Try
				' The area is placed only when the transaction starts. If it does not start, this
				' pin gets no plane and nothing is shown.
				If PcbHelpers.PcbDocument.TransactionStart(CType(EmbeddedValues.ReadInt32(1720), MGCPCB.EPcbDRCMode)) Then
					' The point count passed is the upper bound of one array dimension plus a
					' stored offset. This count has to agree with the number of columns in
					' pad_pts.
					new_plane = PcbHelpers.PcbDocument.PutConductiveArea(g_pcb_component.Layer, g_pcb_pin.Net, UBound(pad_pts, EmbeddedValues.ReadInt32(1724)) + EmbeddedValues.ReadInt32(1728), pad_pts, Nothing, CType(EmbeddedValues.ReadInt32(1732), MGCPCB.EPcbAnchorType), CType(EmbeddedValues.ReadInt32(1736), MGCPCB.EPcbUnit))
					PcbHelpers.PcbDocument.TransactionEnd(EmbeddedValues.ReadInt32(1740) <> 0)
				End If
			Catch ex As Exception
				' On failure the transaction is closed with a stored flag and the message is
				' shown. The loop then carries on with the next pin.
				PcbHelpers.PcbDocument.TransactionEnd(EmbeddedValues.ReadInt32(1744) <> 0)
				MessageBox.Show(ex.Message)
			End Try

			' Resets pad_pts from ObjectHolder before the next pin, so no reshaped array carries
			' over.
			pad_pts = ObjectHolder.Value
		Next

	End Sub

End Class
End Namespace

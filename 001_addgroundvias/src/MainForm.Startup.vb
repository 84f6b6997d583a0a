' Runs the main form's startup in two phases. Load checks the license, fixes the culture, resets
' the run flags and connects, ending the program when the connection fails. Shown then works under
' a server lock. It reads via properties and setup units, fills the net lists, sets unit-based
' defaults, disables the dependent option controls, loads vias, recalculates and gets via spans.
' Last, it creates the mask engine, whose failure also ends the program. The status title stays
' bold dark red while loading and goes back to normal at the end.
Imports System.Collections.ObjectModel
Imports System.Globalization

Partial Public Class MainForm
	Inherits System.Windows.Forms.Form
	
	Private WithEvents chk_add_via_property As System.Windows.Forms.CheckBox
	Private WithEvents lbl_via_properties As System.Windows.Forms.Label
	Private WithEvents cmd_add_prop_to_existing_vias As System.Windows.Forms.Button
	Private WithEvents lbl_add_prop_to_existing_vias As System.Windows.Forms.Label
	Private WithEvents lbl_select_vias_with_property As System.Windows.Forms.Label
	Private WithEvents cmd_select_vias_with_property As System.Windows.Forms.Button
	Public WithEvents lbl_via_span As System.Windows.Forms.Label
	Public WithEvents lbl_add_vias_to_pad As System.Windows.Forms.Label
	Private WithEvents cmd_add_vias_to_pad As System.Windows.Forms.Button
	Private WithEvents chk_try_all_spans As System.Windows.Forms.CheckBox
	Private WithEvents chk_fill_cavity_interior As System.Windows.Forms.CheckBox
	Private WithEvents chk_cavity_loop As System.Windows.Forms.CheckBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Private WithEvents cmd_save_pcb As System.Windows.Forms.Button
	Public WithEvents Label2 As System.Windows.Forms.Label
	Private WithEvents lbl_offset_x_X_y As System.Windows.Forms.Label
	Private WithEvents lbl_grid_offset_label As System.Windows.Forms.Label
	Private WithEvents txt_offset_y As System.Windows.Forms.TextBox
	Private WithEvents txt_offset_x As System.Windows.Forms.TextBox
	Private WithEvents chk_nested_loops As System.Windows.Forms.CheckBox
	Private WithEvents lbl_loop_qty As System.Windows.Forms.Label
	Private WithEvents txt_loop_qty As System.Windows.Forms.TextBox
	Private WithEvents chk_multiple_loops As System.Windows.Forms.CheckBox
	Private WithEvents lbl_loop_offset As System.Windows.Forms.Label
	Private WithEvents txt_loop_offset As System.Windows.Forms.TextBox
	Private WithEvents chk_override_loop_offset As System.Windows.Forms.CheckBox
	Private WithEvents chk_max_via_density As System.Windows.Forms.CheckBox
	
	Private WithEvents m_clsMouseHook As New MouseHook
	Public WithEvents cmd As MGCPCB.Command
	Public ActiveWindows As New Collection(Of IntPtr)		'need to replace collection because is not declared as a 'collection' which has the .add function with two variables  (.add x, y)...
	Public ptarys As New List(Of Object)
	Public WithEvents ex_pos_x As New pos_x
	
	Public Sub New()
		InitializeComponent()
	End Sub
	
	Public Sub MainFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
		
		' A refused license closes the form and asks the application to exit, and Exit Sub keeps
		' the connection code below from running.
		If get_license() = False Then
			
			Me.Close()
			Application.Exit()
			Exit Sub
			
		End If
		
		
		' Fixing en-US means numeric text such as ".02" uses a period as the decimal separator
		' whatever the machine's regional settings are.
		Application.CurrentCulture = New CultureInfo("EN-US")
		
		go_run = False
		proceed = True
		load_complete = False
		
		MGCPCB_Connect()
		
		If proceed = False Then		'if unable to connect error out...
			' End stops the process at once, so Shown never runs.
			MsgBox("Unable to connect to the Expedition session.")
			End
		End If

	End Sub
	
	Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
		If IsDisposed Then Exit Sub		'the licence refusal in Load closed the form
		
		' The original title color is kept so it can be restored once loading finishes.
		Dim original_color As Color = lbl_status_title.ForeColor
		lbl_status_title.Font = New Font(lbl_status_title.Font, FontStyle.Bold)
		lbl_status_title.ForeColor = Color.DarkRed
		
		' The loading steps run only when the lock is granted; otherwise control drops straight to
		' the mask engine setup.
		If app.LockServer(False) = True Then

			lbl_status.Text = "Getting Via Properties . . ."
			' DoEvents lets the status label repaint before each long step starts.
			Application.DoEvents()
			
			' On failure the server is unlocked first, then stop_forms closes the form and exits.
			If get_via_properties() = False Then		'Collect all via properties for later use.
				app.UnlockServer(True)
				GoTo stop_forms
			End If
			
			setup = doc.SetupParameter		'get setup
			
			chk_always_on_top.Checked = True
			
			lbl_status.Text = "Loading Net Drop-Down Lists . . ."
			Application.DoEvents()
			load_net_comboboxes()
			
			cbo_second_target_net.Enabled = False
			
			chk_diff_pair_nets.Checked = False
			
			diff_pair_nets = False
			
			' The defaults are roughly the same physical sizes in each unit: 20 th is 0.02 in,
			' about 0.5 mm or 500 um, and the 8 th gap is 0.008 in, about 0.2 mm or 200 um; a unit
			' not listed leaves these fields and unit_name unchanged.
			Select Case setup.Unit
				Case MGCPCB.EPcbUnit.epcbUnitMils
					unit_name = "th"
					txt_trace_width.Text = "20"
					cbo_trace_width_units.Text = "th"
					
					txt_trace_plane_gap.Text = 8
					cbo_trace_plane_gap_units.Text = "th"
					
				Case MGCPCB.EPcbUnit.epcbUnitInch
					unit_name = "in"
					txt_trace_width.Text = ".02"
					cbo_trace_width_units.Text = "in"
					
					txt_trace_plane_gap.Text = 0.008
					cbo_trace_plane_gap_units.Text = "in"
					
				Case MGCPCB.EPcbUnit.epcbUnitMM
					unit_name = "mm"
					txt_trace_width.Text = ".5"
					cbo_trace_width_units.Text = "mm"
					
					txt_trace_plane_gap.Text = 0.2
					cbo_trace_plane_gap_units.Text = "mm"
					
				Case MGCPCB.EPcbUnit.epcbUnitUM
					unit_name = "uM"
					txt_trace_width.Text = "500"
					cbo_trace_width_units.Text = "um"
					
					txt_trace_plane_gap.Text = 200
					cbo_trace_plane_gap_units.Text = "um"
			End Select
			
			txt_freqency.Text = 30000
			txt_er.Text = 3.5
			
			Debug.Print("units: " & unit_name)
			
			lbl_units.Text = "Current Design Units: " & unit_name
			
			rb_drc_on.Checked = True
			drc_mode = True
			
			' Each dependent control is disabled to match its unchecked option, and the module
			' flags are set to match.
			rb_inside_loop.Enabled = False
			rb_outside_loop.Enabled = False
			
			chk_fill_shape_interior.Checked = False
			fill_shape_with_vias = False
			chk_stagger_interior_vias.Enabled = False
			lbl_via_spacing.Enabled = False
			txt_spacing_x.Enabled = False
			lbl_x_X_y.Enabled = False
			txt_spacing_y.Enabled = False
			
			txt_offset_x.Enabled = False
			txt_offset_y.Enabled = False
			lbl_offset_x_X_y.Enabled = False
			lbl_grid_offset_label.Enabled = False
			
			lbl_loop_qty.Enabled = False
			txt_loop_qty.Enabled = False
			chk_nested_loops.Enabled = False
			multiple_loops = False
			override_loop_offset = False
			lbl_loop_offset.Enabled = False
			txt_loop_offset.Enabled = False
			
			max_density = False
			
			lbl_status.Text = "Loading Vias . . ."
			Application.DoEvents()
			load_vias()
			
			' Both flags become True only after load_vias, and before the calculation and span
			' steps run.
			go_run = True
			load_complete = True
			
			lbl_status.Text = "Updating Frequency / Via Spacing Calculations . . ."
			Application.DoEvents()
			update_calculations()
			
			lbl_status.Text = "Getting Via Spans . . ."
			Application.DoEvents()
			get_via_spans()
			
			' The lock is held across all the loading steps and released only after the via spans
			' are read.
			app.UnlockServer(True)
			
		End If
		
'add:
'C:\Program Files\Common Files\microsoft shared\MGCPCBEngineAutomationController\64\MGCPCBAutomationEngine.dll
		lbl_status.Text = "Loading Mask Engine . . ."
		
		Try
			' The mask engine is created whether or not the lock was granted; the unversioned
			' ProgID is tried first, and on failure the ProgID with prog_id appended is tried.
			mskeng = CreateObject("MGCPCBEngines.MaskEngine", "")
			
			' 10 nm resolution, with the unit matched to the document, makes engine coordinates
			' agree with the design's units.
			mskeng.Resolution = MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineResolutionUnit.emeResolutionUnit10nm
			
			mskeng.CurrentUnit = doc.CurrentUnit
		Catch ex As Exception
			Try
				mskeng = CreateObject("MGCPCBEngines.MaskEngine." & prog_id.ToString, "")
				
				mskeng.Resolution = MASKENGINEAUTOMATIONCONTROLLERLib.EMaskEngineResolutionUnit.emeResolutionUnit10nm
				
				mskeng.CurrentUnit = doc.CurrentUnit
			Catch ex2 As Exception
				' The message from the first attempt is reported, not the one from the retry.
				mask_engine_error(ex.Message)
				
				End
			End Try
		End Try
		
		Application.DoEvents()
		
		lbl_status.Text = "Load complete.  Ready to add vias."
		
		lbl_status_title.Font = New Font(lbl_status_title.Font, FontStyle.Regular)
		lbl_status_title.ForeColor = original_color
		
		Exit Sub
		
		' This label is reached only when collecting the via properties fails.
		stop_forms:
		Me.Close()
		Application.Exit()
		
	End Sub
	
End Class

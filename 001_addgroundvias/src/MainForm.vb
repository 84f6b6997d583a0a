Imports System
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Security.Permissions
Imports System.Threading
Imports System.Windows.Forms
Imports MGCPCB
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Imports MASKENGINEAUTOMATIONCONTROLLERLib

Partial Public Class MainForm

    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Public lbl_add_vias_to_route_border As System.Windows.Forms.Label
    Public lbl_add_plane_obstruct_to_trace As System.Windows.Forms.Label
    Public lbl_add_sm_clearance_to_trace As System.Windows.Forms.Label
    Public lbl_via_pad_diameter As System.Windows.Forms.Label
    Public lbl_add_vias As System.Windows.Forms.Label
    Public lbl_recommendations As System.Windows.Forms.Label
    Public lbl_trace_plane_gap As System.Windows.Forms.Label
    Public lbl_trace_width As System.Windows.Forms.Label
    ''' <summary>
    ''' Declared Private without WithEvents, unlike the other unit combo boxes, so no Handles clause
    ''' can name it; its events would need AddHandler.
    ''' </summary>
    Private cbo_via_diameter_units As System.Windows.Forms.ComboBox
    Public lbl_via_diameter As System.Windows.Forms.Label

    Public lbl_choose_via As System.Windows.Forms.Label


    Public lbl_tenth_wave As System.Windows.Forms.Label
    Public lbl_tenth_wave_value As System.Windows.Forms.Label
    Public lbl_quarter_wave As System.Windows.Forms.Label
    Public lbl_quarter_wave_value As System.Windows.Forms.Label
    Public lbl_fifth_wave As System.Windows.Forms.Label
    Public lbl_fifth_wave_value As System.Windows.Forms.Label
    Public lbl_half_wave As System.Windows.Forms.Label
    Public lbl_half_wave_value As System.Windows.Forms.Label
    Public lbl_wavelength_value As System.Windows.Forms.Label
    Public lbl_wavelength As System.Windows.Forms.Label
    Public lbl_frequency As System.Windows.Forms.Label
    Public lbl_er As System.Windows.Forms.Label
    Public lbl_units As System.Windows.Forms.Label

    ''' <summary>
    ''' Not WithEvents, so no Handles clause can bind to its events.
    ''' </summary>
    Private pic_via_spacing As System.Windows.Forms.PictureBox

    Public lbl_ground_plane_net As Label
    Public lbl_target_net As Label
    Public lbl_x As Label
    Public lbl_y As Label
    Public lbl_status As Label
    Public lbl_status_title As Label

    Friend WithEvents cbo_via_properties As System.Windows.Forms.ComboBox
    Friend WithEvents cbo_via_span As System.Windows.Forms.ComboBox
    Friend WithEvents txt_recommendation_results As System.Windows.Forms.TextBox


    ''' <summary>
    ''' Controls on this form belong to the UI thread, so work running on trd or trd1 has to reach
    ''' them through Invoke or BeginInvoke.
    ''' </summary>
    Dim trd As Thread   'assign a variable for a thread object
    Dim trd1 As Thread  'assign a variable for a thread object

    Public status_value As String 'display info based on string value

    ''' <summary>
    ''' EnumWindows calls the CallBack delegate once for each top-level window and stops as soon as
    ''' it returns zero; y is handed to every call unchanged. The delegate passed as Adress has to
    ''' stay referenced until EnumWindows returns, or the garbage collector may free it during
    ''' enumeration.
    ''' </summary>
    Public Declare Function EnumWindows Lib "user32" (ByVal Adress As CallBack, ByVal y As Int32) As Integer

    ''' <summary>
    ''' Reports only the window's visible style, so a window that is covered or off screen still
    ''' returns True.
    ''' </summary>
    Public Declare Function IsWindowVisible Lib "user32.dll" (ByVal hwnd As IntPtr) As Boolean

    'Shows that the window is not hidden
    <DllImport("User32", EntryPoint:="ShowWindow")>
    Private Shared Function ShowWindow(ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    End Function
    ''' <summary>
    ''' Passed as nCmdShow to ShowWindow, so the value has to match the Win32 constant.
    ''' </summary>
    Private Const SW_HIDE As Integer = 0 'Hides that command prompt window
    ''' <summary>
    ''' 9 restores a minimized or maximized window to its earlier size and position.
    ''' </summary>
    Private Const SW_RESTORE As Integer = 9 'Opens the MGC window again; but support is suggested by microsoft
    ''' <summary>
    ''' Kept as Integer so it can be passed straight to the ShowWindow and SetFocus declarations,
    ''' which take Integer handles; exp_hwnd holds its handle as IntPtr instead.
    ''' </summary>
    Private hWnd As Integer
    Public selectedIndex As Integer


    ' Returns the title of a window
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpWindowText As String, ByVal cch As Integer) As Int32

    'Sets the foreground window to whatever is specified
    Private Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As IntPtr) As IntPtr

    ''' <summary>
    ''' For a window owned by another thread, SetFocus does not move focus; SetForegroundWindow is
    ''' the call that brings such a window forward.
    ''' </summary>
    Private Declare Function SetFocus Lib "user32.dll" Alias "SetFocus" (ByVal hwnd As Integer) As Integer

    Public exp_hwnd As IntPtr
    Public mskeng As MaskEngine ' Provides access to all of the objects under its hierarchy
    Public msk As Mask ' Contains information about the geometry of the mask
    Public mskout As Mask ' Contains information about output polygons from boolean operations
    Public tmsk As Mask ' Contains work areas for driving join functions that was not used this version
    Public shps As Shapes 'Stores the current net information that was selected to work with
    Public shpsout As Shapes 'Provides space for intermediate step that is not used in this version
    Public tshps As Shapes 'Was not utilized in this version but initially developed as a temp filler for intermediate steps
    Public shp As Shape 'Allows user to reference the current shape being edited
    Public selected_name As String 'Stores the selected net's name


    Public span As span

End Class

' Declares the child controls and public state fields of a partial Windows Forms window class,
' with no logic of its own.
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Timers
Imports Microsoft.Win32
Namespace place_designators
Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer
    Private _captionLabel1 As System.Windows.Forms.Label
    Private _captionLabel2 As System.Windows.Forms.Label
    Private _captionLabel3 As System.Windows.Forms.Label
    Private _captionLabel4 As System.Windows.Forms.Label
    Private _captionLabel5 As System.Windows.Forms.Label
    Private _captionLabel6 As System.Windows.Forms.Label
    Private _captionLabel7 As System.Windows.Forms.Label
    Private _captionLabel8 As System.Windows.Forms.Label
    Private _captionLabel9 As System.Windows.Forms.Label
    Private _captionLabel10 As System.Windows.Forms.Label
    Private _captionLabel11 As System.Windows.Forms.Label
    Private _captionLabel12 As System.Windows.Forms.Label
    ''' <summary>
    ''' These text boxes are private and not declared WithEvents, so no Handles clause can bind
    ''' handlers to them; handlers would need AddHandler.
    ''' </summary>
    Private DistPastPartEdgeBox As System.Windows.Forms.TextBox
    Private MaxCrossDistBox As System.Windows.Forms.TextBox
    Private _captionLabel13 As System.Windows.Forms.Label
    Private _captionLabel14 As System.Windows.Forms.Label
    Private _captionLabel15 As System.Windows.Forms.Label
    Private _captionLabel16 As System.Windows.Forms.Label
    Private _minRefdesHeightBox As System.Windows.Forms.TextBox
    Private _captionLabel17 As System.Windows.Forms.Label
    Private _captionLabel18 As System.Windows.Forms.Label
    Private _captionLabel19 As System.Windows.Forms.Label
    Private MinSilkRefdesHeightBox As System.Windows.Forms.TextBox
    ''' <summary>
    ''' WithEvents lets methods in any part of this partial class attach to these controls' events
    ''' through Handles clauses.
    ''' </summary>
    Friend WithEvents chk_keep_on_top As CheckBox
    Friend WithEvents chk_quadrants_only As CheckBox
    Friend WithEvents ctrl_scan_steps As NumericUpDown
    Friend WithEvents lst_need_to_fix As ListView
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents chk_ignore_if_good As CheckBox
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents TextBox3 As TextBox

#Region "Variables"
    Public comp_orient As Integer   'orientation for component placement

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread unless its SynchronizingObject
    ''' is set, so handlers that touch controls must marshal back to the UI thread.
    ''' </summary>
    Public PlacementTimer As Timers.Timer
    Public t1_started As Boolean

    ''' <summary>
    ''' These public fields start as Nothing and 0, and any code holding the form can read or
    ''' overwrite them.
    ''' </summary>
    Public status_value As String
    Public pb_value As Integer

#End Region

End Class
End Namespace

Imports Pads.ApplicationWrapper
Imports Pads.Domain

Imports System.Drawing.Drawing2D
Imports System.Text ' required for string builder
Imports System.Math
Imports System.Environment ' required for path to program files and end of line character
Imports System.IO
Imports LogicNP.CryptoLicensing

Partial Public Class Main_Form
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer adds no non-visual components, so it must be
        ' checked. When disposing is False the call comes from the finalizer, and managed objects
        ' must not be touched then.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This must run even when components is Nothing, because the base form releases the window
        ' handle and the child controls.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' This is declared without WithEvents, so no Handles clause can attach to this group box,
    ''' unlike the controls around it.
    ''' </summary>
    Private grp_gate_removal As System.Windows.Forms.GroupBox
    Private textBox2 As TextBox
    Public dlg_folder As FolderBrowserDialog
    Public dlg_open As OpenFileDialog
    Public dlg_save As SaveFileDialog

    '##############################################################################################
    ' FILL THESE LISTS IN WITH DATA EVERY TIME THE BUTTON TO REFRESH IT IS PRESSED
    ' The assumption is that a user will always delete a net/userlayer or add one when Main_Form is showing
    ' Note that this is not validated

    ''' <summary>
    ''' Like any Boolean field, this starts as False until code sets it. Code reading nets_list
    ''' should not rely on that list before this flag is set.
    ''' </summary>
    Public nets_load_complete As Boolean

End Class

Namespace place_designators
''' <summary>
''' The names the program's files use but that stood nowhere: its title and settings folder, the
''' date formats of its date checks, the user layer it draws its own marks on, the name pattern
''' for parts and pins, and the side numbers.
''' </summary>
Public Module Module_Names
    ''' <summary>Caption of the program's messages and the name of its licence file.</summary>
    Public Const title_string As String = "Place Designator Strings"
    ''' <summary>The folder under LocalApplicationData that holds the licence file.</summary>
    Public Const company_name As String = "place_designators"
    ''' <summary>The layouts check_date and GetNistTime parse: "2023-01-01T07:59" and "15 Dec 2026".</summary>
    Public ReadOnly my_format As String() = {"yyyy-MM-dd'T'HH:mm", "dd MMM yyyy"}
    ''' <summary>The user layer the program draws its placement marks on (draw_text_rekt).</summary>
    Public Const assy_refdes_layer As String = "PTH_DESG_TMP"
    Public Const usrlyrnme As String = "PTH_DESG_TMP"
    Public Const userlayername As String = "PTH_DESG_TMP"
    ''' <summary>The name pattern that takes every part and every pin.</summary>
    Public Const proert_name As String = "*"

    ''' <summary>The side numbers the code uses: 1 top, 2 bottom.</summary>
    Public Enum lay_side
        col_top_side = 1
        col_bottom_side = 2
    End Enum
End Module

Partial Public Class Main_Form
    ''' <summary>txt_type values: 1 assembly, 2 silkscreen reference designators.</summary>
    Public Enum txt_types
        txt_assy_refdes = 1
        txt_silk_refdes = 2
    End Enum

    Private _interactiveTweakDlg As assyref_interactive

    ''' <summary>The interactive dialog, made again when the last one was closed.</summary>
    Public ReadOnly Property interactive_tweak_dlg As assyref_interactive
        Get
            If _interactiveTweakDlg Is Nothing OrElse _interactiveTweakDlg.IsDisposed Then _interactiveTweakDlg = New assyref_interactive()
            Return _interactiveTweakDlg
        End Get
    End Property
End Class
End Namespace

' Shows a help window for a directory lookup tool. One handler builds the usage instructions as a
' single string and puts it in the txt_1 text box. The other handler closes the form. The text is
' rebuilt each time the load handler runs, so any change to the wording belongs in that handler.
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.Collections.ArrayList
Imports System.Text
Imports System.IO
Imports Microsoft.Win32
Imports System.Math
Public Class frm_help

    ''' <summary>
    ''' Adds each paragraph to a StringBuilder and ends it with two vbCrLf so a blank line separates
    ''' paragraphs, then gives the finished string to txt_1 in one assignment.
    ''' </summary>
    Public Sub Frm_helpLoad(sender As Object, e As EventArgs)

        Dim tmp As New StringBuilder

        tmp.Append("This purpose of this tool is to make it fast and easy to look up phone numbers and email addresses. ")
        tmp.Append("It queries the corporate Directory Services (LDAP) database to get this information.")
        tmp.Append(vbCrLf & vbCrLf)

        tmp.Append("The search parameters are very flexible.  You can put in almost any combination of the first few letters of a person's first ")
        tmp.Append("and/or last name.  First name first or last name first; it doesn't matter.  Just start with the first letters.  If you put the ")
        tmp.Append("first name last, make sure you put a space between the first and last name. But if you are putting the first name (or letters from ")
        tmp.Append("it) you don't need to use the space.")
        tmp.Append(vbCrLf & vbCrLf)

        tmp.Append("For Example, any of the following will work to find John Smith:" & vbCrLf & vbCrLf)
        tmp.Append("smi j" & vbCrLf)
        tmp.Append("j smith" & vbCrLf)
        tmp.Append("jsmi" & vbCrLf)
        tmp.Append("JOHN SMITH")
        tmp.Append(vbCrLf & vbCrLf)

        tmp.Append("There are a few combinations that won't work, but it's fairly powerful.  Experiment a bit and you'll see how lazy you can be about what you type in to search for. ")
        tmp.Append(vbCrLf & vbCrLf)

        tmp.Append("After entering the text in the Search box, you can either hit the Enter key or push the GO button on the tool.  Both methods will launch the search. ")
        tmp.Append(vbCrLf & vbCrLf)

        tmp.Append("Now the fun doesn't stop when you get the results.  A single click in any cell of the results list will ")
        tmp.Append("copy the contents of that cell to the Window's Clipboard, so you can then paste it anywhere else you want to. ")
        tmp.Append("No need to right click and select Copy, or hit CTRL+C or anything.  Just one click, then paste elsewhere.")
        tmp.Append(vbCrLf & vbCrLf)

        tmp.Append("And if you want to send an email, double click the email address and a blank email to that person will start using your default email program.")


        tmp.Append(vbCrLf & vbCrLf)
        ' txt_1 gets its text only here, so anything appended after this line would never be
        ' shown.
        txt_1.Text = tmp.ToString

    End Sub

    Public Sub Cmd_closeClick(sender As Object, e As EventArgs)
        'This exits the form entirely
        Me.Close()

    End Sub


    ''' <summary>
    ''' InitializeComponent must run first so that txt_1 exists before Frm_helpLoad writes to it.
    ''' </summary>
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

End Class

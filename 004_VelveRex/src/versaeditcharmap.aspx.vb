Public Class versaeditcharmap
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'Build Character Map
        Dim intCount As Integer
        Dim strHTML As String = ""

        ' Builds 223 cells at 16 per row: 13 full rows plus 15 cells in the last row.
        For intCount = 0 To 222
            ' A row opens at indexes 0, 16, 32 and so on, and the check below closes it after 15,
            ' 31 and so on.
            If intCount Mod 16 = 0 Then
                strHTML = strHTML & "<TR>"
            End If

            strHTML = strHTML & "<TD BGCOLOR=#FFFFFF ALIGN=CENTER VALIGN=MIDDLE WIDTH=20 HEIGHT=20 NOWRAP " & _
                "onmouseover=this.style.cursor='default' " & _
                "onclick=" & Chr(34) & "cmdSelectCell(this, " & intCount & ");" & Chr(34) & ">" & _
                "<DIV ID=Layer" & intCount & ">" & _
                Chr(intCount + 33) & _
                "</DIV></TD>"

            If (intCount + 1) Mod 16 = 0 Then
                strHTML = strHTML & "</TR>"
            End If
        Next

        'Add the opening and closing table tags
        strHTML = "<table border=" & Chr(34) & "1" & Chr(34) & " cellpadding=" & Chr(34) & "4" & Chr(34) & " cellspacing=" & Chr(34) & "1" & Chr(34) & " " & _
            "width=" & Chr(34) & "100%" & Chr(34) & " bgcolor=" & Chr(34) & "#000000" & Chr(34) & " class=" & Chr(34) & "style1" & Chr(34) & ">" & _
            strHTML & "</table>"

        ltCharacterMap.Text = strHTML

        Page.DataBind()

    End Sub

End Class

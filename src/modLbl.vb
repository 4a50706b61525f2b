''' <summary>
''' Sets the text and visibility of the main form's progress label, treating any nonzero integer as
''' visible.
''' </summary>
Module modLbl

    Public Sub InitLbl()
        FrmMain.LblProgress.Text = ""
    End Sub
    Public Sub PutProgressBarMsg(ByVal strMsg As String)
        FrmMain.LblProgress.Text = strMsg
    End Sub
    Public Sub ControlVisibleProgressBarLabel(ByVal bVisible As Integer)
        FrmMain.LblProgress.Visible = CBool(bVisible)
    End Sub


End Module

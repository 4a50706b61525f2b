''' <summary>
''' Main window that passes its button clicks, menu click and timer ticks straight to job routines.
''' A Control-key flag makes double-clicking the progress label a hidden shortcut to the detailed
''' version message. Load closes the form when PrevInstance reports an earlier instance, and
''' otherwise runs the Init steps in a fixed order. Disposal ends the whole program.
''' </summary>
Public Class FrmMain
    ''' <summary>
    ''' 1 from a Control key-down until its key-up or a shortcut use, otherwise 0; no other values
    ''' are ever set.
    ''' </summary>
    Dim keyState As Integer = 0

    Private Sub FrmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case keyState
            Case 0
                ' Repeated key-downs while Control is held, and all other keys, leave the flag
                ' unchanged.
                If e.KeyCode = Keys.ControlKey Then
                    keyState = 1
                End If
        End Select
    End Sub

    Private Sub FrmMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case keyState
            Case 1
                If e.KeyCode = Keys.ControlKey Then
                    keyState = 0
                End If
        End Select
    End Sub

    Private Sub LblProgress_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblProgress.DoubleClick
        If keyState = 1 Then
            ' Cleared before the message, so each shortcut use needs a fresh Control press even if
            ' the key-up is never seen.
            keyState = 0
            SubMsg(MSG_GUI_DETAIL_VERSION)
        End If
    End Sub

    Private Sub BtnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnWrite.Click
        Btn_Update_Job()
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Btn_Exit_Job()
    End Sub

    Private Sub GUIVersionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GUIVersionToolStripMenuItem.Click
        SubMsg(MSG_GUI_VERSION)
    End Sub

    Private Sub TimWait_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimWait.Tick
        JobTimer()
    End Sub

    Private Sub FrmMain_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Ends here rather than in Btn_Exit_Job, whose FrmMain.Close() would make and close a new
        ' default instance of this disposed form, and so on without end.
        End
    End Sub

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' On this path no Init step runs; Disposed then ends the program.
        If PrevInstance() Then
            Me.Close()
            Exit Sub
        End If
        InitDefine()
        InitForm()
        InitBtn()
        InitTextBox()
        InitProgressBar()
        InitLbl()
        InitToolStrip()
        InitTimer()
    End Sub

End Class

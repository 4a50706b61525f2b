''' <summary>
''' Wraps the main form's progress bar, controlling its visibility, value and display style.
''' </summary>
Module modProgressBar

    Public Sub InitProgressBar()
        FrmMain.PrgBarUpdate.Visible = False
    End Sub
    Public Sub ControlVisibleProgressBar(ByVal bVisible As Boolean)
        FrmMain.PrgBarUpdate.Visible = bVisible
    End Sub

    Public Sub SetProgressBarValue(ByVal val As Integer)
        ' WinForms throws ArgumentOutOfRangeException if val lies outside the bar's Minimum to
        ' Maximum range.
        FrmMain.PrgBarUpdate.Value = val
    End Sub

    ''' <summary>
    ''' Codes other than the three STYLE_ constants leave the current style unchanged.
    ''' </summary>
    Public Sub ControlBarStyleProgressBar(ByVal style As Integer)
        Select Case style
            Case STYLE_BLOCKS
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Blocks
            Case STYLE_CONTINUOUTS
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Continuous
            Case STYLE_MARQUEE
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Marquee
        End Select
    End Sub


End Module

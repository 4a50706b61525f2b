Option Strict On
Option Explicit On
Module modToolStrip

    Public Sub InitToolStrip()

        FrmMain.GUIVersionToolStripMenuItem.Enabled = True

    End Sub

    Public Sub Tl_Gui_Version_Job()

        ' Called when the version entry is chosen; shows message 0.
        Call SubMsg(0)

    End Sub

End Module

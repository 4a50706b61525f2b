Option Strict On
Option Explicit On
Module modToolStrip

    Public Sub InitToolStrip()

        FrmMain.GUIVersionToolStripMenuItem.Enabled = True

    End Sub

    Public Sub Tl_Gui_Version_Job()

        ' Called when the version entry is chosen; shows the GUI version box.
        Call SubMsg(MSG_GUI_VERSION)

    End Sub

End Module

''' <summary>
''' Sets the IP box's initial fixed-width address and toggles whether the user can edit it.
''' </summary>
Module modTextBox
#Region "Subroutines and Functions"
    Public Sub InitTextBox()
        FrmMain.MaskedTxtIp.Text = "192.168.000.001"
    End Sub
    Public Sub ControlReadOnlyTextBox(ByVal bIp As Boolean)
        FrmMain.MaskedTxtIp.ReadOnly = bIp
    End Sub
#End Region

End Module

''' <summary>
''' The jobs a user starts from the window, each through the form's own handlers. Runs in name
''' order: the detail box is read before the Write job stores a destination.
''' </summary>
Public Class JobTests

    Private Const BOX_COMPLETE As String = "Firmware of DWR-R01D was updated in 1.10. "
    Private Const BOX_IPADDRESS As String = "Please confirm DWR-R01D which you input."
    Private Const BOX_TARGET As String = "Please identify connection between DWR-R01D and PC."
    Private Const BOX_UPDATE As String = "An error occurred during update."

    Private Shared Function DetailBox() As String
        Return Ui.Run(Sub()
                          Ui.Raise(Ui.Form, "OnKeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
                          Ui.Raise(Ui.Form.LblProgress, "OnDoubleClick", EventArgs.Empty)
                      End Sub).Single()
    End Function

    ''' <summary>Types ip into the box and presses Write; returns the boxes shown.</summary>
    Private Shared Function Write(ByVal ip As String) As List(Of String)
        Return Ui.Run(Sub()
                          Ui.Form.MaskedTxtIp.Text = ip
                          Ui.Form.BtnWrite.PerformClick()
                      End Sub)
    End Function

    ''' <summary>Presses Write for a stand-in on this machine; returns the one box shown.</summary>
    Private Shared Function WriteTo(ByVal device As Device) As String
        device.Start()
        Try
            Return Write("127.000.000.001").Single()
        Finally
            device.Stop()
        End Try
    End Function

    Private Shared Sub AssertButtonsBack()
        Assert.True(Ui.Form.BtnWrite.Visible AndAlso Ui.Form.BtnExit.Visible)
        Assert.False(Ui.Form.MaskedTxtIp.ReadOnly)
    End Sub

    <Fact>
    Public Sub A_WindowOpensWithTitleAndAddress()
        Ui.Run(Sub() Return)
        Assert.Equal("DWR-R01D Updater", Ui.Form.Text)
        Assert.Equal("192.168.000.001", Ui.Form.MaskedTxtIp.Text)
        Assert.Equal("Version", Ui.Form.HelpToolStripMenuItem.Text)
        AssertButtonsBack()
    End Sub

    <Fact>
    Public Sub B_GuiVersionMenuShowsVersionBox()
        Dim boxes = Ui.Run(Sub() Ui.Form.GUIVersionToolStripMenuItem.PerformClick())
        Assert.Equal({"DWR-R01D_Version 1.10 Updater"}, boxes)
    End Sub

    <Fact>
    Public Sub C_CtrlDoubleClickShowsDetailBoxOnlyWhileCtrlIsHeld()
        Assert.EndsWith("Destination: Nothing", DetailBox())
        ' The box clears the Ctrl state, and a key up clears it too.
        Assert.Empty(Ui.Run(Sub() Ui.Raise(Ui.Form.LblProgress, "OnDoubleClick", EventArgs.Empty)))
        Dim boxes = Ui.Run(Sub()
                               Ui.Raise(Ui.Form, "OnKeyDown", New KeyEventArgs(Keys.ControlKey))
                               Ui.Raise(Ui.Form, "OnKeyUp", New KeyEventArgs(Keys.ControlKey))
                               Ui.Raise(Ui.Form.LblProgress, "OnDoubleClick", EventArgs.Empty)
                           End Sub)
        Assert.Empty(boxes)
    End Sub

    <Fact>
    Public Sub D_WriteRejectsAnOctetOver255AndLeavesTheText()
        Assert.Equal({BOX_IPADDRESS}, Write("256.168.000.001"))
        Assert.Equal("256.168.000.001", Ui.Form.MaskedTxtIp.Text)
        AssertButtonsBack()
    End Sub

    <Fact>
    Public Sub E_WriteWithNothingListeningShowsTargetBox()
        Assert.StartsWith(BOX_TARGET, Write("127.000.000.001").Single())
        AssertButtonsBack()
    End Sub

    <Fact>
    Public Sub F_WriteToAnotherDeviceKindShowsTargetBox()
        Dim device As New Device("TX", 41)
        Assert.StartsWith(BOX_TARGET, WriteTo(device))
        AssertButtonsBack()
        Assert.All(device.MainCpuFlash.Read(&H80000, 1024), Sub(b) Assert.Equal(&HFF, b))
    End Sub

    <Fact>
    Public Sub G_WriteToAnUnknownChannelPlanShowsUpdateBox()
        Assert.StartsWith(BOX_UPDATE, WriteTo(New Device("RX", CH_PLAN_CE36)))
        AssertButtonsBack()
        Assert.EndsWith("Destination: Nothing", DetailBox())
    End Sub

    <Fact>
    Public Sub H_WriteUpdatesEveryImageAndTheDestination()
        Dim device As New Device("RX", CH_PLAN_U1416)
        Assert.StartsWith(BOX_COMPLETE, WriteTo(device))
        AssertButtonsBack()
        Images.AssertHolds(device.MainCpuFlash, TYPE_MAIN_CPU)
        Images.AssertHolds(device.RxEeprom, TYPE_CH_PLAN_U1424)
        Images.AssertHolds(device.FpgaFlash, TYPE_FPGA)
        Images.AssertHolds(device.RmCpuFlash, TYPE_RM_CPU)
        Assert.EndsWith("Destination: U1424", DetailBox())
    End Sub

    <Fact>
    Public Sub ExitEndsTheProgram()
        Using host As Process = Start("Tests.exe")
            Assert.True(host.WaitForExit(60000))
            Assert.Contains("shown: DWR-R01D Updater", host.StandardOutput.ReadToEnd())
            Assert.Equal(0, host.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub SecondCopyClosesItself()
        Dim updater As String = "DWRR01DUpdaterforUser.exe"
        Using first As Process = Start(updater)
            Try
                Assert.False(first.WaitForExit(5000))
                Using second As Process = Start(updater)
                    Assert.True(second.WaitForExit(60000))
                End Using
                Assert.False(first.HasExited)
            Finally
                first.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Starts exe from the build folder, not the runner's shadow copy, which lacks its config,
    ''' through a copy of the Mono runtime named after it, as the README's start command does, so
    ''' that the system lists the process under the program's name.
    ''' </summary>
    Private Shared Function Start(ByVal exe As String) As Process
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim runtime As String = IO.Path.Combine(folder, IO.Path.GetFileNameWithoutExtension(exe))
        If Not IO.File.Exists(runtime) Then IO.File.Copy("/usr/bin/mono-sgen", runtime)
        Dim info As New ProcessStartInfo(runtime, """" & IO.Path.Combine(folder, exe) & """")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Return Process.Start(info)
    End Function

End Class

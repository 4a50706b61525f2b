' Provides helpers for the update: checking and reformatting the fixed-width IP text from the
' masked box, finding firmware files in a package folder, and holding the chosen paths. It also
' supplies a byte comparison, a message-pumping wait, and routines that query the connected device
' for its type and channel-plan destination. CheckTarget and CheckDestination call device commands
' defined elsewhere, so they need a connection opened by ConnectTarget. GetDestination reads only
' the global WriteDestinationType and does not query the device.
Imports System.Diagnostics


Module modSub

    ''' <summary>
    ''' Written and read only through SetReadFilePath and GetReadFilePath; being a Structure, it is
    ''' copied in and out by value.
    ''' </summary>
    Private tReadFilePath As T_FILE_PATH
    Private chPlanFilePath(0) As String

    Public Function CheckIPAddress(ByVal strIP As String) As Boolean
        '******************************************************************
        '   FUNCTION : CheckIPAddress
        '   PARAMETER : strIP - IP Address
        '   RETURN    : True - Success, False - Failure
        '******************************************************************
        On Error GoTo CheckErr
        Dim oct1th As Integer = CInt(Mid(strIP, 1, 3))
        Dim oct2th As Integer = CInt(Mid(strIP, 5, 3))
        Dim oct3th As Integer = CInt(Mid(strIP, 9, 3))
        Dim oct4th As Integer = CInt(Mid(strIP, 13, 3))

        ' CONFIRM IP ADDRES EACH OCTET
        If (oct1th <= 255) AndAlso _
           (oct2th <= 255) AndAlso _
           (oct3th <= 255) AndAlso _
           (oct4th <= 255) Then
            Return True
        End If
CheckErr:
        Return False


    End Function
    Public Function CheckFilePath(ByVal strFilePath As String) As Boolean
        '******************************************************************
        '   FUNCTION : CheckFilePath
        '   PARAMETER : String File Path
        '   RETURN    : True - Success, False - Failure
        '******************************************************************
        On Error GoTo FilePathErr
        ' In VB, Nothing compares equal to "", so both null and empty paths fall through to False.
        If strFilePath = "" Then
        Else
            Return True
        End If
FilePathErr:
        Return False

    End Function

    ''' <summary>
    ''' Scans the folder's files and records the path of each name containing the main-CPU or
    ''' remote-CPU fragment. A name containing both counts as main CPU, because that test comes
    ''' first. A later match overwrites an earlier path but still adds to the count. Success
    ''' requires the count to equal TargetInfo.intFileNum.
    ''' </summary>
    Public Function CheckPackage(ByVal strFilePath As String, ByRef ptFileName As T_FILE_PATH) As Boolean
        '******************************************************************
        '   FUNCTION : CheckPackage 
        '   PARAMETER : strpath - String File Path
        '         ptFileName - REFERENCE PARAMRTER
        '   RETURN    : True - Success, False - Failure
        '******************************************************************
        Dim fileCount As Integer = 0
        Dim chPlanCount As Integer = 0
        Dim path As String = ""
        Dim mainCpuExist As Boolean = False
        Dim rmCpuExist As Boolean = False
        Dim fpgaExist As Boolean = False
        Dim chPlanExist As Boolean = False

        On Error GoTo CheckPackageErr
        ' Dir with a pattern starts the listing; each later Dir() with no argument returns the
        ' next name, and "" marks the end.
        path = Dir(strFilePath & "\*.*", FileAttribute.Normal)
        Do While path <> ""
            If InStr(1, path, TargetInfo.strMainCpu, CompareMethod.Text) Then
                ptFileName.mainCpu = strFilePath & "\" & path
                fileCount += 1
            ElseIf InStr(1, path, TargetInfo.strRmCpu, CompareMethod.Text) Then
                ptFileName.rmCpu = strFilePath & "\" & path
                fileCount += 1
            End If
            path = Dir()
        Loop

        ' CHECK COMPLETE
        If fileCount = TargetInfo.intFileNum Then
            ' On a count mismatch, ptFileName may still hold paths recorded during the scan.
            Return True
        End If

CheckPackageErr:
        Return False
    End Function

    Public Function GetReadFilePath() As T_FILE_PATH

        Return tReadFilePath

    End Function
    Public Sub SetReadFilePath(ByVal tFilePath As T_FILE_PATH)
        tReadFilePath = tFilePath

    End Sub

    Public Function TrimStrIp(ByVal strIP As String) As String
        Dim strOct1 As String = Mid(strIP, 1, 3)
        Dim strOct2 As String = Mid(strIP, 5, 3)
        Dim strOct3 As String = Mid(strIP, 9, 3)
        Dim strOct4 As String = Mid(strIP, 13, 3)
        Dim octVal1 As Integer = CInt(strOct1)
        Dim octVal2 As Integer = CInt(strOct2)
        Dim octVal3 As Integer = CInt(strOct3)
        Dim octVal4 As Integer = CInt(strOct4)

        strOct1 = CType(octVal1, String)
        strOct2 = CType(octVal2, String)
        strOct3 = CType(octVal3, String)
        strOct4 = CType(octVal4, String)

        Return strOct1 & "." & strOct2 & "." & strOct3 & "." & strOct4
    End Function

    ''' <summary>
    ''' Reads the same fixed-width positions and pads each octet to three digits. CInt ignores
    ''' spaces, so a field of "1  " becomes "001".
    ''' </summary>
    Public Function ZeroFillStrIp(ByVal strIP As String) As String
        Dim strOctet1 As String = Mid(strIP, 1, 3)
        Dim strOctet2 As String = Mid(strIP, 5, 3)
        Dim strOctet3 As String = Mid(strIP, 9, 3)
        Dim strOctet4 As String = Mid(strIP, 13, 3)
        Dim octetVal1 As Integer = CInt(strOctet1)
        Dim octetVal2 As Integer = CInt(strOctet2)
        Dim octetVal3 As Integer = CInt(strOctet3)
        Dim octetVal4 As Integer = CInt(strOctet4)

        Return octetVal1.ToString("D3") + "." + _
                 octetVal2.ToString("D3") + "." + _
                 octetVal3.ToString("D3") + "." + _
                 octetVal4.ToString("D3")

    End Function

    Public Sub InitForm()
        Dim strTitle As String = TargetInfo.strTarget + " Updater"
        FrmMain.Text = strTitle
    End Sub

    ''' <summary>
    ''' Compares the first len bytes of both arrays. A len of 0 or less gives True, and an index
    ''' past either array's end is trapped and gives False.
    ''' </summary>
    Public Function VbMemCmp(ByVal data1() As Byte, _
                             ByVal data2() As Byte, _
                             ByVal len As Integer) As Boolean

        VbMemCmp = False
        On Error GoTo CmpChk
        Dim i As Integer
        For i = 0 To len - 1
            If data1(i) <> data2(i) Then GoTo CmpChk
        Next i
        VbMemCmp = True
        Exit Function
CmpChk:
        Return False
    End Function
    ''' <summary>
    ''' Resets the counter behind GetTimWait and pumps UI messages until that counter reaches
    ''' waitSec; the loop body runs at least once, and other form events may run during the wait.
    ''' </summary>
    Public Sub SoftWait(ByVal waitSec As Integer)
        Call ClrTimWait()
        Do
            Application.DoEvents()
        Loop While waitSec > GetTimWait()
    End Sub

    ''' <summary>
    ''' Asks the main CPU for its boot version block and accepts the device when characters 12 and
    ''' 13 of that text equal strTargetKind. Returns False if the command fails.
    ''' </summary>
    Public Function CheckTarget() As Boolean
        '******************************************************************
        '   FUNCTION : CheckTarget
        '   COMMENT  : Check whether target is DR-36
        '   RETURN   : True - Success, False -Failure
        '******************************************************************
        Dim blRet As Boolean = False
        ' Declared with upper bound 16, so it holds 17 bytes; only indexes 0 to 15 are turned into
        ' text.
        Dim bufData(16) As Byte

        If CmdMainCpuBootVersionInfo(bufData) = False Then
            Return False
        End If


        Dim strInfo As String = ""

        For index As Integer = 0 To 15
            strInfo += Chr(bufData(index))
        Next

        ' Mid is 1-based, so this compares bytes 11 and 12 of the buffer.
        If (Mid(strInfo, 12, 2) = strTargetKind) Then
            blRet = True
        Else
            blRet = False
        End If
        Return blRet

    End Function

    ''' <summary>
    ''' Finds the device's channel plan in two EEPROM reads. The page at &amp;H200 holds a pointer
    ''' in its bytes 1 and 2; the page at that pointer holds the plan code in byte 1. pIntType is
    ''' written only when the code is recognised, and any failed read returns False.
    ''' </summary>
    Public Function CheckDestination(ByRef pIntType As Integer) As Boolean

        Dim ret As Boolean = False
        Dim tmpCode As Long
        Dim tData(0) As T_DATA

        ReDim tData(0).data(RX_EEPROM_PAGE_SIZE - 1)
        tData(0).address = &H200

        If CmdTestReadRxEepromPage(tData(0)) = False Then
            Return False
        Else
            ' The pointer is little-endian: data(1)=&H40 and data(2)=&H02 give &H240, which is
            ' 576.
            tmpCode = tData(0).data(1) + tData(0).data(2) * 256
            tData(0).address = tmpCode
            If CmdTestReadRxEepromPage(tData(0)) = False Then
                GoTo DestinationError
            Else


                ' Only the first code of each family (CE33, CE42, CE51, CE62, U1416, U3032, U4244,
                ' J1) is matched; other codes, such as CE36 or J2, fall to Case Else and return
                ' False.
                Select Case tData(0).data(1)

                    Case CH_PLAN_CE33
                        pIntType = TYPE_CH_PLAN_CE3338
                        ret = True
                    Case CH_PLAN_CE42
                        pIntType = TYPE_CH_PLAN_CE4248
                        ret = True
                    Case CH_PLAN_CE51
                        pIntType = TYPE_CH_PLAN_CE5157
                        ret = True
                    Case CH_PLAN_CE62
                        pIntType = TYPE_CH_PLAN_CE6267
                        ret = True
                    Case CH_PLAN_U1416
                        pIntType = TYPE_CH_PLAN_U1424
                        ret = True
                    Case CH_PLAN_U3032
                        pIntType = TYPE_CH_PLAN_U3040
                        ret = True
                    Case CH_PLAN_U4244
                        pIntType = TYPE_CH_PLAN_U4250
                        ret = True
                    Case CH_PLAN_J1
                        pIntType = TYPE_CH_PLAN_J1234B
                        ret = True
                    Case Else
                        ret = False
                End Select
                Return ret
            End If
        End If

DestinationError:
        Return False

    End Function

    ''' <summary>
    ''' Turns the stored destination type into display text; an unset value (255) or any value other
    ''' than a channel-plan type gives "Nothing".
    ''' </summary>
    Public Function GetDestination() As String
        Dim destination As String = ""

        ' GET DESTINATION
        Select Case WriteDestinationType
            Case TYPE_CH_PLAN_CE3338
                destination = "CE3338"
            Case TYPE_CH_PLAN_CE4248
                destination = "CE4248"
            Case TYPE_CH_PLAN_CE5157
                destination = "CE5157"
            Case TYPE_CH_PLAN_CE6267
                destination = "CE6267"
            Case TYPE_CH_PLAN_U1424
                destination = "U1424"
            Case TYPE_CH_PLAN_U3040
                destination = "U3040"
            Case TYPE_CH_PLAN_U4250
                destination = "U4250"
            Case TYPE_CH_PLAN_J1234B
                destination = "J1234B"
            Case Else
                destination = "Nothing"

        End Select

        Return destination

    End Function
    ''' <summary>
    ''' The current process is included in the count, so True means at least one other process
    ''' shares its name.
    ''' </summary>
    Public Function PrevInstance() As Boolean
        Dim instanceName As String = Process.GetCurrentProcess.ProcessName
        Dim rtnBuf As Boolean = False
        If Process.GetProcessesByName(instanceName).Length > 1 Then
            rtnBuf = True
        End If
        PrevInstance = rtnBuf

    End Function

End Module

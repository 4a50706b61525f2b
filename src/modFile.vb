' Loads firmware data as an array of text lines, either from a file on disk or from text resources
' built into the application. For resources, the line set is chosen by a TYPE_ destination code.
' Both functions report failure by returning False rather than raising.
Imports System.IO

Module modFile

    ''' <summary>
    ''' Reads every line of the file, with line endings removed by File.ReadAllLines; on any error
    ''' pStrFile is left as it was and False is returned.
    ''' </summary>
    Public Function ReadFile(ByVal type As Integer, _
                                ByVal strFilePath As String, _
                                ByRef pStrFile() As String) As Boolean

        '******************************************************************
        '   FUNCTION : ReadFile
        '   PARAMETER FFile Read 
        '   RETURN   : True - Success, False - Failure
        '******************************************************************
        On Error GoTo ReadErr
        pStrFile = File.ReadAllLines(strFilePath)
        Return True
ReadErr:
        Return False

    End Function
    ''' <summary>
    ''' Maps a TYPE_ code to one embedded text resource and returns it split into lines. An unknown
    ''' code returns False with pStrResource untouched.
    ''' </summary>
    Public Function ReadResource(ByVal type As Integer, _
                                 ByRef pStrResource As String()) As Boolean

        Dim stResource As String = ""
        Dim bComplete As Boolean = False

        On Error GoTo ReadErr
        Select Case type
            Case TYPE_MAIN_CPU
                stResource = My.Resources.Resource1.DWR_R01D_CPU_V1_10_110128A
                bComplete = True

            Case TYPE_FPGA
                stResource = My.Resources.Resource1.DWR_R01D_FPGA_100205A
                bComplete = True

            Case TYPE_RM_CPU
                stResource = My.Resources.Resource1.DWR_R01D_RM_110121A
                bComplete = True

            Case TYPE_CH_PLAN_CE3338
                stResource = My.Resources.Resource1.Channel_Plan_CE33_38__V2_100825A
                bComplete = True

            Case TYPE_CH_PLAN_CE4248
                stResource = My.Resources.Resource1.Channel_Plan_CE42_48__V2_100517A
                bComplete = True

            Case TYPE_CH_PLAN_CE5157
                stResource = My.Resources.Resource1.Channel_Plan_CE51_57__V2_100825A
                bComplete = True

            Case TYPE_CH_PLAN_CE6267
                stResource = My.Resources.Resource1.Channel_Plan_CE62_67__V2_091120A
                bComplete = True

            Case TYPE_CH_PLAN_U1424
                stResource = My.Resources.Resource1.Channel_Plan_U14_25__V2_091120A
                bComplete = True

            Case TYPE_CH_PLAN_U3040
                stResource = My.Resources.Resource1.Channel_Plan_U30_41__V2_091124A
                bComplete = True

            Case TYPE_CH_PLAN_U4250
                stResource = My.Resources.Resource1.Channel_Plan_U42_51__V2_091120A
                bComplete = True

            Case TYPE_CH_PLAN_J1234B
                stResource = My.Resources.Resource1.Channel_Plan_J_1234B__V2_091211A
                bComplete = True

            Case Else
                bComplete = False

        End Select

        If bComplete = True Then
            Application.DoEvents()
            ' Splitting on vbCrLf leaves one extra element after a trailing CRLF; for "A" CRLF "B"
            ' CRLF the result is {"A","B",""}.
            pStrResource = Split(stResource, vbCrLf)
            Application.DoEvents()
            Dim tmpSize As Long = UBound(pStrResource)
            Application.DoEvents()
            ' Shrinks the array by one element to drop that last entry; in the example UBound is
            ' 2, so it becomes {"A","B"}.
            ReDim Preserve pStrResource(tmpSize - 1)
            Application.DoEvents()
        End If

        Return bComplete
ReadErr:
        Return False
    End Function
End Module

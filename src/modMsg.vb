''' <summary>
''' Shows the updater's message boxes: SubMsg turns an MSG_ code into text and an icon style, then
''' displays it under the main form's caption.
''' </summary>
Module modMsg
#Region "Subroutines and Functions"

    ''' <summary>
    ''' Returns True after the box is closed and False only if building or showing it raises. An
    ''' unlisted code falls through the Select with an empty message and the default style value 0,
    ''' which is OkOnly.
    ''' </summary>
    Public Function SubMsg(ByVal intMsg As Integer) As Boolean
        '******************************************************************
        '   FUNCTION : SubMsg
        '   PARAMETER : Integer
        '   RETURN    : True - Success, False - Failure
        '******************************************************************
        Dim msgType As MsgBoxStyle
        On Error GoTo SubErr
        Dim strMsgTitle As String
        Dim strMsg As String = ""
        Dim strDestination As String = ""

        ' SET MESSAGE TITLE
        strMsgTitle = FrmMain.Text

        Select Case intMsg
            Case MSG_GUI_VERSION

                strMsg = "DWR-R01D_Version 1.10 Updater"
                msgType = MsgBoxStyle.OkOnly

            Case MSG_APL_VERSION
                'INTERVAL LINE BREAK
                strMsg += vbCrLf
                ' The version globals are written elsewhere; before they are set they print as
                ' empty text.
                strMsg += "Package Version:  " & PackageVersion
                strMsg += vbCrLf
                strMsg += vbCrLf
                strMsg += "MainCpu:  " & MainCpuVersion
                strMsg += vbCrLf
                strMsg += vbCrLf
                strMsg += "RemoteCpu:  " & RemoteCpuVersion
                msgType = MsgBoxStyle.OkOnly

            Case MSG_COMPLETE
                strMsg = "Firmware of DWR-R01D was updated in 1.10. "
                strMsg += vbCrLf
                strMsg += "Please confirm a version of DWR-R01D from VERSION of the UTILITY menu."
                msgType = MsgBoxStyle.Information


            Case MSG_ERR_IPADDRESS
                strMsg = "Please confirm DWR-R01D which you input."
                msgType = MsgBoxStyle.Critical

            Case MSG_ERR_TARGET

                strMsg = "Please identify connection between DWR-R01D and PC."
                strMsg += vbCrLf
                strMsg += "Or please confirm whether IP address of DWR-R01D accords with IP address which you input."
                strMsg += vbCrLf
                strMsg += "Or after rebooting DWR-R01D, please update it again."
                msgType = MsgBoxStyle.Critical

            Case MSG_ERR_UPDATE
                strMsg = "An error occurred during update. After rebooting DWR-R01D, please update it again."
                msgType = MsgBoxStyle.Critical


            Case MSG_ERR_BOOT
                strMsg = "DWR-R01D may work in Boot Mode. "
                strMsg += vbCrLf
                strMsg += "Please try it again after update was completed."
                msgType = MsgBoxStyle.Critical

            Case MSG_GUI_DETAIL_VERSION

                strMsg = "DWR-R01D Version 1.10 Updater" & vbCrLf & vbCrLf
                strMsg += "GUI Version: 1.00" & vbCrLf & vbCrLf
                strMsg += "Date: 110224A" & vbCrLf & vbCrLf
                strMsg += "Destination: "
                ' The destination text comes from WriteDestinationType, so it reads "Nothing"
                ' until a destination type has been stored.
                strDestination = GetDestination()
                strMsg += strDestination

                msgType = MsgBoxStyle.OkOnly

        End Select

        ' MsgBox is modal, so the caller does not continue until the user closes the box.
        MsgBox(strMsg, msgType, strMsgTitle)

        Return True
SubErr:
        Return False

    End Function
#End Region


End Module

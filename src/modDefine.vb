' Collects the constants, structures and shared state used by the updater's other modules. These
' cover firmware file-name fragments, MSG_ codes turned into text by SubMsg, TYPE_ codes chosen by
' CheckDestination and consumed by ReadResource and GetDestination, and channel-plan codes read
' back from the device's EEPROM. It also holds packet and command bytes, wait counts for SoftWait,
' and TCP timeouts. TargetInfo is empty until InitDefine runs, so InitDefine must come before
' InitForm or CheckPackage, which read it. WriteDestinationType and the three version strings are
' globals that other code writes and the message routines read.
Imports System.Net.Sockets

Module modDefine

    '*******************************************************************************
    '   Package INFORMATION
    '*******************************************************************************
    ' FOR TARGET
    Public Const strTargetKind As String = "RX"
    ''' <summary>
    ''' InitForm builds the window title from this value by appending " Updater".
    ''' </summary>
    Public Const STR_TARGET As String = "DWR-R01D"
    Public Const STR_GUI_VERSION As String = "1.00"
    Public Const STR_EMBEDDED_PACKAGE_VERSION As String = "1.10"
    Public Const STR_DATE As String = "110224A"
    ''' <summary>
    ''' CheckPackage matches this and STR_DWR_R01D_RM_CPU (through TargetInfo) as case-insensitive
    ''' substrings of file names, not as whole names.
    ''' </summary>
    Public Const STR_DWR_R01D_MAIN_CPU As String = "DWR-R01D_CPU"
    Public Const STR_FPGA As String = "DWR-R01D_FPGA"
    Public Const STR_DWR_R01D_RM_CPU As String = "DWR-R01D_RM"
    Public Const STR_CHANNEL_PLAN_HEAD As String = "Channel_Plan_"

    ''' <summary>
    ''' CheckPackage reports success only when its count of matched files equals this value, copied
    ''' into TargetInfo.intFileNum by InitDefine.
    ''' </summary>
    Public Const DWR_R01D_FILE_NUM As Integer = 4

    '*******************************************************************************
    '   MESSAGE
    '*******************************************************************************
    Public Const _
    MSG_GUI_VERSION = 0, _
    MSG_COMPLETE = 1, _
    MSG_APL_VERSION = 5, _
    MSG_GUI_DETAIL_VERSION = 10, _
    MSG_ERR_IPADDRESS = 128, _
    MSG_ERR_TARGET = 140, _
    MSG_ERR_UPDATE = 141, _
    MSG_ERR_BOOT = 142

    '*******************************************************************************
    '   DR-36 SPECIFIC DEFINITION
    '*******************************************************************************
    Public Const STR_UPDATER As String = "Updater"
    ' COMMON DEFINITION FOR ALL DR-36 TARGETS
    Public Enum E_CMD_RET As Short
        E_ACK = 0
        E_NAK = 1
        E_NG = 2
    End Enum


    ' TARGET File DEFINITION
    Public Structure T_FILE_PATH
        ''' <summary>
        ''' Each field holds a full path, folder plus "\" plus file name, as CheckPackage builds it;
        ''' a field stays Nothing if no file matched.
        ''' </summary>
        Dim mainCpu As String
        Dim rmCpu As String
    End Structure
    ' TARGET FILE INFORMATION
    Public TargetInfo As T_TARGET_INFO

    ''' <summary>
    ''' A Structure, so TargetInfo is stored inline and copies of it are independent values.
    ''' </summary>
    Public Structure T_TARGET_INFO
        Dim strTarget As String
        Dim strVersion As String
        Dim strMainCpu As String
        Dim strRmCpu As String
        Dim strFpga As String
        Dim intFileNum As Integer
        ''' <summary>
        ''' InitDefine does not set this field or strAplVer, so they stay Nothing unless other code
        ''' fills them.
        ''' </summary>
        Dim strBootVer As String   ' LOADED BOOT VERSION
        Dim strAplVer As String     ' LOADED APPLICATION VERSION
    End Structure

    ''' <summary>
    ''' Copies the package constants into TargetInfo; call it once at startup, before any routine
    ''' that reads TargetInfo.
    ''' </summary>
    Public Sub InitDefine()


        TargetInfo.strTarget = STR_TARGET

        TargetInfo.strVersion = STR_GUI_VERSION

        TargetInfo.strMainCpu = STR_DWR_R01D_MAIN_CPU

        TargetInfo.strFpga = STR_FPGA


        TargetInfo.strRmCpu = STR_DWR_R01D_RM_CPU
       
        TargetInfo.intFileNum = DWR_R01D_FILE_NUM


    End Sub


    '   TARGET DESTINATION DEFINITION ( alphabet order )
    Public Const _
    TYPE_MAIN_CPU As Short = 0, _
    TYPE_FPGA As Short = 2, _
    TYPE_RM_CPU As Short = 3, _
    TYPE_CH_PLAN_CE3338 As Short = 10, _
    TYPE_CH_PLAN_CE4248 As Short = 11, _
    TYPE_CH_PLAN_CE5157 As Short = 12, _
    TYPE_CH_PLAN_CE6267 As Short = 13, _
    TYPE_CH_PLAN_U1424 As Short = 14, _
    TYPE_CH_PLAN_U3040 As Short = 15, _
    TYPE_CH_PLAN_U4250 As Short = 16, _
    TYPE_CH_PLAN_J1234B As Short = 17

    ''' <summary>
    ''' 255 matches none of the TYPE_ constants, so GetDestination returns "Nothing" until a
    ''' destination has been stored here.
    ''' </summary>
    Public WriteDestinationType As Integer = 255

    ' CHANNEL PLAN CODE DEFINITIONS ( alphabet order )
    Public Const _
    CH_PLAN_CE33 As Short = 41, _
    CH_PLAN_CE36 As Short = 42, _
    CH_PLAN_CE38 As Short = 43, _
    CH_PLAN_CE42 As Short = 37, _
    CH_PLAN_CE45 As Short = 38, _
    CH_PLAN_CE48 As Short = 39, _
    CH_PLAN_CE51 As Short = 45, _
    CH_PLAN_CE54 As Short = 46, _
    CH_PLAN_CE57 As Short = 47, _
    CH_PLAN_CE62 As Short = 33, _
    CH_PLAN_CE67 As Short = 35, _
    CH_PLAN_U1416 As Short = 25, _
    CH_PLAN_U1820 As Short = 26, _
    CH_PLAN_U2224 As Short = 27, _
    CH_PLAN_U3032 As Short = 17, _
    CH_PLAN_U3436 As Short = 18, _
    CH_PLAN_U3840 As Short = 19, _
    CH_PLAN_U4244 As Short = 20, _
    CH_PLAN_U4648 As Short = 21, _
    CH_PLAN_U5052 As Short = 22, _
    CH_PLAN_J1 As Short = 65, _
    CH_PLAN_J2 As Short = 66, _
    CH_PLAN_J3 As Short = 68, _
    CH_PLAN_J4 As Short = 72, _
    CH_PLAN_JB As Short = 3

    ''' <summary>
    ''' These three strings are shown by SubMsg for MSG_APL_VERSION; while unset they are Nothing
    ''' and appear as blanks, because VB concatenation treats Nothing as an empty string.
    ''' </summary>
    Public PackageVersion As String
    Public MainCpuVersion As String
    Public RemoteCpuVersion As String

    '*******************************************************************************
    '   COMMAND CONSTANTS
    '*******************************************************************************
    Public Const _
    PACKET_KIND_R01DGUI_R01D As Byte = 1, _
    PACKET_KIND_R01D_PRODUCTION As Byte = 3, _
    PACKET_CH As Byte = 0, _
    PACKET_READ As Byte = 0, _
    PACKET_WRITE As Byte = 1, _
    CMD_DETECT_DEVICE As Byte = 10, _
    CMD_CONNECTION_REQUEST As Byte = 11, _
    CMD_MAIN_CPU_VERSION As Byte = 115, _
    CMD_REMOTE_CPU_VERSION As Byte = 117, _
    DATA_DUMMY As Byte = 255, _
    CHECK_SUM_DUMMY As Byte = 170, _
    CHECK_SUM_SIZE As Byte = 2

    '*******************************************************************************
    '   TARGET SPECIFIC DEFINITION
    '*******************************************************************************
    ' UPDATE KIND AND SIGNATURE
    Public Const _
    VERIFY_MAIN_CPU As Short = 0, _
    VERIFY_FPGA As Short = 1, _
    VERIFY_RM_CPU As Short = 2, _
    VERIFY_CH_PLAN As Short = 3


    ' UPDATE KIND MESSAGE
    Public Const _
    UPDATE_MSG_TYPE_MAIN_CPU As String = "MAIN CPU Update :", _
    UPDATE_MSG_TYPE_FPGA As String = "FPGA Update :", _
    UPDATE_MSG_TYPE_RM_CPU As String = "Remote CPU Update :", _
    UPDATE_MSG_TYPE_CH_PLAN As String = "Channel plan Update :", _
    UPDATE_MSG_ERASE As String = "Erasing old data ...", _
    UPDATE_MSG_WRITE As String = "Writing update data ...", _
    UPDATE_MSG_READ As String = "Reading update data ...", _
    UPDATE_MSG_VERIFY As String = "Verifying update data ...", _
    UPDATE_MSG_ENTER_BOOT As String = "Entring to boot loader mode ...", _
    UPDATE_MSG_RESET As String = "Now reseting  ...", _
    UPDATE_MSG_TCP_CONECT As String = "Now TCP connecting ...", _
    UPDATE_MSG_PREPARE_FPGA As String = "Now preparing for FPGA Update ..."


    ' FLASH PAGE SIZE
    Public Const _
   CFG_PAGE_SIZE As Integer = 256, _
   RM_CPU_PAGE_SIZE As Integer = 256, _
   RX_EEPROM_PAGE_SIZE As Integer = 32


    ' FLASH IDENTIFIER DEFINITIONS
    Public Const _
   CMD_CFG_FLASH_TYPE_READ As Byte = 0, _
   CMD_CFG_FLASH_SECTOR_ERASE As Byte = 1, _
   CMD_CFG_FLASH_BULK_ERASE As Byte = 2, _
   CMD_CFG_FLASH_PAGE_PROGRAM As Byte = 3, _
   CMD_CFG_FLASH_PAGE_READ As Byte = 4, _
   CMD_RM_CPU_TYPE_READ As Byte = 0, _
   CMD_RM_FLASH_BULK_ERASE As Byte = 1, _
   CMD_RM_FLASH_PAGE_PROGRAM As Byte = 2, _
   CMD_RM_FLASH_PAGE_READ As Byte = 3, _
   CMD_TEST_READ_MAIN_CPU_VERSION As Byte = 0, _
   CMD_TEST_READ_RM_CPU_VERSION As Byte = 2, _
   CMD_TEST_READ_CPU_EEPROM_PAGE As Byte = 3, _
   CMD_TEST_WRITE_CPU_EEPROM_PAGE As Byte = 4, _
   CMD_TEST_READ_RX_EEPROM_PAGE As Byte = 5, _
   CMD_TEST_WRITE_RX_EEPROM_PAGE As Byte = 6

    ''' <summary>
    ''' Each command group numbers its codes from 0, so the same byte value (0, for example) appears
    ''' in several groups; a code identifies a command only together with the target it is sent to.
    ''' </summary>
    Public Const _
   CMD_MAIN_CPU_FLASH_SECTOR_ERASE As Byte = 0, _
   CMD_MAIN_CPU_FLASH_PAGE_WRITE As Byte = 1, _
   CMD_MAIN_CPU_FLASH_PAGE_READ As Byte = 2, _
   CMD_MAIN_CPU_FLASH_WORD_WRITE As Byte = 3, _
   CMD_MAIN_CPU_FLASH_WORD_READ As Byte = 4, _
   CMD_MAIN_CPU_REBOOT_REQUEST As Byte = 5, _
   CMD_MAIN_CPU_ENTER_SELF_PROGRAM As Byte = 6, _
   CMD_MAIN_CPU_BOOT_VERSION_INFO As Byte = 7

    ' APPLICATION FLASH SECTOR DEFINITION DR-36
    Public Const _
   START_SECTOR_AREA As Byte = 8, _
   END_SECTOR_AREA As Byte = 32, _
   START_SECTOR_NUMBER As Byte = 0, _
   END_SECTOR_NUMBER As Byte = 15, _
   WAIT_2SEC As Integer = 1, _
   WAIT_3SEC As Integer = 2, _
   WAIT_5SEC As Integer = 4

    '   2410 EEPROM DEFINITION
    Public Const APL_START_ADDRESS As Long = &HC080000
    Public Const APL_ADDRESS_MASK As Long = &HFFFC00

    '*******************************************************************************
    '   ETHERNET DEFINITIONS
    '*******************************************************************************
    '   TARGET NETWORK INFORMATION
    Public Const _
    PACKET_KIND As Byte = 1, _
    TARGET_FPGA_CFG As Byte = 1, _
    TARGET_RM_FLASH As Byte = 2, _
    TARGET_TEST As Byte = 3, _
    TARGET_MAIN_CPU As Byte = 5

    ' MAXIMUM RECEPTION WAITTIME
    Public Const _
    TCP_SEND_TIMEOUT As Integer = 10000, _
    TCP_RCV_TIMEOUT As Integer = 10000

    ' PROGRESSBAR CONTROL ID
    Public Const _
    STYLE_BLOCKS As Integer = 1, _
    STYLE_CONTINUOUTS As Integer = 2, _
    STYLE_MARQUEE As Integer = 3

    '*******************************************************************************
    '   DATA FORMAT
    '*******************************************************************************
    Public Const _
    FORM_TYPE_MAIN As Integer = 0

    ''' <summary>
    ''' ConnectTarget gives up once its failed-ping counter has reached this value; with 5, that is
    ''' six failed pings separated by five SoftWait(WAIT_2SEC) pauses.
    ''' </summary>
    Public Const MAX_CONNECT_CNT As Integer = 5

    ' SEND RECEIVE BUFFER
    Public Structure T_DATA
        ''' <summary>
        ''' CheckDestination uses this type for EEPROM page reads: address selects the page, and
        ''' data must be sized by the caller (RX_EEPROM_PAGE_SIZE bytes) before the read fills it.
        ''' </summary>
        Dim address As Long
        Dim size As Integer
        Dim data() As Byte
    End Structure

End Module

Option Explicit On



''' <summary>
''' UI side of the update job. The job hides both buttons and locks the address box while it runs.
''' Every exit from Btn_Update_Job shows the buttons again and unlocks the box.
''' </summary>
Module modBtn

    '/**
    ' * @fn         Function Btn_Update_Job()
    ' * @brief      ダウンロードボタン押下イベント
    ' * @param      なし
    ' * @return     なし
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Sub Btn_Update_Job()
        ' Runs the update in a fixed order: IP check, connect, target check, boot entry,
        ' destination check, main CPU, channel plan, FPGA, removable-module CPU, then reboot. Any
        ' failed step jumps straight to PROC_ERR, so all later writes and the reboot are skipped.
        ' SubMsg receives 128 for a rejected address, 140 for a connect or target-check failure,
        ' 141 for any failure from boot entry on, and 1 on success.
        Dim intReturnNumber As Integer
        ' Copied to WriteDestinationType only when CheckDestination returns True. It holds 255
        ' until then.
        Dim intDestinationType As Integer

        '初期化
        intDestinationType = 255

        ' A runtime error reaches PROC_ERR with intReturnNumber still at its Integer default of 0,
        ' so SubMsg is then called with 0 rather than one of the codes below.
        On Error GoTo PROC_ERR

        ' Both the success path and PROC_ERR release this lock, so any new exit from this sub must
        ' also call ControlReadOnlyTextBox(False).
        Call ControlReadOnlyTextBox(True)

        FrmMain.LblIp.Focus()
        If Not CheckIPAddress(FrmMain.MaskedTxtIp.Text) Then
            intReturnNumber = MSG_ERR_IPADDRESS
            GoTo PROC_ERR
        Else
            ' The box text is rewritten only after CheckIPAddress accepts it. A rejected entry is
            ' left exactly as typed.
            FrmMain.MaskedTxtIp.Text = ZeroFillStrIp(FrmMain.MaskedTxtIp.Text)
        End If

        Call ControlVisibleBtn(False, False)

        Call PutProgressBarMsg(UPDATE_MSG_TCP_CONECT)
        Call ControlBarStyleProgressBar(STYLE_MARQUEE)
        Call ControlVisibleProgressBar(True)

        If Not ConnectTarget() Then
            Call ControlVisibleBtn(True, True)
            Call ControlVisibleProgressBar(False)
            intReturnNumber = MSG_ERR_TARGET
            GoTo PROC_ERR
        End If

        ' The connection is already open here, so a failed target check closes it before reporting
        ' 140.
        If Not CheckTarget() Then
            'TCPクローズ処理
            Call DisconnectTarget()
            intReturnNumber = MSG_ERR_TARGET
            GoTo PROC_ERR
        End If

        'ブード中のため遷移が必要
        If Not BootEntryJob(FORM_TYPE_MAIN) Then
            intReturnNumber = MSG_ERR_UPDATE
            GoTo PROC_ERR
        End If

        '書き込み先チェック
        If CheckDestination(intDestinationType) Then
            WriteDestinationType = intDestinationType
        Else
            intReturnNumber = MSG_ERR_UPDATE
            GoTo PROC_ERR
        End If

        'メインCPU-Fのアップデート
        If Not Update_MainCPU() Then
            intReturnNumber = MSG_ERR_UPDATE
            GoTo PROC_ERR
        End If

        ''チャンネルプランのアップデート
        If Not Update_Ch_Plan() Then
            intReturnNumber = MSG_ERR_UPDATE
            GoTo PROC_ERR
        End If
        ''FPGAアップデートの準備
        Call PutProgressBarMsg(UPDATE_MSG_PREPARE_FPGA)
        Call ControlBarStyleProgressBar(STYLE_MARQUEE)

        'FPGAのアップデート
        If Not Update_FPGA() Then
            intReturnNumber = MSG_ERR_UPDATE
            GoTo PROC_ERR
        End If

        'RM-CPUのアップデート
        If Not Update_Rm_CPU() Then
            intReturnNumber = MSG_ERR_UPDATE
            GoTo PROC_ERR
        End If

        'ブード処理を抜ける為、リブートが必要
        If Not RebootJob(FORM_TYPE_MAIN) Then
            intReturnNumber = MSG_ERR_UPDATE
            GoTo PROC_ERR
        End If

        ' Reached only when every write and the reboot request succeeded. RebootJob has already
        ' closed the connection.
        Call PutProgressBarMsg("")
        Call ControlVisibleProgressBar(False)

        Call ControlVisibleBtn(True, True)

        Call SubMsg(MSG_COMPLETE)

        Call ControlReadOnlyTextBox(False)

        Exit Sub

PROC_ERR:
        ' A step that fails after connecting leaves the connection open; it is closed here.
        If IsConnect() Then Call DisconnectTarget()

        Call ControlReadOnlyTextBox(False)

        Call PutProgressBarMsg("")

        Call ControlVisibleProgressBar(False)

        Call ControlVisibleBtn(True, True)

        Call SubMsg(intReturnNumber)

    End Sub

    '/**
    ' * @fn         Function BootEntryJob(ByVal intFormType As Integer) As Boolean
    ' * @brief      ブード準備
    ' * @param      intFormType - [I]ブードモード起動メニュータイプ
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function BootEntryJob(ByVal intFormType As Integer) As Boolean

        ' Puts the unit into self-program mode and reaches it again on a fresh connection. The
        ' command must be acknowledged on the current connection before that connection is closed.
        ' The reconnect follows SoftWait(WAIT_3SEC). Returns False at the first failing step.
        On Error GoTo PROC_ERR

        Call ControlVisibleBtn(False, False)

        Call ControlVisibleProgressBar(True)
        Call SetProgressBarValue(0)
        Call ControlBarStyleProgressBar(STYLE_MARQUEE)

        Call PutProgressBarMsg(UPDATE_MSG_ENTER_BOOT)

        If Not CmdMainCpuEnterSelfProgram() Then
            GoTo PROC_ERR
        End If

        'ブート中はTCPクローズする
        If Not DisconnectTarget() Then
            GoTo PROC_ERR
        End If

        Call SoftWait(WAIT_3SEC)

        Call PutProgressBarMsg(UPDATE_MSG_TCP_CONECT)
        Call ControlBarStyleProgressBar(STYLE_MARQUEE)
        ' If this reconnect fails, the function returns False with the old connection already
        ' closed.
        If Not ConnectTarget() Then
            GoTo PROC_ERR
        End If

        Return True

PROC_ERR:
        Return False

    End Function

    '/**
    ' * @fn         Function RebootJob(ByVal intFormType As Integer) As Boolean
    ' * @brief      リブートや準備
    ' * @param      intFormType - [I]ブードモード起動メニュータイプ
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function RebootJob(ByVal intFormType As Integer) As Boolean

        ' Unlike BootEntryJob, this does not reconnect. After a True return the connection stays
        ' closed and the caller only updates the display.
        On Error GoTo PROC_ERR

        Call ControlVisibleBtn(False, False)

        Call ControlVisibleProgressBar(True)
        Call SetProgressBarValue(0)
        Call ControlBarStyleProgressBar(STYLE_MARQUEE)

        Call PutProgressBarMsg(UPDATE_MSG_RESET)

        ' The reboot request must be acknowledged before the connection is closed below.
        If Not CmdMainCpuRebootRequest() Then
            GoTo PROC_ERR
        End If

        'リブート中はTCPクローズする
        If Not DisconnectTarget() Then
            GoTo PROC_ERR
        End If

        Call SoftWait(WAIT_3SEC)

        Return True

PROC_ERR:
        Return False

    End Function

    '/**
    ' * @fn         Function Btn_Exit_Job()
    ' * @brief      終了ボタン押下イベント
    ' * @param      なし
    ' * @return     なし
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Sub Btn_Exit_Job()

        ' Close runs first so the form's closing events fire. End then stops the process at once,
        ' so nothing placed after it runs.
        Call FrmMain.Close()
        End

    End Sub

    '/**
    ' * @fn         Sub InitBtn()
    ' * @brief      ボタン初期化
    ' * @param      なし
    ' * @return     なし
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Sub InitBtn()

        FrmMain.BtnWrite.Enabled = True
        FrmMain.BtnExit.Enabled = True

    End Sub

    '/**
    ' * @fn         Sub ControlEnabledBtn(ByVal bWrite As Boolean, ByVal bExit As Boolean)
    ' * @brief      ボタンの使用制御
    ' * @param      bWrite  [I] ダウンロードボタン True:許可、False:不許可
    ' * @param      bExit   [I] 終了ボタン
    ' * @return     なし
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Sub ControlEnabledBtn(ByVal bWrite As Boolean, ByVal bExit As Boolean)

        FrmMain.BtnWrite.Enabled = bWrite
        FrmMain.BtnExit.Enabled = bExit

    End Sub

    '/**
    ' * @fn         Sub ControlVisibleBtn(ByVal bWrite As Boolean, ByVal bExit As Boolean)
    ' * @brief      ボタンの非表示
    ' * @param      bWrite  [I] True:表示、False:非表示
    ' * @param      bExit   [I] True:表示、False:非表示
    ' * @return     なし
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Sub ControlVisibleBtn(ByVal bWrite As Boolean, ByVal bExit As Boolean)

        ' The update job hides the buttons rather than disabling them, so a hidden button takes no
        ' clicks until the job shows it again.
        FrmMain.BtnWrite.Visible = bWrite
        FrmMain.BtnExit.Visible = bExit

    End Sub

End Module
''' <summary>
''' Command packets share one layout. Byte 0 is &amp;H1 and byte 1 is the sequence number. Bytes 2
''' and 3 hold the length of everything after byte 3, high byte first. Byte 4 is the category, byte
''' 5 the command, and any parameters follow. In every reply, byte 6 is the status and returned data
''' starts at byte 7.
''' </summary>
Module modCommand

    ''' <summary>コマンドシーケンスカウンタ</summary>
    Dim seqNo As Integer

    ' 応答
    Const CMD_ACK As Byte = &H41S        ' ACK(正常応答)
    Const CMD_NAK As Byte = &H4ES        ' NAK(異常応答)

    '/**
    ' * @fn         Function incSeqNo(ByVal seq As Integer) As Integer
    ' * @brief      コマンドシーケンスカウンタインクリメント処理
    ' * @param      seq - [I]カウントデータ
    ' * @return     incrimented data - インクリメント後のデータ
    ' * @attention  なし
    ' * @note       なし
    ' */
    Private Function incSeqNo(ByVal seq As Integer) As Integer

        ' Wraps after &HFF so the counter always fits the one-byte sequence field: 255 becomes 0,
        ' and any other value is incremented.
        If seq = &HFF Then
            seq = 0
        Else
            seq = seq + 1
        End If

        Return (seq)

    End Function

    '/**
    ' * @fn         Function CmdCfgFlashTypeRead() As Boolean
    ' * @brief      リムーバブルIF CFG Flashタイプ・容量読み出しコマンド送信
    ' * @param      なし
    ' * @return     True/False - 送受信処理結果（成功/失敗）
    ' * @attention  受信データはコマンド種別/応答データである。
    ' *             引数の受信データにて受け渡しを行うので返り値では受取らない。
    ' * @note       なし
    ' */
    Public Function CmdCfgFlashTypeRead() As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR

        ' A VB array declared aPkt(6) has seven elements, but UBound returns 6, which counts only
        ' the filled bytes 0 to 5. The length field is then 6 - 4 = 2, the category and command
        ' bytes.
        pktLength = UBound(aPkt)            ' パケット長計算

        aPkt(0) = PACKET_KIND                          ' コマンドID
        aPkt(1) = seqNo                                ' シーケンスNo

        ' Big-endian length. A length of 261 (&H0105) is sent as 1 then 5.
        aPkt(2) = (pktLength - 4) \ 256                ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256              ' レングス下位

        aPkt(4) = TARGET_FPGA_CFG                      ' コマンドIDカテゴリ
        aPkt(5) = CMD_CFG_FLASH_TYPE_READ              ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' The sequence number advances only after an ACK. After any failure, the next command
        ' reuses the same number.
        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdCfgFlashSectorErase(ByVal sectorNo As Integer) As Boolean
    ' * @brief      リムーバブルIF CFG フラッシュ Sectorイレースコマンドコマンド送信
    ' * @param      sectorNo - [I]セクタNo
    ' * @return     True/False - 送受信処理結果（成功/失敗）
    ' * @attention  受信データはコマンド種別/応答データである。
    ' *             引数の受信データにて受け渡しを行うので返り値では受取らない。
    ' * @note       なし
    ' */
    Public Function CmdCfgFlashSectorErase(ByVal sectorNo As Integer) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(9) As Byte             ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR

        ' aPkt(9) gives pktLength 9, covering bytes 0 to 8. The length field is 5: category,
        ' command, sector, block and page.
        pktLength = UBound(aPkt)            ' パケット長計算

        aPkt(0) = PACKET_KIND                          ' コマンドID
        aPkt(1) = seqNo                                ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256                ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256              ' レングス下位

        aPkt(4) = TARGET_FPGA_CFG                      ' コマンドIDカテゴリ
        aPkt(5) = CMD_CFG_FLASH_SECTOR_ERASE           ' コマンドID

        ' sectorNo must be 0 to 255 to fit this one-byte field.
        aPkt(6) = sectorNo                             ' セクタNo
        aPkt(7) = &H0S                                 ' ブロックNo
        aPkt(8) = &H0S                                 ' ページNo

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:
        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdCfgFlashBulkErase() As Boolean
    ' * @brief      リムーバブルIF CFG フラッシュ Bulkイレースコマンド送信
    ' * @param      none
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdCfgFlashBulkErase() As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR
        pktLength = UBound(aPkt)            ' パケット長計算

        aPkt(0) = PACKET_KIND                          ' コマンドID
        aPkt(1) = seqNo                                ' シーケンスNo
        aPkt(2) = (pktLength - 4) \ 256                ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256              ' レングス下位
        aPkt(4) = TARGET_FPGA_CFG                      ' コマンドIDカテゴリ
        aPkt(5) = CMD_CFG_FLASH_BULK_ERASE             ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdCfgFlashPageProgram(ByVal tWriteData As T_DATA) As Boolean
    ' * @brief      リムーバブルIF CFG フラッシュプログラムコマンド送信
    ' * @param      tWriteData - [I]書込みデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdCfgFlashPageProgram(ByVal tWriteData As T_DATA) As Boolean

        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim aPkt(265) As Byte           ' 送信パケットデータ
        Dim nAddress As Long            ' アドレス一時格納
        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim pktLength As Integer        ' パケット長格納変数
        Dim dataLength As Integer       ' 書込みデータサイズ
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR

        nAddress = tWriteData.address           ' アドレス一時格納

        ' Nine header bytes plus the data. For a full 256-byte page, dataLength is 265 and the
        ' length field is 261.
        dataLength = tWriteData.size + 9        ' データ長計算

        aPkt(0) = PACKET_KIND                          ' コマンドID
        aPkt(1) = seqNo                                ' シーケンスNo

        aPkt(2) = (dataLength - 4) \ 256               ' レングス上位
        aPkt(3) = (dataLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_FPGA_CFG                      ' コマンドIDカテゴリ
        aPkt(5) = CMD_CFG_FLASH_PAGE_PROGRAM           ' コマンドID

        ' The address bits above the low 16 form the block byte, and the low 16 bits become the
        ' two page bytes. Example: &H012345 gives block 1, then &H23 and &H45. The address must
        ' stay below &H1000000 for the block number to fit a byte.
        aPkt(6) = nAddress \ (256 * 256)               ' ブロックNo
        nAddress = nAddress Mod (256 * 256)

        aPkt(7) = nAddress \ (256)                     ' ページNo
        aPkt(8) = nAddress Mod (256)

        ' 送信バッファにデータ追加
        For i = 0 To 255
            ' Always copies 256 bytes, so tWriteData.data must have at least 256 elements whatever
            ' size says. Only the first dataLength bytes are handed to SendEthernetPacket.
            aPkt(9 + i) = tWriteData.data(i)           ' データ
        Next

        ' パケット送信
        If Not SendEthernetPacket(aPkt, dataLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' シーケンスNoインクリメント
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:
        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdCfgFlashPageRead(ByRef ptReadData As T_DATA) As Boolean
    ' * @brief      リムーバブルIF rd CFG fフラッシュ リード（単一ページ）コマンドコマンド送信
    ' * @param      ptReadData - [I/O]読み出しデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdCfgFlashPageRead(ByRef ptReadData As T_DATA) As Boolean

        Dim aRes(300) As Byte           ' 受信パケットデータ（注意：グローバルでは無い）
        Dim aPkt(9) As Byte             ' 送信パケットデータ
        Dim nAddress As Long            ' アドレス
        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR
        nAddress = ptReadData.address           ' アドレス一時格納
        pktLength = UBound(aPkt)                ' パケット長計算

        aPkt(0) = PACKET_KIND                          ' コマンドID
        aPkt(1) = seqNo                                ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256                ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256              ' レングス下位

        aPkt(4) = TARGET_FPGA_CFG                      ' コマンドIDカテゴリ
        aPkt(5) = CMD_CFG_FLASH_PAGE_READ              ' コマンドID

        aPkt(6) = nAddress \ (256 * 256)               ' ブロックNo
        nAddress = nAddress Mod (256 * 256)
        aPkt(7) = nAddress \ (256)                     ' ページNo
        aPkt(8) = nAddress Mod (256)

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' The reply carries seven bytes ahead of the data, so size is response_size - 7.
        ' ptReadData.data must hold that many bytes. aRes holds 301 bytes, so at most 294 can be
        ' copied. A reply shorter than seven bytes gives a negative size, and the loop then copies
        ' nothing.
        ptReadData.size = response_size - 7                     ' データサイズ記録
        For i = 0 To ptReadData.size - 1
            ptReadData.data(i) = aRes(7 + i)                    ' データ記録
        Next
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdRmCpuTypeRead() As Boolean
    ' * @brief      リムーバブルIF RM-CPUフラッシュタイプ・容量読み出しコマンドコマンド送信
    ' * @param      none
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdRmCpuTypeRead() As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR

        pktLength = UBound(aPkt)            ' パケット長計算

        aPkt(0) = PACKET_KIND                         ' コマンドID
        aPkt(1) = seqNo                               ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256               ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_RM_FLASH                     ' コマンドIDカテゴリ
        aPkt(5) = CMD_RM_CPU_TYPE_READ                ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdRmFlashBulkErase() As Boolean
    ' * @brief      リムーバブルIF Bulkイレースコマンドコマンド送信
    ' * @param      なし
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdRmFlashBulkErase() As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR

        pktLength = UBound(aPkt)            ' パケット長計算

        aPkt(0) = PACKET_KIND                         ' コマンドID
        aPkt(1) = seqNo                               ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256               ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_RM_FLASH                     ' コマンドIDカテゴリ
        aPkt(5) = CMD_RM_FLASH_BULK_ERASE             ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdRmFlashPageProgram(ByVal tWriteData As T_DATA) As Boolean
    ' * @brief      リムーバブルIF rm フラッシュプログラムコマンド送信
    ' * @param      tWriteData - [I]書込みデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdRmFlashPageProgram(ByVal tWriteData As T_DATA) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(265) As Byte           ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR

        Dim nAddress As Long            ' アドレス一時格納
        nAddress = tWriteData.address               ' アドレス一時格納

        ' pktLength is fixed at 265, so every packet carries a full 256-byte page with length
        ' field 261. tWriteData.size is not consulted.
        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                         ' コマンドID
        aPkt(1) = seqNo                               ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256               ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_RM_FLASH                     ' コマンドIDカテゴリ
        aPkt(5) = CMD_RM_FLASH_PAGE_PROGRAM           ' コマンドID

        ' Same block and page split as CmdCfgFlashPageProgram. The address must stay below
        ' &H1000000.
        aPkt(6) = nAddress \ (256 * 256)              ' ブロックNo
        nAddress = nAddress Mod (256 * 256)
        aPkt(7) = nAddress \ (256)                    ' ページNo
        aPkt(8) = nAddress Mod (256)

        ' 送信バッファにデータ追加
        For i = 0 To 255
            aPkt(9 + i) = tWriteData.data(i)          ' データ
        Next

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' シーケンスNoインクリメント
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdRmFlashPageRead(ByRef ptReadData As T_DATA) As Boolean
    ' * @brief      リムーバブルIF rm フラッシュ リード（単一ページ）コマンドコマンド送信
    ' * @param      ptReadData - [I]読み出しデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdRmFlashPageRead(ByRef ptReadData As T_DATA) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aRes(300) As Byte           ' 受信パケットデータ（注意：グローバルでは無い）
        Dim aPkt(9) As Byte             ' 送信パケットデータ
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR
        Dim nAddress As Long            ' アドレス一時格納
        nAddress = ptReadData.address               ' アドレス一時格納

        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                         ' コマンドID
        aPkt(1) = seqNo                               ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256               ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_RM_FLASH                     ' コマンドIDカテゴリ
        aPkt(5) = CMD_RM_FLASH_PAGE_READ              ' コマンドID

        aPkt(6) = nAddress \ (256 * 256)              ' ブロックNo
        nAddress = nAddress Mod (256 * 256)
        aPkt(7) = nAddress \ (256)                    ' ページNo
        aPkt(8) = nAddress Mod (256)

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' Same size rule as CmdCfgFlashPageRead. ptReadData.data must hold response_size - 7
        ' bytes, at most 294.
        ptReadData.size = response_size - 7                     ' データサイズ記録
        For i = 0 To ptReadData.size - 1
            ptReadData.data(i) = aRes(7 + i)                    ' データ記録
        Next
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdTestReadMainCpuVersion(ByRef pAplVer As Byte()) As E_CMD_RET
    ' * @brief      テスト メインCPUアプリバージョン読み出し
    ' * @param      pAplVer - [O]アプリケーションソフトウェアバージョン格納バッファ
    ' * @return     E_CMD_RET - 処理結果
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdTestReadMainCpuVersion(ByRef pAplVer() As Byte) As E_CMD_RET

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                '索引

        ' Preset to E_NG. A reply whose status is neither ACK nor NAK falls through to PROC_ERR
        ' and returns E_NG.
        CmdTestReadMainCpuVersion = E_CMD_RET.E_NG

        On Error GoTo PROC_ERR

        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                       ' コマンドID
        aPkt(1) = seqNo                             ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256             ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256           ' レングス下位

        aPkt(4) = TARGET_TEST                       ' コマンドIDカテゴリ
        aPkt(5) = CMD_TEST_READ_MAIN_CPU_VERSION    ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR


        ' Here both ACK and NAK advance the sequence number. Only a send failure or an unknown
        ' status leaves it unchanged.
        If aRes(6) = CMD_ACK Then
            ' Copies a fixed 11 bytes, reply bytes 7 to 17. pAplVer must have at least 11
            ' elements.
            For i = 0 To 10
                pAplVer(i) = aRes(7 + i)               ' データ記録
            Next i
            seqNo = incSeqNo(seqNo)
            Return (E_CMD_RET.E_ACK)

            ' 異常応答チェック
        ElseIf aRes(6) = CMD_NAK Then
            ' シーケンスNoインクリメント
            seqNo = incSeqNo(seqNo)
            Return (E_CMD_RET.E_NAK)
        End If

PROC_ERR:

        Return (E_CMD_RET.E_NG)

    End Function

    '/**
    ' * @fn         Function CmdTestReadRxEepromPage(ByRef ptReadData As T_DATA) As Boolean
    ' * @brief      テストRx-EEPROM ページ読み出しコマンド送信
    ' * @param      ptReadData - [I/O]読み出しデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdTestReadRxEepromPage(ByRef ptReadData As T_DATA) As Boolean

        Dim aRes(50) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim aPkt(8) As Byte             ' 送信パケットデータ
        Dim nAddress As Long            ' アドレス一時格納
        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR
        nAddress = ptReadData.address               ' アドレス一時格納

        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                         ' コマンドID
        aPkt(1) = seqNo                               ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256               ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_TEST                         ' コマンドIDカテゴリ
        aPkt(5) = CMD_TEST_READ_RX_EEPROM_PAGE        ' コマンドID

        ' Two-byte address, high byte first. The address must stay below &H10000.
        aPkt(6) = nAddress \ (256)                    ' アドレス
        aPkt(7) = nAddress Mod (256)

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' size is recorded from the reply length, but the loop below always copies exactly 32
        ' bytes, reply bytes 7 to 38. ptReadData.data must have at least 32 elements.
        ptReadData.size = response_size - 7                     ' データサイズ記録
        For i = 0 To 31
            ptReadData.data(i) = aRes(7 + i)                    ' データ記録
        Next
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdTestWriteRxEepromPage(ByVal tWriteData As T_DATA) As Boolean
    ' * @brief      テストRx-EEPROM ページ書込みコマンド送信
    ' * @param      tWriteData - [I]書込みデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdTestWriteRxEepromPage(ByVal tWriteData As T_DATA) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(40) As Byte            ' 送信パケットデータ
        Dim aRes(20) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR

        Dim nAddress As Long            ' アドレス一時格納
        nAddress = tWriteData.address               ' アドレス一時格納

        ' aPkt(40) gives pktLength 40: eight header and address bytes plus 32 data bytes. The
        ' length field is 36.
        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                         ' コマンドID
        aPkt(1) = seqNo                               ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256               ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_TEST                         ' コマンドIDカテゴリ
        aPkt(5) = CMD_TEST_WRITE_RX_EEPROM_PAGE       ' コマンドID

        aPkt(6) = nAddress \ (256)                    ' アドレス
        aPkt(7) = nAddress Mod (256)

        ' 送信バッファにデータ追加
        For i = 0 To 31
            ' Always copies 32 bytes, so tWriteData.data must have at least 32 elements.
            aPkt(8 + i) = tWriteData.data(i)          ' データ
        Next

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' シーケンスNoインクリメント
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:
        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuFlashSectorErase(ByVal sectorArea As Byte) As Boolean
    ' * @brief      メインCPUフラッシュSectorイレーズコマンド送信
    ' * @param      sectorArea - [I]イレーズするセクタグループ
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuFlashSectorErase(ByVal sectorArea As Byte) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(7) As Byte             ' 送信パケットデータ
        Dim aRes(1280) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR

        ' aPkt(7) gives pktLength 7, covering bytes 0 to 6. The length field is 3: category,
        ' command and sector group.
        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                       ' コマンドID
        aPkt(1) = seqNo                             ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256             ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256           ' レングス下位

        aPkt(4) = TARGET_MAIN_CPU                   ' コマンドIDカテゴリ
        aPkt(5) = CMD_MAIN_CPU_FLASH_SECTOR_ERASE   ' コマンドID

        aPkt(6) = sectorArea                        ' フラッシュアドレス

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR


        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' シーケンスNoインクリメント
        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuFlashPageWrite(ByVal tWriteData As T_DATA) As Boolean
    ' * @brief      メインCPUフラッシュライトコマンド送信
    ' * @param      tWriteData - [I]書込みデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuFlashPageWrite(ByVal tWriteData As T_DATA) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt() As Byte              ' 送信パケットデータ
        Dim aRes(1280) As Byte           ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数
        Dim dataLength As Integer       ' 書込みデータサイズ
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR

        Dim nAddress As Long            ' アドレス一時格納
        nAddress = tWriteData.address              ' アドレス一時格納

        ' Ten header bytes, including a four-byte address, plus the data. Example: size 1024 gives
        ' dataLength 1034 and length field 1030 (&H0406), sent as 4 then 6.
        dataLength = tWriteData.size + 10          ' データ長計算

        ' ReDim aPkt(dataLength) creates dataLength + 1 elements. Only bytes 0 to dataLength - 1
        ' are filled and sent.
        ReDim aPkt(dataLength)

        aPkt(0) = PACKET_KIND                          ' コマンドID
        aPkt(1) = seqNo                                ' シーケンスNo

        aPkt(2) = (dataLength - 4) \ 256               ' レングス
        aPkt(3) = (dataLength - 4) Mod 256             ' レングス下位

        aPkt(4) = TARGET_MAIN_CPU                      ' コマンドIDカテゴリ
        aPkt(5) = CMD_MAIN_CPU_FLASH_PAGE_WRITE        ' コマンドID

        ' Four-byte big-endian address. Example: &H00012345 is sent as 0, 1, &H23, &H45. The top
        ' byte must come out as 0 to 255.
        aPkt(6) = nAddress \ (256 * 256 * 256)         ' フラッシュアドレス
        nAddress = nAddress Mod (256 * 256 * 256)
        aPkt(7) = nAddress \ (256 * 256)               ' フラッシュアドレス
        nAddress = nAddress Mod (256 * 256)
        aPkt(8) = nAddress \ (256)                     ' フラッシュアドレス
        aPkt(9) = nAddress Mod (256)

        ' 送信バッファにデータ追加
        For i = 0 To tWriteData.size - 1
            aPkt(10 + i) = tWriteData.data(i)          ' データ
        Next

        ' パケット送信
        If Not SendEthernetPacket(aPkt, dataLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' シーケンスNoインクリメント
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:
        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuFlashPageRead(ByRef ptReadeData As T_DATA) As Boolean
    ' * @brief      メインCPUフラッシュリードコマンド送信
    ' * @param      ptReadeData - [I/O]読み出しデータ格納構造体
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuFlashPageRead(ByRef ptReadeData As T_DATA) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(10) As Byte            ' 送信パケットデータ
        Dim aRes(1280) As Byte           ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                ' ループカウンタ

        On Error GoTo PROC_ERR
        Dim nAddress As Long            ' アドレス一時格納
        nAddress = ptReadeData.address               ' アドレス一時格納

        ' aPkt(10) gives pktLength 10, covering bytes 0 to 9. The length field is 6: category,
        ' command and the four address bytes.
        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                          ' コマンドID
        aPkt(1) = seqNo                                ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256                ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256              ' レングス下位

        aPkt(4) = TARGET_MAIN_CPU                      ' コマンドIDカテゴリ
        aPkt(5) = CMD_MAIN_CPU_FLASH_PAGE_READ         ' コマンドID

        aPkt(6) = nAddress \ (256 * 256 * 256)         ' フラッシュアドレス
        nAddress = nAddress Mod (256 * 256 * 256)
        aPkt(7) = nAddress \ (256 * 256)               ' フラッシュアドレス
        nAddress = nAddress Mod (256 * 256)
        aPkt(8) = nAddress \ (256)                     ' フラッシュアドレス
        aPkt(9) = nAddress Mod (256)

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' Same size rule as the other page reads. aRes holds 1281 bytes, so at most 1274 data
        ' bytes can be copied into ptReadeData.data.
        ptReadeData.size = response_size - 7                     ' データサイズ記録
        For i = 0 To ptReadeData.size - 1
            ptReadeData.data(i) = aRes(7 + i)                    ' データ記録
        Next
        seqNo = incSeqNo(seqNo)
        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuFlashWordWrite() As Boolean
    ' * @brief      メインCPUフラッシュライトワードコマンド送信
    ' * @param      なし
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuFlashWordWrite() As Boolean

        On Error GoTo PROC_ERR

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuFlashWordRead() As Boolean
    ' * @brief      メインCPUフラッシュリードワードコマンド送信
    ' * @param      なし
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuFlashWordRead() As Boolean

        On Error GoTo PROC_ERR

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuRebootRequest() As Boolean
    ' * @brief      メインCPUリブートリクエストコマンド送信
    ' * @param      なし
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuRebootRequest() As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(1280) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR

        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                       ' コマンドID
        aPkt(1) = seqNo                             ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256             ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256           ' レングス下位

        aPkt(4) = TARGET_MAIN_CPU                   ' コマンドIDカテゴリ
        aPkt(5) = CMD_MAIN_CPU_REBOOT_REQUEST       ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuEnterSelfProgram() As Boolean
    ' * @brief      メインCPUセルフプログラミング開始コマンド送信
    ' * @param      なし
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuEnterSelfProgram() As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(1280) As Byte            ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数

        On Error GoTo PROC_ERR

        ' This command must be acknowledged before BootEntryJob closes the connection.
        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                       ' コマンドID
        aPkt(1) = seqNo                             ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256             ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256           ' レングス下位

        aPkt(4) = TARGET_MAIN_CPU                   ' コマンドIDカテゴリ
        aPkt(5) = CMD_MAIN_CPU_ENTER_SELF_PROGRAM   ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        ' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:

        Return (False)

    End Function

    '/**
    ' * @fn         Function CmdMainCpuBootVersionInfo(ByRef pBootVer As Byte()) As Boolean
    ' * @brief      メインCPU ブート バージョン格納情報読出しコマンド送信
    ' * @param      pBootVer - [O]ブート SWバージョン格納バッファ
    ' * @return     True/False - 処理結果（成功/失敗）
    ' * @attention  なし
    ' * @note       なし
    ' */
    Public Function CmdMainCpuBootVersionInfo(ByRef pBootVer() As Byte) As Boolean

        Dim response_size As Integer    ' パケットデータ受信時に代入
        Dim aPkt(6) As Byte             ' 送信パケットデータ
        Dim aRes(1280) As Byte          ' 受信パケットデータ（注意：グローバルでは無い）
        Dim pktLength As Integer        ' パケット長格納変数
        Dim i As Integer                '　索引

        On Error GoTo PROC_ERR

        pktLength = UBound(aPkt)                    ' パケット長計算

        aPkt(0) = PACKET_KIND                       ' コマンドID
        aPkt(1) = seqNo                             ' シーケンスNo

        aPkt(2) = (pktLength - 4) \ 256             ' レングス上位
        aPkt(3) = (pktLength - 4) Mod 256           ' レングス下位

        aPkt(4) = TARGET_MAIN_CPU                   ' コマンドIDカテゴリ
        aPkt(5) = CMD_MAIN_CPU_BOOT_VERSION_INFO    ' コマンドID

        ' パケット送信
        If Not SendEthernetPacket(aPkt, pktLength, aRes, response_size) Then GoTo PROC_ERR

        '' 異常応答チェック（比較的ゆるいチェックのみ）
        If aRes(6) <> CMD_ACK Then GoTo PROC_ERR

        ' Runs 0 to response_size - 8, which is response_size - 7 bytes. pBootVer must hold that
        ' many elements.
        For i = 0 To response_size - 8
            pBootVer(i) = aRes(7 + i)               ' サイズ記録
        Next

        seqNo = incSeqNo(seqNo)

        Return (True)

PROC_ERR:

        Return (False)

    End Function

End Module

' Turns firmware images for four targets (FPGA configuration flash, the RM CPU, the channel plan
' area and the main CPU application area) into arrays of T_DATA pages and sends them to the
' device. Each public Update_ function reads its image through modFile.ReadResource and calls a
' make…Data parser: Intel HEX for the first three targets, Motorola S-records for the main CPU. It
' then builds a read-back array with the same page addresses and runs erase (skipped for the
' channel plan), write, read and verifyData in that order. Each erase, write, read and verify step
' drives the shared progress bar and message label, calls DoEvents to keep the UI live, and
' returns False on failure; the first False ends the update. Parsers take the page buffer length
' from the caller's existing element, so ptData(0).data must be sized before parsing.
Option Strict Off
Option Explicit On
Module modUpdate

    ''' <summary>
    ''' Parses Intel HEX lines for the configuration flash into whole pages and appends a new
    ''' element to ptData as each page fills. The caller must pass one element whose data array is
    ''' already sized, because its upper bound (datMax) is reused for every added page. Bytes
    ''' collect in convData at the low byte of their address. A page is emitted when its last offset
    ''' is stored or when the end-of-file record arrives. Bad hex or an out-of-range index jumps to
    ''' e and returns False.
    ''' </summary>
    Private Function makeFpgaCfgData(ByVal strFile() As String, ByRef ptData() As T_DATA) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim Line As String
        Dim datMax As Integer
        Dim recType As Short
        Dim convData() As Short
        Dim Address As Integer
        Dim tmpAddress As Integer
        Dim dOfs As Integer
        Dim noData As Short
        Dim dataCnt As Integer
        Dim allocCnt As Integer

        ' Staging buffer with 256 slots, indexed by the low address byte; it starts at zero and is
        ' refilled with &HFF after each flush.
        ReDim convData(255)

        On Error GoTo e
        datMax = UBound(ptData(UBound(ptData)).data)
        ptData(0).size = CFG_PAGE_SIZE

        For i = 0 To UBound(strFile)
            My.Application.DoEvents()
            Line = strFile(i)
            ' Mid is 1-based: the colon is character 1, the byte count is 2–3, the offset is 4–7,
            ' and characters 8–9 hold the record type.
            recType = CInt("&H" & Mid(Line, 8, 2))
            Select Case recType
            Case 4 ' ex. :04 0000 0005 f7 : This data give Linear Address for Flash Chip.    : ELA = 0x10000
                ' Type 4 supplies the upper 16 address bits, multiplied by &H10000 below, so both
                ' counters restart for the new window.
                tmpAddress = CInt("&H" & Mid(Line, 10, 4))
                dataCnt = 0
                allocCnt = 0

            Case 0 ' ex. :10 085c 00 0040100000b80400d0df0400001fa4 f0 : This data give EEPROM Address and data.    Address = 0x75c
                noData = CInt("&H" & Mid(Line, 2, 2))
                ' allocCnt follows the full 16-bit offset of the byte being stored, and dataCnt is
                ' its slot in the page; offset &H085C gives dataCnt &H5C.
                allocCnt = CInt("&H" & Mid(Line, 4, 4))
                dataCnt = CInt("&H" & Mid(Line, 4, 4)) And &HFF

                For j = 0 To noData - 1
                    convData(dataCnt) = CInt("&H" & Mid(Line, 10 + j * 2, 2))
                    dataCnt = dataCnt + 1

                    If dataCnt = CFG_PAGE_SIZE Then
                        dataCnt = 0
                        ' allocCnt still holds the offset of the byte just stored, the page's
                        ' last, so subtracting 255 gives the page start; tmpAddress 5 with
                        ' allocCnt &H01FF yields &H50100.
                        Address = tmpAddress * &H10000 + allocCnt - 255
                        ptData(UBound(ptData)).address = Address
                        For dOfs = 0 To UBound(convData)
                            ptData(UBound(ptData)).data(dOfs) = convData(dOfs)
                            convData(dOfs) = &HFF
                        Next
                        ' An element is appended after each flush, so the array always ends with
                        ' the page still being collected, sized to datMax like the first.
                        ReDim Preserve ptData(UBound(ptData) + 1)
                        ReDim Preserve ptData(UBound(ptData)).data(datMax)
                        ptData(UBound(ptData)).size = CFG_PAGE_SIZE
                    End If
                    allocCnt = allocCnt + 1
                Next
            Case 1 ' ex. :00 0000 01 ff : This data inform End of File.
                ' allocCnt is one past the last stored byte and dataCnt counts the bytes already
                ' in the partial page, so their difference is the page start; allocCnt &H0313 with
                ' dataCnt &H13 gives offset &H0300.
                Address = tmpAddress * &H10000 + allocCnt - dataCnt
                ptData(UBound(ptData)).address = Address
                For dOfs = 0 To UBound(convData)
                    ptData(UBound(ptData)).data(dOfs) = convData(dOfs)
                    convData(dOfs) = &HFF
                Next
                dataCnt = 0
            End Select
        Next
        makeFpgaCfgData = True
        Exit Function

e:
        makeFpgaCfgData = False
    End Function

    ''' <summary>
    ''' Queries the flash type first and stops if that fails, then erases the sectors one by one.
    ''' Leaving early without an assignment returns False, and the Byte counter limits sector
    ''' numbers to 0–255.
    ''' </summary>
    Private Function eraseFpgaCfg() As Boolean
        Dim i As Byte

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_FPGA & vbCrLf & UPDATE_MSG_ERASE)

        If CmdCfgFlashTypeRead() = False Then
            Exit Function
        End If

        For i = START_SECTOR_NUMBER To END_SECTOR_NUMBER
            My.Application.DoEvents()
            If CmdCfgFlashSectorErase(i) = False Then
                Exit Function
            End If
            ' Progress is scaled against END_SECTOR_NUMBER alone, not the number of sectors in the
            ' range.
            Call modProgressBar.SetProgressBarValue(i / END_SECTOR_NUMBER * 100)
        Next

        eraseFpgaCfg = True
        Exit Function

e:
        eraseFpgaCfg = False
    End Function

    ''' <summary>
    ''' Programs the prepared pages in array order and stops at the first page the command rejects;
    ''' progress is the page index over the last index.
    ''' </summary>
    Private Function writeFpgaCfg(ByVal tWriteData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_FPGA & vbCrLf & UPDATE_MSG_WRITE)

        For i = 0 To UBound(tWriteData)
            My.Application.DoEvents()
            If CmdCfgFlashPageProgram(tWriteData(i)) = False Then
                Exit Function
            End If
            Call modProgressBar.SetProgressBarValue(i / UBound(tWriteData) * 100)
        Next

        writeFpgaCfg = True
        Exit Function

e:
        writeFpgaCfg = False
    End Function

    ''' <summary>
    ''' Hands each read-back element, already addressed by the caller, to the page read command.
    ''' verifyData later compares these same elements, so the read bytes must end up in ptReadData.
    ''' </summary>
    Private Function readFpgaCfg(ByRef ptReadData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_FPGA & vbCrLf & UPDATE_MSG_READ)

        For i = 0 To UBound(ptReadData)
            My.Application.DoEvents()
            If CmdCfgFlashPageRead(ptReadData(i)) = False Then
                Exit Function
            End If
            Call modProgressBar.SetProgressBarValue(i / UBound(ptReadData) * 100)
        Next

        readFpgaCfg = True
        Exit Function

e:
        readFpgaCfg = False
    End Function

    ''' <summary>
    ''' Places Intel HEX data bytes straight into pages by absolute address: page n covers n*256
    ''' through n*256+255, and ptData grows as needed. There is no staging buffer here, end-of-file
    ''' and other record types are ignored, and gaps keep &amp;HFF.
    ''' </summary>
    Private Function makeRmCpuData(ByVal strFile() As String, ByRef ptData() As T_DATA) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim Line As String
        Dim recType As Short
        Dim noData As Short
        Dim convData() As Short
        Dim Address As Integer
        Dim tmpAddress As Integer
        Dim datMax As Integer
        Dim dOfs As Integer

        ReDim convData(255)

        On Error GoTo e
        datMax = UBound(ptData(UBound(ptData)).data)
        ptData(0).size = RM_CPU_PAGE_SIZE
        ' Bytes the file does not name read &HFF on the caller's first page too, as on pages added below.
        For dOfs = 0 To 255
            ptData(0).data(dOfs) = &HFF
        Next dOfs

        For i = 0 To UBound(strFile)
            Line = strFile(i)
            recType = CInt("&H" & Mid(Line, 8, 2))

            Select Case recType
            Case 2 ' ex. :04 0000 02 000001 fa : This data give Extended Segment Address.    : ESA = 0x10
                ' Extended Segment Address 操作の有無
                ' 0xE0000~の領域にデータがなければ、必要ない
                tmpAddress = CInt("&H" & Mid(Line, 10, 4)) * &H10
            Case 0 ' ex. :10 085c 00 0040100000b80400d0df0400001fa4 f0 : This data give EEPROM Address and data.    Address = 0x75c
                noData = CInt("&H" & Mid(Line, 2, 2))
                Address = CInt("&H" & Mid(Line, 4, 4)) + tmpAddress

                For j = 0 To noData - 1
                    ' Appends &HFF-filled pages until an element exists for Address \ 256, so
                    ' empty stretches between records still get pages; a first byte at &H075C
                    ' creates pages 1–7 and lands at offset &H5C of page 7.
                    Do Until (UBound(ptData) >= Address \ 256)
                        ReDim Preserve ptData(UBound(ptData) + 1)
                        ReDim Preserve ptData(UBound(ptData)).data(datMax)
                        ptData(UBound(ptData)).size = RM_CPU_PAGE_SIZE

                        For dOfs = 0 To 255
                            ptData(UBound(ptData)).data(dOfs) = &HFF
                        Next dOfs

                        ' The page address comes from the index alone, keeping index and address
                        ' in step; element 0 keeps whatever address the caller left.
                        ptData(UBound(ptData)).address = UBound(ptData) * 256
                    Loop

                    ptData(Address \ 256).data(Address Mod 256) = _
                        CInt("&H" & Mid(Line, 10 + j * 2, 2))

                    Address = Address + 1
                Next
            End Select
        Next
        makeRmCpuData = True
        Exit Function

e:
        makeRmCpuData = False
    End Function

    ''' <summary>
    ''' Confirms the CPU type, then issues one bulk erase; progress jumps to 50 before it and to 100
    ''' after, since there is no per-sector loop.
    ''' </summary>
    Private Function eraseRmCpu() As Boolean
        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_RM_CPU & vbCrLf & UPDATE_MSG_ERASE)

        If CmdRmCpuTypeRead() = False Then
            Exit Function
        End If

        My.Application.DoEvents()
        Call modProgressBar.SetProgressBarValue(50)
        If CmdRmFlashBulkErase() = False Then
            Exit Function
        End If
        Call modProgressBar.SetProgressBarValue(100)

        eraseRmCpu = True
        Exit Function

e:
        eraseRmCpu = False
    End Function

    ''' <summary>
    ''' Programs every page in order, including the &amp;HFF filler pages makeRmCpuData inserted,
    ''' and ends with False at the first rejected page.
    ''' </summary>
    Private Function writeRmCpu(ByVal tWriteData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_RM_CPU & vbCrLf & UPDATE_MSG_WRITE)

        For i = 0 To UBound(tWriteData)
            My.Application.DoEvents()
            If CmdRmFlashPageProgram(tWriteData(i)) = False Then
                Exit Function
            End If
            Call modProgressBar.SetProgressBarValue(i / UBound(tWriteData) * 100)
        Next

        writeRmCpu = True
        Exit Function

e:
        writeRmCpu = False
    End Function

    ''' <summary>
    ''' Passes each read-back element, addressed by Update_Rm_CPU, to the page read command and
    ''' stops at the first failure.
    ''' </summary>
    Private Function readRmCpu(ByRef ptReadData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_RM_CPU & vbCrLf & UPDATE_MSG_READ)

        For i = 0 To UBound(ptReadData)
            My.Application.DoEvents()
            If CmdRmFlashPageRead(ptReadData(i)) = False Then
                Exit Function
            End If
            Call modProgressBar.SetProgressBarValue(i / UBound(ptReadData) * 100)
        Next

        readRmCpu = True
        Exit Function

e:
        readRmCpu = False
    End Function


    ''' <summary>
    ''' Uses the same page-collecting scheme as makeFpgaCfgData but with 32-byte pages: convData has
    ''' 32 slots and dataCnt is the low five bits of the offset. A record starting outside offsets
    ''' 512–8191 fails the whole parse.
    ''' </summary>
    Private Function makeChPlanData(ByVal strFile() As String, ByRef ptData() As T_DATA) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim Line As String
        Dim datMax As Integer
        Dim recType As Short
        Dim convData() As Short
        Dim Address As Integer
        Dim tmpAddress As Integer
        Dim dOfs As Integer
        Dim noData As Short
        Dim dataCnt As Integer
        Dim allocCnt As Integer

        ReDim convData(31)

        On Error GoTo e
        datMax = UBound(ptData(UBound(ptData)).data)
        ptData(0).size = RX_EEPROM_PAGE_SIZE

        For i = 0 To UBound(strFile)
            Line = strFile(i)
            recType = CInt("&H" & Mid(Line, 8, 2))

            Select Case recType
            Case 4 ' ex. :04 0000 0005 f7 : This data give Linear Address for Flash Chip.    : ELA = 0x10000
                tmpAddress = CInt("&H" & Mid(Line, 10, 4))
                dataCnt = 0
                allocCnt = 0
            Case 0 ' ex. :10 085c 00 0040100000b80400d0df0400001fa4 f0 : This data give EEPROM Address and data.    Address = 0x75c
                noData = CInt("&H" & Mid(Line, 2, 2))
                allocCnt = CInt("&H" & Mid(Line, 4, 4))

                ' Channel Plan Flash 書込領域以外の場合にエラーとする
                If allocCnt < 512 Or allocCnt > 8191 Then
                    GoTo e
                End If

                ' Offset &H0245 gives dataCnt 5 within the page starting at &H0240.
                dataCnt = CInt("&H" & Mid(Line, 4, 4)) And &H1F

                For j = 0 To noData - 1
                    convData(dataCnt) = CInt("&H" & Mid(Line, 10 + j * 2, 2))
                    dataCnt = dataCnt + 1

                    If dataCnt = RX_EEPROM_PAGE_SIZE Then
                        dataCnt = 0
                        ' Same back-calculation as the FPGA parser, using 31: the last byte at
                        ' offset &H025F flushes a page addressed &H0240 in the current window.
                        Address = tmpAddress * &H10000 + allocCnt - 31
                        ptData(UBound(ptData)).address = Address
                        For dOfs = 0 To UBound(convData)
                            ptData(UBound(ptData)).data(dOfs) = convData(dOfs)
                            convData(dOfs) = &HFF
                        Next
                        ReDim Preserve ptData(UBound(ptData) + 1)
                        ReDim Preserve ptData(UBound(ptData)).data(datMax)
                        ptData(UBound(ptData)).size = RX_EEPROM_PAGE_SIZE
                    End If
                    allocCnt = allocCnt + 1
                Next
            Case 1 ' ex. :00 0000 01 ff : This data inform End of File.
                Address = tmpAddress * &H10000 + allocCnt - dataCnt
                ptData(UBound(ptData)).address = Address
                For dOfs = 0 To UBound(convData)
                    ptData(UBound(ptData)).data(dOfs) = convData(dOfs)
                    convData(dOfs) = &HFF
                Next

                ' When the data ran past offset 4095, the element filled at end of file is
                ' dropped, so it is neither written nor verified; the second ReDim keeps the new
                ' last buffer at datMax.
                If allocCnt > 4095 Then
                    ReDim Preserve ptData(UBound(ptData) - 1)
                    ReDim Preserve ptData(UBound(ptData)).data(datMax)
                End If
                dataCnt = 0
            End Select
        Next
        makeChPlanData = True
        Exit Function

e:
        makeChPlanData = False
    End Function

    ''' <summary>
    ''' Writes each 32-byte page through CmdTestWriteRxEepromPage; unlike the other targets, no
    ''' erase runs before it.
    ''' </summary>
    Private Function writeChPlan(ByVal tWriteData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_CH_PLAN & vbCrLf & UPDATE_MSG_WRITE)

        For i = 0 To UBound(tWriteData)
            My.Application.DoEvents()

            If CmdTestWriteRxEepromPage(tWriteData(i)) = False Then
                Exit Function
            End If

            Call modProgressBar.SetProgressBarValue(i / UBound(tWriteData) * 100)
        Next

        writeChPlan = True
        Exit Function

e:
        writeChPlan = False
    End Function

    ''' <summary>
    ''' Reads each addressed element back for verifyData, stopping at the first failed page.
    ''' </summary>
    Private Function readChPlan(ByRef ptReadData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_CH_PLAN & vbCrLf & UPDATE_MSG_READ)

        For i = 0 To UBound(ptReadData)
            My.Application.DoEvents()
            If CmdTestReadRxEepromPage(ptReadData(i)) = False Then
                Exit Function
            End If
            Call modProgressBar.SetProgressBarValue(i / UBound(ptReadData) * 100)
        Next

        readChPlan = True
        Exit Function

e:
        readChPlan = False
    End Function

    ''' <summary>
    ''' Estimates how many 1024-byte pages the main CPU image needs. It uses the record just before
    ''' the first line (index 2 up to the second-to-last) whose address field reads "AC080300", or
    ''' the record before the final line if none does. Counting runs from APL_START_ADDRESS, and a
    ''' conversion error returns 0, which Update_MainCPU treats as failure.
    ''' </summary>
    Private Function getDataSizeFromMotFile(ByVal strFile() As String) As Integer
        Dim i As Integer
        Dim j As Integer
        Dim LastAddress As Long
        Dim AplAddress As Long

        i = UBound(strFile)
        getDataSizeFromMotFile = 0

        On Error GoTo e

        AplAddress = APL_START_ADDRESS
        For j = 2 To UBound(strFile) - 1
            If Mid(strFile(j), 5, 8) = "AC080300" Then
                i = j
                Exit For
            End If
        Next

        ' An S3 count covers four address bytes plus the checksum, so address + count - 5 is one
        ' past the last data byte. A record at APL_START_ADDRESS + &H1FF0 with count &H15 gives
        ' &H2000, and 8192 \ 1024 + 1 = 9 pages.
        LastAddress = CInt("&H" & Mid(strFile(i - 1), 5, 8)) + CInt("&H" & Mid(strFile(i - 1), 3, 2)) - 5

        getDataSizeFromMotFile = (LastAddress - AplAddress) \ 1024 + 1

        Exit Function
e:
    End Function

    ''' <summary>
    ''' Parses an S-record image into the 1024-byte pages the caller preallocated. The first line
    ''' must be S0 and the last S7; otherwise the function returns False. Records whose address
    ''' field starts with "A" go into tBlockdat, records at or above APL_START_ADDRESS are packed
    ''' into pages, and all others are skipped. tBlockdat is merged into the matching page at the
    ''' end.
    ''' </summary>
    Private Function makeMainCpuData(ByVal strFile() As String, ByRef ptData() As T_DATA) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim address As Long
        Dim datMax As Integer
        Dim lenData As Integer
        Dim dataLen As Integer
        Dim Ofs As Integer
        Dim dOfs As Integer
        Dim space As Integer
        Dim wAddress As Long
        Dim sRecord As Boolean
        Dim tBlockdat As T_DATA

        On Error GoTo e

        ReDim tBlockdat.data(UBound(ptData(0).data))
        datMax = UBound(ptData(0).data)

        For i = 0 To UBound(strFile)
            ' Stamps the page currently being filled with size 1024; dOfs only grows, so each page
            ' reached gets this size.
            ptData(dOfs).size = 1024
            ' wAddress keeps the previous line's address, which the page-jump test below compares
            ' against.
            wAddress = address

            Select Case i
                Case 0
                    If (Not Mid(strFile(i), 1, 2) = "S0") Then
                        Exit Function
                    End If
                Case UBound(strFile)
                    If (Not Mid(strFile(i), 1, 2) = "S7") Then
                        Exit Function
                    End If
                    sRecord = True
                Case Else
                    ' Characters 5–12 are the four-byte S3 address, and data begins at character
                    ' 13.
                    address = CLng("&H" & Mid(strFile(i), 5, 8))
                    If (Mid(strFile(i), 5, 1) = "A") Then
                        ' Ofs is the low 12 bits of the address, and the block address keeps only
                        ' the &HFF0C00 bits; address &HA0FF0210 gives Ofs &H210 and block address
                        ' &HFF0000.
                        Ofs = address And &HFFF
                        tBlockdat.address = address And &HFF0C00
                        lenData = CInt("&H" & Mid(strFile(i), 3, 2))
                        ' The count includes four address bytes and one checksum, so lenData - 5
                        ' is the number of data bytes.
                        dataLen = lenData - 5

                        ' Writes past datMax wrap to offset 0 of the same buffer.
                        For j = 0 To dataLen - 1
                            tBlockdat.data(Ofs) = CInt("&H" & Mid(strFile(i), 13 + 2 * j, 2))
                            Ofs = Ofs + 1
                            If (Ofs > datMax) Then
                                Ofs = 0
                            End If
                        Next
                        ' Appends (address + dataLen) Mod 4 zero bytes, so an address ending in 2
                        ' with 16 data bytes adds two zeros. Ofs is shared with the application
                        ' pages, so these records also move where the next application bytes land.
                        space = (address + dataLen) Mod 4

                        For j = 0 To space - 1
                            tBlockdat.data(Ofs) = 0
                            Ofs = Ofs + 1
                            If (Ofs > datMax) Then
                                Ofs = 0
                            End If
                        Next
                    Else
                        ' Application bytes are packed one after another from the running Ofs
                        ' rather than placed by address; the address only decides when to jump to
                        ' a new page.
                        If (address >= APL_START_ADDRESS) Then
                            ' A new page starts only when both this record and the previous one
                            ' are in the application area, the address moved by more than 16, and
                            ' the masked addresses differ by at least 1024; smaller gaps are
                            ' closed up.
                            If ((wAddress >= APL_START_ADDRESS) AndAlso (address - wAddress > 16)) Then
                                If (((address And APL_ADDRESS_MASK) - (wAddress And APL_ADDRESS_MASK)) >= 1024) Then
                                    Ofs = 0
                                    dOfs = dOfs + 1
                                End If
                            End If

                            ' Each record rewrites the page address, so a page ends up labelled
                            ' with the masked address of its last record.
                            ptData(dOfs).address = address And APL_ADDRESS_MASK
                            lenData = CInt("&H" & Mid(strFile(i), 3, 2))
                            ' Same count-minus-five rule as above.
                            dataLen = lenData - 5

                            For j = 0 To dataLen - 1
                                ptData(dOfs).data(Ofs) = CInt("&H" & Mid(strFile(i), 13 + 2 * j, 2))
                                Ofs = Ofs + 1
                                ' Filling past datMax rolls into the next page, which must already
                                ' exist in the preallocated array.
                                If (Ofs > datMax) Then
                                    Ofs = 0
                                    dOfs = dOfs + 1
                                End If
                            Next
                            space = (address + dataLen) Mod 4
                            For j = 0 To space - 1
                                ptData(dOfs).data(Ofs) = 0
                                Ofs = Ofs + 1
                                If (Ofs > datMax) Then
                                    Ofs = 0
                                    dOfs = dOfs + 1
                                End If
                            Next
                        End If
                    End If
            End Select
        Next i

        ' The result depends only on whether the last line was S7; the merge below runs in either
        ' case.
        makeMainCpuData = sRecord

        ' ORs the A-block into every page whose masked address equals its own, up to the last page
        ' and the last byte of each page.
        For i = 0 To UBound(ptData)
            If (tBlockdat.address = ptData(i).address) Then
                For j = 0 To UBound(ptData(i).data)
                    ptData(i).data(j) = ptData(i).data(j) Or tBlockdat.data(j)
                Next j
            End If
        Next i
        Exit Function

e:

        makeMainCpuData = False

    End Function


    ''' <summary>
    ''' Erases sectors START_SECTOR_AREA through END_SECTOR_AREA with a Byte counter, stopping at
    ''' the first failure.
    ''' </summary>
    Private Function eraseMainCpuAplArea() As Boolean
        Dim i As Byte

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_MAIN_CPU & vbCrLf & UPDATE_MSG_ERASE)

        For i = START_SECTOR_AREA To END_SECTOR_AREA
            My.Application.DoEvents()
            If CmdMainCpuFlashSectorErase(i) = False Then
                Exit Function
            End If
            ' Progress is normalized to the range, so the first sector shows 0 and the last shows
            ' 100.
            Call modProgressBar.SetProgressBarValue((i - START_SECTOR_AREA) / (END_SECTOR_AREA - START_SECTOR_AREA) * 100)
        Next

        eraseMainCpuAplArea = True
        Exit Function

e:
        eraseMainCpuAplArea = False
    End Function

    ''' <summary>
    ''' Writes the packed 1024-byte pages in order and returns False at the first rejected page.
    ''' </summary>
    Private Function writeMainCpuAplArea(ByVal tWriteData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_MAIN_CPU & vbCrLf & UPDATE_MSG_WRITE)

        For i = 0 To UBound(tWriteData)
            My.Application.DoEvents()
            If CmdMainCpuFlashPageWrite(tWriteData(i)) = False Then
                Exit Function
            End If
            Call modProgressBar.SetProgressBarValue(i / UBound(tWriteData) * 100)
        Next

        writeMainCpuAplArea = True
        Exit Function

e:
        writeMainCpuAplArea = False
    End Function

    ''' <summary>
    ''' Reads back each page whose address Update_MainCPU copied in, stopping at the first failure.
    ''' </summary>
    Private Function readMainCpuAplArea(ByRef ptReadData() As T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo e

        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_MAIN_CPU & vbCrLf & UPDATE_MSG_READ)

        For i = 0 To UBound(ptReadData)
            My.Application.DoEvents()
            If CmdMainCpuFlashPageRead(ptReadData(i)) = False Then
                Exit Function
            End If
            Call modProgressBar.SetProgressBarValue(i / UBound(ptReadData) * 100)
        Next

        readMainCpuAplArea = True
        Exit Function

e:
        readMainCpuAplArea = False
    End Function

    ''' <summary>
    ''' Compares written pages with read-back pages by index: addresses must match, then bytes, and
    ''' the first mismatch returns False. A read array shorter than the write array reaches the
    ''' error handler. [type] only picks the progress label, and an unlisted value leaves it empty.
    ''' </summary>
    Private Function verifyData(ByVal [type] As Short, ByVal tWriteData() As T_DATA, ByVal tReadData() As T_DATA) As Boolean
        Dim j As Integer
        Dim i As Integer
        Dim lbl As String

        lbl = ""
        On Error GoTo e

        Select Case [type]
            Case VERIFY_MAIN_CPU
                lbl = UPDATE_MSG_TYPE_MAIN_CPU
            Case VERIFY_CH_PLAN
                lbl = UPDATE_MSG_TYPE_CH_PLAN
            Case VERIFY_FPGA
                lbl = UPDATE_MSG_TYPE_FPGA
            Case VERIFY_RM_CPU
                lbl = UPDATE_MSG_TYPE_RM_CPU
        End Select

        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(lbl & vbCrLf & UPDATE_MSG_VERIFY)

        For i = 0 To UBound(tWriteData)
            If (tWriteData(i).address <> tReadData(i).address) Then
                Exit Function
            End If
            ' The byte count is bounded by the read-side element's size field, not the written
            ' one.
            For j = 0 To tReadData(i).size - 1
                My.Application.DoEvents()
                If (tWriteData(i).data(j) <> tReadData(i).data(j)) Then
                    Exit Function
                End If
                Call modProgressBar.SetProgressBarValue(i / UBound(tWriteData) * 100)
            Next
        Next

        verifyData = True
        Exit Function

e:
        verifyData = False
    End Function


    ''' <summary>
    ''' FPGA update: load the image, build pages, give wData matching addresses and empty buffers,
    ''' then erase, write, read back into wData and compare. ptData starts as one sized element
    ''' because makeFpgaCfgData takes its buffer length from it.
    ''' </summary>
    Public Function Update_FPGA() As Boolean
        Dim strFile() As String
        Dim i As Integer
        Dim wData() As T_DATA
        Dim ptData(0) As T_DATA
        Dim datMax As Integer

        ReDim wData(0)
        datMax = CFG_PAGE_SIZE - 1

        On Error GoTo errFpgaCfg

        If modFile.ReadResource(TYPE_FPGA, strFile) <> True Then
            Exit Function
        End If

        ReDim ptData(0).data(datMax)

        If makeFpgaCfgData(strFile, ptData) <> True Then
            GoTo errFpgaCfg
        End If

        ' wData gets one element per parsed page with only the address copied, so the read step
        ' supplies the bytes that verifyData compares.
        ReDim wData(UBound(ptData))

        For i = 0 To UBound(wData)
            ReDim wData(i).data(datMax)
            wData(i).address = ptData(i).address
        Next

        If eraseFpgaCfg() <> True Then
            GoTo errFpgaCfg
        End If

        If writeFpgaCfg(ptData) <> True Then
            GoTo errFpgaCfg
        End If

        If readFpgaCfg(wData) <> True Then
            GoTo errFpgaCfg
        End If

        If verifyData(VERIFY_FPGA, ptData, wData) <> True Then
            GoTo errFpgaCfg
        End If

        Update_FPGA = True
        Exit Function

errFpgaCfg:
        Update_FPGA = False
    End Function

    ''' <summary>
    ''' Same sequence for the RM CPU, using a bulk erase and address-indexed pages.
    ''' </summary>
    Public Function Update_Rm_CPU() As Boolean
        Dim strFile() As String
        Dim i As Integer
        Dim wData() As T_DATA
        Dim ptData(0) As T_DATA
        Dim datMax As Integer

        ReDim wData(0)
        datMax = RM_CPU_PAGE_SIZE - 1

        On Error GoTo errRmCpu

        If modFile.ReadResource(TYPE_RM_CPU, strFile) <> True Then
            Exit Function
        End If

        ReDim ptData(0).data(datMax)

        If makeRmCpuData(strFile, ptData) <> True Then
            GoTo errRmCpu
        End If

        ReDim wData(UBound(ptData))

        For i = 0 To UBound(wData)
            ReDim wData(i).data(datMax)
            wData(i).address = ptData(i).address
        Next

        If eraseRmCpu() <> True Then
            GoTo errRmCpu
        End If

        If writeRmCpu(ptData) <> True Then
            GoTo errRmCpu
        End If

        If readRmCpu(wData) <> True Then
            GoTo errRmCpu
        End If

        If verifyData(VERIFY_RM_CPU, ptData, wData) <> True Then
            GoTo errRmCpu
        End If


        Update_Rm_CPU = True
        Exit Function

errRmCpu:
        Update_Rm_CPU = False
    End Function


    ''' <summary>
    ''' Same sequence for the channel plan area but without an erase step, and the image is selected
    ''' by WriteDestinationType rather than a fixed resource type.
    ''' </summary>
    Public Function Update_Ch_Plan() As Boolean
        Dim strFile() As String
        Dim i As Integer
        Dim wData() As T_DATA
        Dim ptData(0) As T_DATA
        Dim datMax As Integer

        ReDim wData(0)
        datMax = RX_EEPROM_PAGE_SIZE - 1

        On Error GoTo errChPlan

        If modFile.ReadResource(WriteDestinationType, strFile) <> True Then
            Exit Function
        End If

        ReDim ptData(0).data(datMax)

        If makeChPlanData(strFile, ptData) <> True Then
            GoTo errChPlan
        End If

        ReDim wData(UBound(ptData))

        For i = 0 To UBound(wData)
            ReDim wData(i).data(datMax)
            wData(i).address = ptData(i).address
        Next

        If writeChPlan(ptData) <> True Then
            GoTo errChPlan
        End If

        If readChPlan(wData) <> True Then
            GoTo errChPlan
        End If

        If verifyData(VERIFY_CH_PLAN, ptData, wData) <> True Then
            GoTo errChPlan
        End If

        Update_Ch_Plan = True
        Exit Function

errChPlan:
        Update_Ch_Plan = False
    End Function

    ''' <summary>
    ''' Sizes both page arrays from getDataSizeFromMotFile and preallocates 1024-byte buffers, then
    ''' parses, erases, writes, reads and verifies. A page count of 0 stops before anything is
    ''' allocated.
    ''' </summary>
    Public Function Update_MainCPU() As Boolean
        Dim strFile() As String
        Dim i As Integer
        Dim wData() As T_DATA
        Dim ptData() As T_DATA
        Dim pageCnt As Integer

        On Error GoTo errMainCPU

        If modFile.ReadResource(TYPE_MAIN_CPU, strFile) <> True Then
            Exit Function
        End If

        pageCnt = getDataSizeFromMotFile(strFile)

        If pageCnt = 0 Then
            Exit Function
        End If

        ReDim ptData(pageCnt - 1)
        ReDim wData(pageCnt - 1)

        For i = 0 To pageCnt - 1
            ReDim ptData(i).data(1023)
            ReDim wData(i).data(1023)
        Next

        If makeMainCpuData(strFile, ptData) <> True Then
            GoTo errMainCPU
        End If

        ' A last page whose address is still 0 is treated as unused and removed from both arrays,
        ' which must stay the same length for verifyData.
        If ptData(UBound(ptData)).address = 0 Then
            ReDim Preserve ptData(UBound(ptData) - 1)
            ReDim Preserve wData(UBound(wData) - 1)
        End If

        For i = 0 To UBound(ptData)
            wData(i).address = ptData(i).address
        Next

        If eraseMainCpuAplArea() <> True Then
            GoTo errMainCPU
        End If

        If writeMainCpuAplArea(ptData) <> True Then
            GoTo errMainCPU
        End If

        If readMainCpuAplArea(wData) <> True Then
            GoTo errMainCPU
        End If

        If verifyData(VERIFY_MAIN_CPU, ptData, wData) <> True Then
            GoTo errMainCPU
        End If


        Update_MainCPU = True
        Exit Function

errMainCPU:
        Update_MainCPU = False
    End Function

End Module

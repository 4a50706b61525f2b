''' <summary>The page builders in modUpdate, through the private functions that the updates call.</summary>
Public Class ImageBuilderTests

    ''' <summary>
    ''' Looks up the private shared method by name and calls it without an instance; reflection
    ''' copies any ByRef arguments back into args, which Build relies on to read the pages back.
    ''' </summary>
    Private Shared Function Invoke(ByVal name As String, ByVal args() As Object) As Object
        Return GetType(modUpdate).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    ''' <summary>Runs a builder on pages seeded as the update seeds them; Nothing if it fails.</summary>
    Private Shared Function Build(ByVal builder As String, ByVal lines() As String, ByVal pageCount As Integer, ByVal pageSize As Integer) As T_DATA()
        Dim pages(pageCount - 1) As T_DATA
        For i As Integer = 0 To pageCount - 1
            ReDim pages(i).data(pageSize - 1)
        Next
        ' The pages travel in args so that a builder that replaces or grows the array is seen: the
        ' FPGA case seeds one page and gets two back from args(1).
        Dim args() As Object = {lines, pages}
        ' A False return becomes Nothing, which the failure cases check with Assert.Null.
        If Not CBool(Invoke(builder, args)) Then Return Nothing
        Return CType(args(1), T_DATA())
    End Function

    ''' <summary>
    ''' Byte k of a page is compared with the image byte at page.address - base + k, and bytes that
    ''' no record names must equal unnamed, which is 0 for the main CPU and &amp;HFF elsewhere; with
    ''' base &amp;H10000, byte 5 of the page at &amp;H10100 is compared with image(&amp;H105).
    ''' </summary>
    Private Shared Sub AssertPages(ByVal pages() As T_DATA, ByVal addresses() As Long, ByVal image As Dictionary(Of Long, Byte), ByVal base As Long, ByVal unnamed As Byte)
        Assert.Equal(addresses, pages.Select(Function(p) p.address).ToArray())
        For Each page As T_DATA In pages
            For k As Integer = 0 To page.data.Length - 1
                Dim expected As Byte
                ' TryGetValue leaves expected at 0 when the key is missing, so the fill byte is
                ' set here.
                If Not image.TryGetValue(page.address - base + k, expected) Then expected = unnamed
                Assert.Equal(expected, page.data(k))
            Next
        Next
    End Sub

    <Fact>
    Public Sub MainCpuPagesFollowTheRecordsAndNeedS0AndS7()
        Dim lines() As String = Images.Sample(TYPE_MAIN_CPU)
        Dim count As Integer = CInt(Invoke("getDataSizeFromMotFile", {lines}))
        Assert.Equal(3, count)
        ' The count has one page to spare when the data ends on a page boundary; it stays blank.
        AssertPages(Build("makeMainCpuData", lines, count, 1024), {&H80000, &H80400, 0}, Images.Records(TYPE_MAIN_CPU), 0, 0)

        ' A jump into another 1 KB block starts a new page at that block.
        Dim jump() As String = {lines(0), "S3150C080000000102030405060708090A0B0C0D0E0F56", "S3150C080800000102030405060708090A0B0C0D0E0F4E", lines.Last()}
        ' Records uses only the low 24 bits of 0C080000 and 0C080800, and the builder places the
        ' pages at &H80000 and &H80800 with no page for &H80400.
        Dim pages() As T_DATA = Build("makeMainCpuData", jump, 2, 1024)
        Assert.Equal({&H80000L, &H80800L}, pages.Select(Function(p) p.address).ToArray())
        ' The second record's 16 data bytes 00 to 0F start the &H80800 page, so byte 15 is &H0F.
        Assert.Equal(15, pages(1).data(15))

        ' Dropping the sample's first line, and then its last line, each makes the builder report
        ' failure.
        Assert.Null(Build("makeMainCpuData", lines.Skip(1).ToArray(), count, 1024))
        Assert.Null(Build("makeMainCpuData", lines.Take(lines.Length - 1).ToArray(), count, 1024))
    End Sub

    <Fact>
    Public Sub MainCpuABlockIsOredIntoItsPageUpToTheLastByte()
        Dim block() As String = {"S315AC0803008080808080808080808080808080808033", "S315AC0803F08080808080808080808080808080808043"}
        Dim lines() As String = Images.Sample(TYPE_MAIN_CPU)
        Dim image As Dictionary(Of Long, Byte) = Images.Records(TYPE_MAIN_CPU)
        ' The block's 16-byte records fall at &H80300 and &H803F0, both inside the first 1 KB
        ' page. Only addresses that the sample already holds get the expected value changed.
        For Each address As Long In image.Keys.Where(Function(a) (a >= &H80300 AndAlso a < &H80310) OrElse a >= &H803F0 AndAlso a < &H80400).ToList()
            ' The expected byte is the sample's byte ORed with &H80, so &H12 would become &H92.
            image(address) = image(address) Or CByte(&H80)
        Next
        ' The block goes just before the final line so that the sample's last line stays last.
        Dim withBlock() As String = lines.Take(lines.Length - 1).Concat(block).Concat({lines.Last()}).ToArray()
        AssertPages(Build("makeMainCpuData", withBlock, 3, 1024), {&H80000, &H80400, 0}, image, 0, 0)

        ' In a one-page image the block's page is the last page.
        Dim onePage() As String = {lines(0), lines(1)}.Concat(block).Concat({lines.Last()}).ToArray()
        Assert.Equal(1, CInt(Invoke("getDataSizeFromMotFile", {onePage})))
        Dim pages() As T_DATA = Build("makeMainCpuData", onePage, 1, 1024)
        ' Offset &H300 is the first byte of the first block record, and &H3FF is the last byte of
        ' the second one (&H3F0 + 15).
        Assert.Equal({CByte(&H80), CByte(&H80)}, {pages(0).data(&H300), pages(0).data(&H3FF)})
    End Sub

    <Fact>
    Public Sub FpgaPagesTakeTheLinearBaseAndFlushThePartPageAtTheEnd()
        Dim lines() As String = Images.Sample(TYPE_FPGA)
        ' One page is seeded, but two come back at 0 and &H100, so the builder grows the array
        ' itself.
        AssertPages(Build("makeFpgaCfgData", lines, 1, 256), {0, &H100}, Images.Records(TYPE_FPGA), 0, &HFF)
        ' An Intel HEX type 04 record sets the upper 16 address bits to 0001, so the pages move to
        ' &H10000 and &H10100. Records ignores this line, which is why base is &H10000.
        lines(0) = ":020000040001F9"
        AssertPages(Build("makeFpgaCfgData", lines, 1, 256), {&H10000, &H10100}, Images.Records(TYPE_FPGA), &H10000, &HFF)
    End Sub

    <Fact>
    Public Sub RemoteCpuPagesAreIndexedByAddressFromZero()
        AssertPages(Build("makeRmCpuData", Images.Sample(TYPE_RM_CPU), 1, 256), {0, &H100}, Images.Records(TYPE_RM_CPU), 0, &HFF)
        ' A record high up allocates every page below it, blank.
        Dim pages() As T_DATA = Build("makeRmCpuData", {":02030000ABCD83", ":00000001FF"}, 1, 256)
        Assert.Equal({0L, &H100L, &H200L, &H300L}, pages.Select(Function(p) p.address).ToArray())
        Assert.Equal({CByte(&HAB), CByte(&HCD), CByte(&HFF)}, pages(3).data.Take(3).ToArray())
        Assert.All(pages(2).data, Sub(b) Assert.Equal(&HFF, b))
    End Sub

    <Fact>
    Public Sub ChannelPlanPagesStayBetween200AndFFF()
        Dim lines() As String = Images.Sample(TYPE_CH_PLAN_CE3338)
        ' Pages are 32 bytes here, so the sample lands in three pages starting at &H200.
        AssertPages(Build("makeChPlanData", lines, 1, 32), {&H200, &H220, &H240}, Images.Records(TYPE_CH_PLAN_CE3338), 0, &HFF)

        Dim data As String = "000102030405060708090A0B0C0D0E0F"
        ' A record at &H01F0 is refused, and so is one at &H2000 on the next line.
        Assert.Null(Build("makeChPlanData", {":1001F000" & data & "F7", ":00000001FF"}, 1, 32))
        Assert.Null(Build("makeChPlanData", {":10200000" & data & "68", ":00000001FF"}, 1, 32))
        ' Past &HFFF the page flushed at the end is dropped.
        Dim pages() As T_DATA = Build("makeChPlanData", {":101FE000" & data & "81", ":101FF000" & data & "71", ":00000001FF"}, 1, 32)
        ' Both 16-byte records fill the single 32-byte page at &H1FE0, and that is the only page
        ' returned.
        Assert.Equal({&H1FE0L}, pages.Select(Function(p) p.address).ToArray())
    End Sub

End Class

''' <summary>The address helpers in modSub, on the fixed-width text of the IP box.</summary>
Public Class IpAddressTests

    <Fact>
    Public Sub CheckIPAddressAcceptsOctetsUpTo255Only()
        Assert.True(CheckIPAddress("255.255.255.255"))
        Assert.True(CheckIPAddress("000.000.000.000"))
        Assert.False(CheckIPAddress("192.168.000.256"))
        ' An octet made of blanks is refused like one over 255.
        Assert.False(CheckIPAddress("192.168.   .001"))
    End Sub

    <Fact>
    Public Sub TrimAndZeroFillReadTheOctetsByPosition()
        ' Leading zeros are dropped in each octet, so 000 becomes 0.
        Assert.Equal("127.0.0.1", TrimStrIp("127.000.000.001"))
        ' Each three-character field is read by position, its blanks dropped and zeros added on
        ' the left, so "12 " becomes 012.
        Assert.Equal("012.001.000.010", ZeroFillStrIp("12 .1  .0  .10 "))
    End Sub

End Class

''' <summary>
''' The packet layout of modCommand and its reading in modEthernet, against a peer on this machine
''' that records each packet and sends each reply in three pieces, the header split, then closes.
''' </summary>
Public Class FramingTests

    Private Shared Function Exchange(ByVal replies As List(Of Byte()), ByVal commands As Action) As List(Of Byte())
        Dim sent As New List(Of Byte())
        Dim listener As New TcpListener(IPAddress.Loopback, 50000)
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Dim peer As Task = Task.Run(Sub()
                                        Using client As TcpClient = listener.AcceptTcpClient()
                                            Dim stream As NetworkStream = client.GetStream()
                                            For Each reply As Byte() In replies
                                                Dim head(3) As Byte
                                                ' Each packet is read as a 4-byte header and then a
                                                ' body whose length is in header bytes 2 and 3, high
                                                ' byte first.
                                                Device.ReadFull(stream, head)
                                                Dim body(head(2) * 256 + head(3) - 1) As Byte
                                                Device.ReadFull(stream, body)
                                                sent.Add(head.Concat(body).ToArray())
                                                ' For a 39-byte reply the pieces are bytes 0 to 1, 2
                                                ' to 4 and 5 to 38. The 50 ms pauses let the pieces
                                                ' arrive separately, so the reader must join them.
                                                Dim cuts() As Integer = {0, 2, Math.Min(5, reply.Length), reply.Length}
                                                For k As Integer = 1 To 3
                                                    stream.Write(reply, cuts(k - 1), cuts(k) - cuts(k - 1))
                                                    Thread.Sleep(50)
                                                Next
                                            Next
                                        End Using
                                    End Sub)
        ' The commands run on the form's thread, and an exception there is rethrown by Ui.Run.
        Ui.Run(Sub()
                   ' The box is put back as it was, for the tests that read it as the window opened.
                   Dim typed As String = Ui.Form.MaskedTxtIp.Text
                   Ui.Form.MaskedTxtIp.Text = "127.000.000.001"
                   Assert.True(ConnectTarget())
                   commands()
                   DisconnectTarget()
                   Ui.Form.MaskedTxtIp.Text = typed
               End Sub)
        listener.Stop()
        ' Wait rethrows any exception from the peer, and sent is read only after the peer has
        ' finished.
        Assert.True(peer.Wait(10000))
        Return sent
    End Function

    Private Shared Function Reply(ByVal category As Byte, ByVal command As Byte, ByVal status As Byte, ByVal data() As Byte) As Byte()
        Dim length As Integer = 3 + data.Length
        ' With 32 data bytes the length is 35, written as 0 and &H23, and it counts category,
        ' command and status.
        Return New Byte() {1, 0, CByte(length \ 256), CByte(length Mod 256), category, command, status}.Concat(data).ToArray()
    End Function

    Private Shared Function Pattern(ByVal count As Integer) As Byte()
        ' Multiplying by the odd number 7 gives 256 distinct values (0, 7, 14 and so on), so a
        ' shifted or misplaced byte shows up.
        Return Enumerable.Range(0, count).Select(Function(i) CByte(i * 7 Mod 256)).ToArray()
    End Function

    <Fact>
    Public Sub ReadsTakeDataAfterTheStatusAndOnlyAnAckAdvancesTheSequence()
        Dim eeprom As New T_DATA With {.address = &H1234}
        ReDim eeprom.data(31)
        Dim main As New T_DATA With {.address = &H80400}
        ReDim main.data(1023)
        Dim results As New List(Of Boolean)
        Dim sent = Exchange(New List(Of Byte()) From {Reply(3, 5, &H41, Pattern(32)), Reply(5, 2, &H41, Pattern(1024)), Reply(3, 5, &H4E, {}), Reply(3, 5, &H41, Pattern(32))},
                            Sub()
                                results.Add(CmdTestReadRxEepromPage(eeprom))
                                results.Add(CmdMainCpuFlashPageRead(main))
                                results.Add(CmdTestReadRxEepromPage(eeprom))
                                results.Add(CmdTestReadRxEepromPage(eeprom))
                            End Sub)
        ' Only the third reply carries NAK (&H4E), so only that read fails.
        Assert.Equal({True, True, False, True}, results)
        ' The body length is 4, followed by category 3, command 5 and the EEPROM address &H1234
        ' split into &H12 and &H34.
        Assert.Equal({CByte(1), sent(0)(1), CByte(0), CByte(4), CByte(3), CByte(5), CByte(&H12), CByte(&H34)}, sent(0))
        ' The body length is 6, followed by category 5, command 2 and &H80400 as four bytes 00 08
        ' 04 00.
        Assert.Equal({CByte(0), CByte(6), CByte(5), CByte(2), CByte(0), CByte(8), CByte(4), CByte(0)}, sent(1).Skip(2).ToArray())
        Assert.Equal(Pattern(32), eeprom.data)
        Assert.Equal(32, eeprom.size)
        Assert.Equal(Pattern(1024), main.data)
        Assert.Equal(1024, main.size)
        Assert.Equal(CByte((sent(0)(1) + 1) Mod 256), sent(1)(1))
        Assert.Equal(CByte((sent(1)(1) + 1) Mod 256), sent(2)(1))
        ' After the NAK, the next packet reuses the same sequence byte. Each ACK moves it up by
        ' one, wrapping from 255 to 0.
        Assert.Equal(sent(2)(1), sent(3)(1))
    End Sub

    <Fact>
    Public Sub AReplyCutShortByTheClosedConnectionFails()
        Dim eeprom As New T_DATA With {.address = &H1234}
        ReDim eeprom.data(31)
        ' Cut in the header, then in the body.
        For Each cut As Integer In {2, 9}
            Dim result As Boolean = True
            Exchange(New List(Of Byte()) From {Reply(3, 5, &H41, Pattern(32)).Take(cut).ToArray()}, Sub() result = CmdTestReadRxEepromPage(eeprom))
            Assert.False(result)
        Next
    End Sub

    <Fact>
    Public Sub WritesPutTheLengthHighByteFirstAndSplitTheAddress()
        Dim main As New T_DATA With {.address = &H80400, .size = 1024, .data = Pattern(1024)}
        Dim fpga As New T_DATA With {.address = &H12345, .size = 256, .data = Pattern(256)}
        Dim sent = Exchange(New List(Of Byte()) From {Reply(5, 1, &H41, {}), Reply(1, 3, &H41, {})},
                            Sub()
                                Assert.True(CmdMainCpuFlashPageWrite(main))
                                Assert.True(CmdCfgFlashPageProgram(fpga))
                            End Sub)
        ' &H406 is 1030, which is category, command, four address bytes and 1024 data bytes. The
        ' address &H80400 goes out as 00 08 04 00.
        Assert.Equal({CByte(4), CByte(6), CByte(5), CByte(1), CByte(0), CByte(8), CByte(4), CByte(0)}, sent(0).Skip(2).Take(8).ToArray())
        Assert.Equal(Pattern(1024), sent(0).Skip(10).ToArray())
        ' &H105 is 261, which is category, command, three address bytes and 256 data bytes, so the
        ' FPGA data starts at byte 9.
        Assert.Equal({CByte(1), CByte(5), CByte(1), CByte(3), CByte(1), CByte(&H23), CByte(&H45)}, sent(1).Skip(2).Take(7).ToArray())
        Assert.Equal(Pattern(256), sent(1).Skip(9).ToArray())
    End Sub

End Class

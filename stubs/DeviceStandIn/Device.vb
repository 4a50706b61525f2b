' STAND-IN for the network device that the updater writes, not the device itself. It listens on
' 127.0.0.1 port 50000, answers the commands that modCommand sends in the packet layout that
' modEthernet reads, and keeps the device's flash and EEPROM in memory.

Public Class Device

    Public Const PORT As Integer = 50000
    Private Const ACK As Byte = &H41, NAK As Byte = &H4E

    Public ReadOnly MainCpuFlash As New Memory
    Public ReadOnly FpgaFlash As New Memory
    Public ReadOnly RmCpuFlash As New Memory
    Public ReadOnly RxEeprom As New Memory

    Private ReadOnly kind As String
    Private ReadOnly gate As New Object
    Private listener As TcpListener

    ''' <summary>
    ''' kind is the device kind that boot version info reports. The EEPROM starts with the
    ''' address &amp;H220 in bytes 1 and 2 of the page at &amp;H200, and planCode in byte 1 of that page.
    ''' </summary>
    Public Sub New(ByVal kind As String, ByVal planCode As Byte)
        Me.kind = kind
        RxEeprom.Write(&H201, New Byte() {&H20, &H2}, 0, 2)
        RxEeprom.Write(&H221, New Byte() {planCode}, 0, 1)
    End Sub

    Public Sub Start()
        listener = New TcpListener(IPAddress.Loopback, PORT)
        ' Lets a new stand-in listen while a connection that the updater left open is still there.
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Dim accepter As New Thread(AddressOf AcceptLoop)
        accepter.IsBackground = True
        accepter.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                Dim server As New Thread(Sub() Serve(client))
                server.IsBackground = True
                server.Start()
            Loop
        Catch ex As SocketException       ' the listener was stopped
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>
    ''' Answers packets on one connection until the peer closes it.
    ''' </summary>
    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim head(3) As Byte
            Try
                Do While ReadFull(stream, head)
                    Dim body(head(2) * 256 + head(3) - 1) As Byte
                    If Not ReadFull(stream, body) Then Exit Do
                    Dim data() As Byte = New Byte() {}
                    Dim status As Byte
                    SyncLock gate
                        status = Execute(body, data)
                    End SyncLock
                    Dim reply(6 + data.Length) As Byte
                    reply(0) = head(0)
                    reply(1) = head(1)
                    reply(2) = CByte((reply.Length - 4) \ 256)
                    reply(3) = CByte((reply.Length - 4) Mod 256)
                    reply(4) = body(0)
                    reply(5) = body(1)
                    reply(6) = status
                    data.CopyTo(reply, 7)
                    stream.Write(reply, 0, reply.Length)
                Loop
            Catch ex As System.IO.IOException  ' the peer went away
            End Try
        End Using
    End Sub

    Public Shared Function ReadFull(ByVal stream As NetworkStream, ByVal buffer() As Byte) As Boolean
        Dim count As Integer = 0
        Do While count < buffer.Length
            Dim n As Integer = stream.Read(buffer, count, buffer.Length - count)
            If n = 0 Then Return False
            count += n
        Loop
        Return True
    End Function

    ''' <summary>
    ''' p holds the category, the command and its parameters. Returns the status; data is what
    ''' follows it in the reply.
    ''' </summary>
    Private Function Execute(ByVal p() As Byte, ByRef data() As Byte) As Byte
        Dim blockPage As Long = If(p.Length >= 5, p(2) * &H10000L + p(3) * 256L + p(4), 0)
        Dim mainAddress As Long = If(p.Length >= 6, p(2) * &H1000000L + p(3) * &H10000L + p(4) * 256L + p(5), 0)
        Dim eepromAddress As Long = If(p.Length >= 4, p(2) * 256L + p(3), 0)

        Select Case p(0) * 256 + p(1)
            Case &H100 : Log("FPGA type read", 0, 0)
            Case &H101
                FpgaFlash.EraseRange(p(2) * &H10000L, &H10000)
                Log("FPGA sector erase", p(2) * &H10000L, &H10000)
            Case &H103
                FpgaFlash.Write(blockPage, p, 5, p.Length - 5)
                Log("FPGA page program", blockPage, p.Length - 5)
            Case &H104
                data = FpgaFlash.Read(blockPage, 256)
                Log("FPGA page read", blockPage, 256)
            Case &H200 : Log("remote CPU type read", 0, 0)
            Case &H201
                RmCpuFlash.Clear()
                Log("remote CPU bulk erase", 0, 0)
            Case &H202
                RmCpuFlash.Write(blockPage, p, 5, p.Length - 5)
                Log("remote CPU page program", blockPage, p.Length - 5)
            Case &H203
                data = RmCpuFlash.Read(blockPage, 256)
                Log("remote CPU page read", blockPage, 256)
            Case &H305
                data = RxEeprom.Read(eepromAddress, 32)
                Log("EEPROM page read", eepromAddress, 32)
            Case &H306
                RxEeprom.Write(eepromAddress, p, 4, p.Length - 4)
                Log("EEPROM page write", eepromAddress, p.Length - 4)
            Case &H500
                MainCpuFlash.EraseRange(p(2) * &H10000L, &H10000)
                Log("main CPU sector erase", p(2) * &H10000L, &H10000)
            Case &H501
                MainCpuFlash.Write(mainAddress, p, 6, p.Length - 6)
                Log("main CPU page write", mainAddress, p.Length - 6)
            Case &H502
                data = MainCpuFlash.Read(mainAddress, 1024)
                Log("main CPU page read", mainAddress, 1024)
            Case &H505 : Log("main CPU reboot", 0, 0)
            Case &H506 : Log("main CPU enter self program", 0, 0)
            Case &H507
                data = System.Text.Encoding.ASCII.GetBytes(("BOOT V1.00 " & kind & "   ").Substring(0, 16))
                Log("main CPU boot version info", 0, 16)
            Case Else
                Log("unknown command " & Hex(p(0) * 256 + p(1)), 0, 0)
                Return NAK
        End Select
        Return ACK
    End Function

    Private Shared Sub Log(ByVal kindOfCommand As String, ByVal address As Long, ByVal size As Integer)
        Console.WriteLine("{0}: address &H{1:X}, {2} bytes", kindOfCommand, address, size)
    End Sub

End Class

''' <summary>
''' Sparse byte memory in which every byte reads &amp;HFF until it is written.
''' </summary>
Public Class Memory

    Private ReadOnly bytes As New Dictionary(Of Long, Byte)

    Public Sub Write(ByVal address As Long, ByVal source() As Byte, ByVal offset As Integer, ByVal count As Integer)
        For i As Integer = 0 To count - 1
            bytes(address + i) = source(offset + i)
        Next
    End Sub

    Public Function Read(ByVal address As Long, ByVal count As Integer) As Byte()
        Dim result(count - 1) As Byte
        For i As Integer = 0 To count - 1
            If Not bytes.TryGetValue(address + i, result(i)) Then result(i) = &HFF
        Next
        Return result
    End Function

    Public Sub EraseRange(ByVal address As Long, ByVal count As Long)
        For a As Long = address To address + count - 1
            bytes.Remove(a)
        Next
    End Sub

    Public Sub Clear()
        bytes.Clear()
    End Sub

End Class

''' <summary>
''' Command line: [device kind, "RX" if left out] [channel plan code, 41 if left out].
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        Dim kind As String = If(args.Length > 0, args(0), "RX")
        Dim planCode As Byte = If(args.Length > 1, CByte(args(1)), CByte(41))
        Dim stand As New Device(kind, planCode)
        stand.Start()
        Console.WriteLine("Stand-in device {0} with channel plan code {1} on 127.0.0.1 port {2}", kind, planCode, Device.PORT)
        Thread.Sleep(Timeout.Infinite)
    End Sub

End Module

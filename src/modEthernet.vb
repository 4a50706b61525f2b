' Keeps one TCP connection to the target and exchanges request and reply packets over it.
' ConnectTarget must succeed before SendEthernetPacket is called. Every routine here shares
' objTcpClient, and SendEthernetPacket takes a fresh objNetStream from it on each call. A reply is
' framed by a four-byte header whose last two bytes give the body length. The waiting loops call
' Application.DoEvents so the form stays responsive, which also lets other UI handlers run
' mid-exchange.
Imports System.Net.Sockets

Module modEthernet

    ''' <summary>
    ''' Replaced on every SendEthernetPacket call; it is the stream of the current objTcpClient.
    ''' </summary>
    Private objNetStream As NetworkStream
    Private objTcpClient As TcpClient
    ''' <summary>
    ''' Header length of every reply; bytes 2 and 3 of the header carry the body length.
    ''' </summary>
    Private Const _
    GET_RCV_SIZE As Integer = 4


    ''' <summary>
    ''' Returns True once a TCP connection is open, or False after repeated ping failures or any
    ''' exception in the loop; the client is closed on failure.
    ''' </summary>
    Public Function ConnectTarget() As Boolean
        Dim ipAddress As System.Net.IPAddress
        Dim pingTime As Integer
        Dim tmpIp As String
        Dim portNumber As Integer

        Dim ping As New System.Net.NetworkInformation.Ping
        Dim reply As System.Net.NetworkInformation.PingReply
        ' Parse errors here (including those from TrimStrIp's CInt) lie outside the Try, so they
        ' reach the caller as exceptions instead of a False result.
        tmpIp = TrimStrIp(FrmMain.MaskedTxtIp.Text)
        ipAddress = System.Net.IPAddress.Parse(tmpIp)
        portNumber = 50000
        ' Any previous connection is closed and a new TcpClient created, because a closed
        ' TcpClient cannot be reconnected.
        If IsConnect() Then objTcpClient.Close()
        objTcpClient = New TcpClient
        Do
            Application.DoEvents()
            With objTcpClient
                Try
                    ' CONFIRMATION CONNECTION WITH PING 
                    reply = ping.Send(ipAddress, 500)
                    ' The TCP connect is attempted only after a successful ping; a refused or
                    ' timed-out Connect throws and is not retried.
                    If reply.Status = System.Net.NetworkInformation.IPStatus.Success Then
                        ' CONNECT ETHERNET
                        .Connect(ipAddress, portNumber)
                        Exit Do

                    Else
                        ' Counter trace: failures at counts 0 to 4 increment and wait, and the
                        ' failure seen at count 5 aborts.
                        If pingTime >= MAX_CONNECT_CNT Then GoTo ConnectErr Else pingTime += 1
                        Call SoftWait(WAIT_2SEC)
                    End If

                Catch ex As Exception  ' TCP ERROR
                    ' Exceptions from Ping.Send or Connect end the attempt at once, with no
                    ' further retries.
                    GoTo ConnectErr
                End Try
            End With
        Loop
        ping.Dispose()
        Return True
ConnectErr:
        objTcpClient.Close()
        ping.Dispose()
        Return False
    End Function

    Public Function DisconnectTarget() As Boolean
        With objTcpClient
            Try
                .Close()
            Catch ex As Exception
                MsgBox(ex.Message)
                GoTo DisconnectErr
            End Try
        End With
        Return True
DisconnectErr:
        Return False
    End Function

    ''' <summary>
    ''' A client that is still Nothing raises an error, which the handler turns into False.
    ''' </summary>
    Public Function IsConnect() As Boolean
        On Error GoTo CheckErr
        ' Connected reflects the socket state as of the last operation, so a peer that has dropped
        ' may still report True here.
        Return objTcpClient.Connected
CheckErr:
        Return False
    End Function


    ''' <summary>
    ''' Sends sndSize bytes, then reads one framed reply into pRcvData and sets pRcvSize to header
    ''' plus body length. Returns False on a timeout, a closed connection or any exception. pRcvData
    ''' must already be large enough for the whole reply, or Read throws and the call fails.
    ''' </summary>
    Public Function SendEthernetPacket(ByVal sndData() As Byte, ByVal sndSize As Integer, ByRef pRcvData() As Byte, ByRef pRcvSize As Integer) As Boolean
        Dim step1 As Integer = 0
        Dim scnt As Integer = 0
        Dim totalSize As Integer = 0
        Dim rcvOneSize As Integer
        With objTcpClient
            ' Both timeouts are 10000 ms; a Read that waits longer throws, and the Catch turns
            ' that into False.
            .SendTimeout = TCP_SEND_TIMEOUT
            .ReceiveTimeout = TCP_RCV_TIMEOUT
        End With
        Try
            objNetStream = objTcpClient.GetStream
            With objNetStream
                .Write(sndData, 0, sndSize)
                Do
                Application.DoEvents()
                Select Case step1
                    Case 0
                        ' A header that arrives in pieces is gathered at scnt, which starts the
                        ' body count at 0 again once the header is whole.
                        rcvOneSize = .Read(pRcvData, scnt, GET_RCV_SIZE - scnt)
                        scnt += rcvOneSize
                        If scnt = GET_RCV_SIZE Then
                            ' The body length is big-endian; for header bytes 2 and 3 equal to 1
                            ' and 16 it is 1*256+16 = 272, giving pRcvSize 276.
                            totalSize = pRcvData(2) * 256 + pRcvData(3)
                            scnt = 0
                            step1 = 1
                        End If

                    Case 1
                        ' Body bytes land directly after the header; with totalSize 0 this reads 0
                        ' bytes, scnt stays 0, and the loop exits with success before the
                        ' zero-read check.
                        rcvOneSize = .Read(pRcvData, GET_RCV_SIZE + scnt, totalSize - scnt)
                        scnt += rcvOneSize
                        If scnt = totalSize Then
                            pRcvSize = GET_RCV_SIZE + totalSize
                            Exit Do
                        End If

                End Select
                ' Short of a whole reply, Read returns 0 only when the peer has closed the connection.
                If rcvOneSize = 0 Then GoTo RcvErr

            Loop
            End With
        Catch ex As Exception
            GoTo RcvErr
        End Try


        Return True

RcvErr:
        Return False


    End Function


End Module

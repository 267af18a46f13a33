' Keeps one TCP link per target slot (the main CPU and three sub CPUs) in the shared tNetworkInfo
' array, and exchanges length-prefixed request/response packets over it. SetNetworkInformation
' must store a slot's address and port before ConnectTarget pings and connects that slot.
' SendEthernetPacket then uses the connected client, and DisconnectTarget or the next
' ConnectTarget closes it. ChecktoConflictIPAddress checks for duplicates across the main target
' address, the given sub addresses and the local IPv4 addresses found by GetNetworkInterface.
Option Strict Off
Option Explicit On
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Module modEthernet

    '==============================================================================
    '   Define
    '==============================================================================
    Private objNetStream As NetworkStream
    Private objTcpClient As TcpClient
    ''' <summary>
    ''' Every reply begins with this many header bytes, and the bytes at indexes 2 and 3 carry the
    ''' length of the data that follows.
    ''' </summary>
    Private Const GET_RCV_SIZE As Integer = 4          ' 4byte

    Public Const MAX_NETWORK_NUM As Integer = 4

    Public Enum E_NET_INDEX
        MAIN_CPU = 0
        SUB_CPU1 = 1
        SUB_CPU2 = 2
        SUB_CPU3 = 3
    End Enum

    Public Structure T_NETWORK_INFO
        Dim destIPAddress As System.Net.IPAddress
        Dim destPortNo As Integer
        Dim objNetStream As NetworkStream
        Dim objTcpClient As TcpClient
    End Structure

    ''' <summary>
    ''' Per-slot connection state shared by every function here, indexed with E_NET_INDEX.
    ''' </summary>
    Public tNetworkInfo(MAX_NETWORK_NUM - 1) As T_NETWORK_INFO

    '------------------------------------------------------------------------------
    '   Function Name   : ConnectTarget
    '   Description     : Connect to the target
    '------------------------------------------------------------------------------
    Public Function ConnectTarget(ByVal eIndex As E_NET_INDEX) As Boolean
        Dim cnt As Integer
        Dim objPing As New Ping()
        Dim ret As PingReply
        Dim Addr As IPAddress = tNetworkInfo(eIndex).destIPAddress
        Dim PortNo As Integer = tNetworkInfo(eIndex).destPortNo

        ' Any previous client for the slot is closed and replaced, so each call starts from a
        ' fresh TcpClient.
        If tNetworkInfo(eIndex).objTcpClient IsNot Nothing Then tNetworkInfo(eIndex).objTcpClient.Close()
        tNetworkInfo(eIndex).objTcpClient = New TcpClient

        While (1)
            With tNetworkInfo(eIndex).objTcpClient
                Try
                    ' @@@@ Setup Target PC information @@@@
                    ret = objPing.Send(Addr, 500)

                    ' A ping with a 500 ms timeout comes first, and only a reply leads to Connect.
                    ' A failed ping is retried after SoftWait(WAIT_2SEC): cnt runs from 0 to 5, so
                    ' six pings and five waits happen before giving up.
                    If (ret.Status = IPStatus.Success) Then
                        .Connect(Addr, PortNo)
                        ControlReadOnlyTextBox(True)
                        Exit While
                    Else
                        If (cnt >= MAX_CONNECT_CNT) Then
                            GoTo exitP
                        Else
                            cnt += 1
                            SoftWait(WAIT_2SEC)
                        End If
                    End If

                Catch ex As Exception
                    ' Any exception, including a refused Connect, takes the failure path, which
                    ' closes the new client and returns False.
                    GoTo exitP
                End Try
            End With
        End While

        objPing.Dispose()
        Return True

exitP:
        objPing.Dispose()
        tNetworkInfo(eIndex).objTcpClient.Close()
        Return False

    End Function

    '------------------------------------------------------------------------------
    '   Function Name   : DisconnectTarget
    '   Description     : 
    '------------------------------------------------------------------------------
    Public Function DisconnectTarget(ByVal eIndex As E_NET_INDEX) As Boolean

        With tNetworkInfo(eIndex).objTcpClient
            Try
                .Close()
            Catch ex As Exception
                MsgBox(ex.Message)
                GoTo exitP
            End Try

        End With

        Return True
exitP:
        Return False
    End Function

    '------------------------------------------------------------------------------
    '	Function Name   :   IsConnect
    '	Description		:	'Check the environment, and retun the result.
    '------------------------------------------------------------------------------
    Public Function IsConnect(ByVal eIndex As E_NET_INDEX) As Boolean
        ' Any error, such as no client ever having been created for the slot, yields False instead
        ' of raising.
        On Error GoTo exitP
        Return (tNetworkInfo(eIndex).objTcpClient.Connected)

exitP:
        Return (False)
    End Function

    '------------------------------------------------------------------------------
    '	Function Name	: SendEthernetPacket
    '	Description		: Send the continued Ethernet Packet
    '------------------------------------------------------------------------------
    Public Function SendEthernetPacket( _
                    ByVal eIndex As E_NET_INDEX, _
                    ByVal sndData() As Byte, _
                    ByVal sndSize As Integer, _
                    ByRef pRcvData() As Byte, ByRef pRcvSize As Integer) _
                    As Boolean

        Dim dataLength As Integer
        Dim lpCommBuffer(2048) As Byte
        Dim opRet As Integer
        Dim state As Integer = 0
        Dim recvSize As Integer = 0

        With tNetworkInfo(eIndex).objTcpClient
            ' Both timeouts are in milliseconds (10 s). A Read that times out throws, and the
            ' Catch turns that into False.
            .SendTimeout = TCP_SEND_TIMEOUT
            .ReceiveTimeout = TCP_RCV_TIMEOUT
        End With

        With tNetworkInfo(eIndex).objTcpClient

            Try
                tNetworkInfo(eIndex).objNetStream = .GetStream

                With tNetworkInfo(eIndex).objNetStream

                    ' The whole request goes out in one Write. A two-state loop then parses the
                    ' reply: state 0 collects the header and state 1 collects the data.
                    .Write(sndData, 0, sndSize)

                    While (1)

                        Select Case (state)
                            Case 0      'Read Length
                                ' pRcvData is filled in place, so the caller must pass an array
                                ' that holds at least 4 plus the reply length bytes. The header
                                ' lands at indexes 0 to 3.
                                opRet = .Read(pRcvData, recvSize, GET_RCV_SIZE - recvSize)
                                If (opRet = 0) Then GoTo exitP
                                recvSize = recvSize + opRet
                                If (recvSize = GET_RCV_SIZE) Then
                                    ' The length is big-endian: byte 2 = &H01 and byte 3 = &H04
                                    ' give 260 data bytes, which are read into pRcvData from index
                                    ' 4.
                                    dataLength = pRcvData(2) * &H100 + pRcvData(3)       'MSB First
                                    recvSize = 0
                                    state = 1
                                End If
                            Case 1
                                ' Loops until the full length has arrived, because a stream Read
                                ' can return fewer bytes than requested. A Read of 0 bytes means
                                ' the peer closed the link.
                                opRet = .Read(pRcvData, GET_RCV_SIZE + recvSize, dataLength - recvSize)

                                recvSize = recvSize + opRet
                                ' On success pRcvSize counts the header plus the data, which is 4
                                ' + 260 = 264 in the example above. With a length of 0 the Read
                                ' asks for 0 bytes, recvSize already equals dataLength, and the
                                ' packet is 4 bytes long.
                                If (recvSize = dataLength) Then
                                    pRcvSize = GET_RCV_SIZE + dataLength
                                    GoTo Exit_loop
                                ElseIf (opRet = 0) Then
                                    GoTo exitP
                                End If
                        End Select
                    End While
Exit_loop:

                End With

            Catch ex As Exception
                ' A missing client, a failed Write or Read, or a pRcvData too small for the reply
                ' all end here as False.
                GoTo exitP
            End Try
        End With

        Return (True)

exitP:
        Return (False)

    End Function

    ''' <summary>
    ''' Returns True when no address appears twice. resultIP receives every address checked, in the
    ''' order built below, whether or not a duplicate was found. An exception, such as an unparsable
    ''' entry in strSubIp, returns False before resultIP is filled.
    ''' </summary>
    Public Function ChecktoConflictIPAddress(ByVal strSubIp() As String, ByRef resultIP() As String) As Boolean
        On Error GoTo exitP

        Dim noConflict As Boolean = True
        Dim i As Integer
        Dim j As Integer
        Dim ipLocal() As IPAddress = Nothing
        Dim networkIP() As IPAddress = Nothing
        Dim totalIP() As IPAddress = Nothing
        Dim iCou As Integer = 0
        Dim netCou As Integer

        netCou = GetNetworkInterface(ipLocal)

        ReDim networkIP(UBound(strSubIp))

        For i = 0 To UBound(strSubIp)
            networkIP(i) = System.Net.IPAddress.Parse(strSubIp(i))
        Next i

        ' The array has one slot for the main target, one per sub address and one per local
        ' address. For example, 1 + 3 + 2 = 6 entries: index 0 is the main target, 1 to 3 are the
        ' subs, and 4 and 5 are local.
        Dim ipMax As Integer = netCou + 1 + networkIP.Length
        ReDim totalIP(ipMax - 1)
        totalIP(iCou) = tNetworkInfo(0).destIPAddress
        iCou = iCou + 1
        For i = 0 To UBound(networkIP)
            totalIP(iCou + i) = networkIP(i)
        Next i
        ' After the loop, i equals networkIP.Length, so iCou points just past the last sub
        ' address.
        iCou = iCou + i
        ' With no active IPv4 interface, ipLocal stays Nothing and UBound raises. The function then
        ' returns False.
        For i = 0 To UBound(ipLocal)
            totalIP(iCou + i) = ipLocal(i)
        Next i

        ' Each entry is compared with every later entry. Object.Equals uses IPAddress value
        ' equality, so two separately parsed copies of one address count as a conflict. The first
        ' match stops both loops.
        For i = 0 To UBound(totalIP) - 1
            For j = i To UBound(totalIP) - 1
                If (Object.Equals(totalIP(i), totalIP(j + 1)) = True) Then
                    noConflict = False
                    Exit For
                End If
            Next j
            If (noConflict = False) Then
                Exit For
            End If
        Next i

        ReDim resultIP(UBound(totalIP))
        For i = 0 To UBound(totalIP)
            resultIP(i) = totalIP(i).ToString
        Next

        ChecktoConflictIPAddress = noConflict
        Exit Function

exitP:
        Return (False)
    End Function
    ''' <summary>
    ''' IPAddress.Parse raises on a malformed string and nothing here catches it. The caller sees
    ''' the exception and the slot is left unchanged.
    ''' </summary>
    Public Sub SetNetworkInformation(ByVal index As E_NET_INDEX, ByVal strIP As String, ByVal intPort As Integer)
        tNetworkInfo(index).destIPAddress = System.Net.IPAddress.Parse(strIP)
        tNetworkInfo(index).destPortNo = intPort
    End Sub
    ''' <summary>
    ''' Collects the IPv4 unicast addresses of interfaces that are up and are neither loopback nor
    ''' tunnel, and returns how many were found. pIP should be Nothing on entry so that each newly
    ''' added slot matches count. On an error it returns 0, and pIP may be left partly filled.
    ''' </summary>
    Public Function GetNetworkInterface(ByRef pIP() As IPAddress) As Integer
        On Error GoTo exitP

        Dim count As Integer

        Dim objNic As System.Net.NetworkInformation.NetworkInterface
        Dim nics As System.Net.NetworkInformation.NetworkInterface() _
                    = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
        Dim properties As System.Net.NetworkInformation.IPInterfaceProperties
        Dim ad As System.Net.NetworkInformation.UnicastIPAddressInformation


        count = 0
        For Each objNic In nics
            If objNic.OperationalStatus = System.Net.NetworkInformation.OperationalStatus.Up _
                    AndAlso objNic.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Loopback _
                    AndAlso objNic.NetworkInterfaceType <> System.Net.NetworkInformation.NetworkInterfaceType.Tunnel Then


                properties = objNic.GetIPProperties()
                If Not properties Is Nothing Then
                    For Each ad In properties.UnicastAddresses
                        If ad.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then

                            If (pIP Is Nothing) = True Then
                                ReDim pIP(0)
                            Else
                                ReDim Preserve pIP(UBound(pIP) + 1)
                            End If

                            pIP(count) = ad.Address
                            count = count + 1
                        End If
                    Next
                End If
            End If
        Next

        GetNetworkInterface = count
        Exit Function

exitP:
        Return (0)

    End Function
End Module

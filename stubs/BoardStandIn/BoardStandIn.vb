''' <summary>
''' STAND-IN for the PB-01 board, which is a device these machines do not have. It is not the
''' board's firmware: it answers the updater's command frames (modCommand, modEthernet) for the
''' main CPU on port 50003 and sub CPUs 1 to 3 on port 50004, and keeps each unit's flash in
''' memory so that what the updater writes can be read back and verified.
''' Start: BoardStandIn.exe [main address [sub1 sub2 sub3]] (default 127.0.0.1, 127.0.0.2 to .4).
''' </summary>
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class BoardUnit
    Private Const ACK As Byte = &H41
    Private Const NAK As Byte = &H4E
    Private Const APL_START As Integer = &H20000

    Public ReadOnly Name As String
    ''' <summary>CPU flash, 1 MB; sectors of 4 KB, the application area from &amp;H20000.</summary>
    Public ReadOnly Flash(&HFFFFF) As Byte
    ''' <summary>FPGA configuration flash (main CPU only), three-byte addresses, 16 KB sectors.</summary>
    Public ReadOnly CfgFlash() As Byte
    Public Nvr As UShort = &HFFFF

    Private ReadOnly listener As TcpListener
    Private ReadOnly bootVersion As String
    Private ReadOnly subAddresses() As IPAddress

    ''' <summary>subAddresses is Nothing for a sub CPU: only the main CPU has them and the configuration flash.</summary>
    Public Sub New(ByVal name As String, ByVal address As IPAddress, ByVal port As Integer, ByVal subAddresses() As IPAddress)
        Me.Name = name
        Me.subAddresses = subAddresses
        bootVersion = If(subAddresses Is Nothing, "BOOTLOADER RX100", "BOOTLOADER PB100")
        If subAddresses IsNot Nothing Then CfgFlash = New Byte(&HFFFFFF) {}
        Fill(Flash, 0, Flash.Length)
        If CfgFlash IsNot Nothing Then Fill(CfgFlash, 0, CfgFlash.Length)
        listener = New TcpListener(address, port)
    End Sub

    Public ReadOnly Property Endpoint As EndPoint
        Get
            Return listener.LocalEndpoint
        End Get
    End Property

    Public Sub Start()
        listener.Start()
        Dim worker As New Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Shared Sub Fill(ByVal memory() As Byte, ByVal start As Integer, ByVal count As Integer)
        For i As Integer = start To start + count - 1
            memory(i) = &HFF
        Next
    End Sub

    ''' <summary>One connection at a time, as the board takes them.</summary>
    Private Sub Serve()
        Do
            Dim client As TcpClient
            Try
                client = listener.AcceptTcpClient()
            Catch ex As SocketException
                Exit Sub   ' listener stopped
            End Try
            Try
                Using stream As NetworkStream = client.GetStream()
                    Dim closeAfter As Boolean = False
                    Do Until closeAfter
                        Dim header() As Byte = ReadBytes(stream, 4)
                        If header Is Nothing Then Exit Do
                        Dim body() As Byte = ReadBytes(stream, header(2) * 256 + header(3))
                        If body Is Nothing OrElse body.Length < 2 Then Exit Do
                        Dim data() As Byte = Answer(body, closeAfter)
                        Dim length As Integer = 3 + If(data Is Nothing, 0, data.Length)
                        Dim reply(3 + length) As Byte
                        reply(0) = header(0)
                        reply(1) = header(1)
                        reply(2) = CByte(length \ 256)
                        reply(3) = CByte(length Mod 256)
                        reply(4) = body(0)
                        reply(5) = body(1)
                        reply(6) = If(data Is Nothing, NAK, ACK)
                        If data IsNot Nothing Then data.CopyTo(reply, 7)
                        stream.Write(reply, 0, reply.Length)
                    Loop
                End Using
            Catch ex As Exception
                Console.WriteLine(Name & ": " & ex.Message)
            Finally
                client.Close()
            End Try
        Loop
    End Sub

    Private Shared Function ReadBytes(ByVal stream As NetworkStream, ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n As Integer = stream.Read(buffer, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return buffer
    End Function

    Private Shared Function Address(ByVal body() As Byte, ByVal width As Integer) As Integer
        Dim value As Integer = 0
        For i As Integer = 0 To width - 1
            value = value * 256 + body(2 + i)
        Next
        Return value
    End Function

    ''' <summary>Flash programming only clears bits: a page that was not erased reads back wrong.</summary>
    Private Shared Sub Program(ByVal memory() As Byte, ByVal start As Integer, ByVal body() As Byte, ByVal offset As Integer)
        For i As Integer = 0 To body.Length - offset - 1
            memory(start + i) = memory(start + i) And body(offset + i)
        Next
    End Sub

    Private Function Programmed() As Integer
        Programmed = Flash.Count(Function(b) b <> &HFF)
        If CfgFlash IsNot Nothing Then Programmed += CfgFlash.Count(Function(b) b <> &HFF)
    End Function

    ''' <summary>Returns the reply data for body (command ID, command sequence, data), or Nothing for NAK.</summary>
    Private Function Answer(ByVal body() As Byte, ByRef closeAfter As Boolean) As Byte()
        Select Case body(0)
            Case &H5    ' main CPU commands, on every unit
                Select Case body(1)
                    Case &H0    ' sector erase
                        If body(2) < APL_START \ 4096 Then Return Nothing
                        Fill(Flash, body(2) * 4096, 4096)
                        Return New Byte() {}
                    Case &H1    ' page write
                        Dim start As Integer = Address(body, 4)
                        If start < APL_START OrElse start + body.Length - 6 > Flash.Length Then Return Nothing
                        Program(Flash, start, body, 6)
                        Return New Byte() {}
                    Case &H2    ' page read
                        Dim page(1023) As Byte
                        Array.Copy(Flash, Address(body, 4), page, 0, page.Length)
                        Return page
                    Case &H5, &H6    ' reboot, enter self-program: the unit drops the link
                        closeAfter = True
                        Console.WriteLine(Name & If(body(1) = &H5, ": reboot, " & Programmed() & " bytes programmed", ": boot loader"))
                        Return New Byte() {}
                    Case &H7    ' boot version info
                        Return Text.Encoding.ASCII.GetBytes(bootVersion)
                    Case &H8    ' sub CPU addresses
                        If subAddresses Is Nothing Then Return Nothing
                        Dim list As New List(Of Byte) From {CByte(subAddresses.Length)}
                        For Each subAddress As IPAddress In subAddresses
                            list.AddRange(subAddress.GetAddressBytes())
                        Next
                        Return list.ToArray()
                End Select
            Case &H1    ' configuration flash commands, main CPU only
                If CfgFlash Is Nothing Then Return Nothing
                Select Case body(1)
                    Case &H0    ' flash type: Altera, EPCQ
                        Return New Byte() {&H20, &HBA}
                    Case &H1    ' sector erase
                        Fill(CfgFlash, body(2) * &H4000, &H4000)
                        Return New Byte() {}
                    Case &H3    ' page program
                        Program(CfgFlash, Address(body, 3), body, 5)
                        Return New Byte() {}
                    Case &H4    ' page read
                        Dim page(255) As Byte
                        Array.Copy(CfgFlash, Address(body, 3), page, 0, page.Length)
                        Return page
                    Case &H5    ' NVR read
                        Return New Byte() {CByte(Nvr >> 8), CByte(Nvr And &HFF)}
                    Case &H6    ' NVR write
                        Nvr = CUShort(body(2)) << 8 Or body(3)
                        Return New Byte() {}
                End Select
        End Select
        Return Nothing
    End Function
End Class

Public Module Program
    ''' <summary>Starts the main CPU and the three sub CPUs; returns them for a caller in the same process.</summary>
    Public Function StartBoard(ByVal addresses() As String) As BoardUnit()
        Dim all() As String = {"127.0.0.1", "127.0.0.2", "127.0.0.3", "127.0.0.4"}
        Array.Copy(addresses, all, Math.Min(addresses.Length, all.Length))
        Dim subs() As IPAddress = {IPAddress.Parse(all(1)), IPAddress.Parse(all(2)), IPAddress.Parse(all(3))}
        Dim units As New List(Of BoardUnit) From {New BoardUnit("MAIN CPU", IPAddress.Parse(all(0)), 50003, subs)}
        For i As Integer = 0 To 2
            units.Add(New BoardUnit("SUB CPU" & (i + 1), subs(i), 50004, Nothing))
        Next
        For Each unit As BoardUnit In units
            unit.Start()
            Console.WriteLine(unit.Name & " listening on " & unit.Endpoint.ToString())
        Next
        Return units.ToArray()
    End Function

    Sub Main(ByVal args() As String)
        StartBoard(args)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

Imports System.Net
Imports System.Net.Sockets
Imports BoardStandIn
Imports PB_01_Updater_for_User
Imports Xunit

''' <summary>The Write button's job against the board stand-in, on loopback addresses only.</summary>
Public Class WriteJobTests
    <Fact>
    Sub WriteUpdatesTheWholeBoardTwice()
        Dim board() As BoardUnit = StartBoard({})
        Try
            WithMainForm(
                Sub(form)
                    form.MaskedTxtIp.Text = "127.000.000.001"
                    For press As Integer = 1 To 2
                        Assert.StartsWith("Firmware for PB-01 was updated to 1.04.", MessageOf(AddressOf form.BtnWrite.PerformClick))
                        Assert.False(form.MaskedTxtIp.ReadOnly)
                    Next
                End Sub)
            AssertHolds(board(0).Flash, PB_01_Updater_for_User.My.Resources.Resource1.PB_01_CPU_0_APL_150624A, False)
            AssertHolds(board(0).CfgFlash, PB_01_Updater_for_User.My.Resources.Resource1.PB_01_FPGA_141120B, True)
            For Each subCpu As BoardUnit In board.Skip(1)
                AssertHolds(subCpu.Flash, PB_01_Updater_for_User.My.Resources.Resource1.PB_01_CPU_123_APL150624A, False)
            Next
        Finally
            Array.ForEach(board, Sub(unit) unit.Stop())
        End Try
    End Sub

    ''' <summary>
    ''' Each error branch of the job ends in its own message box, and leaves the form ready for
    ''' another try. board lists the stand-in's addresses (none: no board); stopSubs leaves the sub
    ''' CPUs unreachable after the main CPU has named them.
    ''' </summary>
    <Theory>
    <InlineData("300.000.000.001", "", False, "Please confirm PB-01 which you input.")>
    <InlineData("127.000.000.005", "", False, "Please identify connection between PB-01 and PC.")>
    <InlineData("127.000.000.006", "127.0.0.6 127.0.0.6 127.0.0.7 127.0.0.8", False, "IP Address is conflicted.")>
    <InlineData("127.000.000.010", "127.0.0.10 127.0.0.11 127.0.0.12 127.0.0.13", True, "Please identify connection between PB-01 and PC.")>
    Sub WriteErrorsEndInTheirMessage(ByVal typed As String, ByVal board As String, ByVal stopSubs As Boolean, ByVal expected As String)
        Dim units() As BoardUnit = If(board = "", {}, StartBoard(board.Split(" "c)))
        If stopSubs Then Array.ForEach(units.Skip(1).ToArray(), Sub(unit) unit.Stop())
        Try
            WithMainForm(
                Sub(form)
                    form.MaskedTxtIp.Text = typed
                    Dim message As String = MessageOf(AddressOf form.BtnWrite.PerformClick)
                    Assert.StartsWith(expected, message)
                    If units.Length > 0 AndAlso Not stopSubs Then Assert.Contains(vbTab & board.Split(" "c)(1) & vbCrLf, message)
                    Assert.True(form.BtnWrite.Visible AndAlso Not form.PrgBarUpdate.Visible AndAlso Not form.MaskedTxtIp.ReadOnly)
                End Sub)
            If units.Length > 0 Then Assert.Equal(CByte(&HFF), units(0).Flash(&H20000))
        Finally
            Array.ForEach(units, Sub(unit) unit.Stop())
        End Try
    End Sub

    ''' <summary>
    ''' The job's first reply (step 1-3) is read whole however TCP splits it, and a board that drops
    ''' the link before the whole reply has come fails the step instead of hanging the job. pieces:
    ''' the sizes in which the reply's first bytes arrive before the board closes the link.
    ''' </summary>
    <Theory>
    <InlineData("2 21", True)>
    <InlineData("2", False)>
    <InlineData("4 5", False)>
    Sub RepliesAreReadWholeOrFailWhenTheLinkCloses(ByVal pieces As String, ByVal expected As Boolean)
        Dim reply() As Byte = New Byte() {1, 0, 0, 19, 5, 7, &H41}.Concat(Text.Encoding.ASCII.GetBytes("BOOTLOADER PB100")).ToArray()
        Dim listener As New TcpListener(IPAddress.Parse("127.0.0.20"), 50003)
        listener.Start()
        Task.Run(
            Sub()
                Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                    stream.Read(New Byte(6) {}, 0, 7)
                    Dim sent As Integer = 0
                    For Each piece As Integer In pieces.Split(" "c).Select(AddressOf Integer.Parse)
                        stream.Write(reply, sent, piece)
                        sent += piece
                        Threading.Thread.Sleep(300)
                    Next
                End Using
            End Sub)
        Try
            WithMainForm(
                Sub(form)
                    SetNetworkInformation(E_NET_INDEX.MAIN_CPU, "127.0.0.20", 50003)
                    Assert.True(ConnectTarget(E_NET_INDEX.MAIN_CPU))
                    Dim check As Task(Of Boolean) = Task.Run(Function() CheckTarget(E_NET_INDEX.MAIN_CPU))
                    Assert.True(check.Wait(5000))
                    Assert.Equal(expected, check.Result)
                    DisconnectTarget(E_NET_INDEX.MAIN_CPU)
                End Sub)
        Finally
            listener.Stop()
        End Try
    End Sub

    ''' <summary>Every data byte of an Intel HEX image stands at its address (bit-reversed for the FPGA).</summary>
    Private Sub AssertHolds(ByVal memory() As Byte, ByVal image As String, ByVal reversed As Boolean)
        Dim upper As Integer = 0
        For Each record As String In image.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim address As Integer = Convert.ToInt32(record.Substring(3, 4), 16)
            If record.Substring(7, 2) = "04" Then upper = Convert.ToInt32(record.Substring(9, 4), 16) * &H10000
            If record.Substring(7, 2) <> "00" Then Continue For
            For i As Integer = 0 To Convert.ToInt32(record.Substring(1, 2), 16) - 1
                Dim value As Integer = Convert.ToInt32(record.Substring(9 + 2 * i, 2), 16)
                Dim expected As Integer = value
                If reversed Then
                    expected = 0
                    For bit As Integer = 0 To 7
                        If (value >> bit And 1) = 1 Then expected = expected Or (1 << (7 - bit))
                    Next
                End If
                Assert.Equal(expected, CInt(memory(upper + address + i)))
            Next
        Next
    End Sub
End Class

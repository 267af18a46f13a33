Imports System.Net
Imports System.Reflection
Imports PB_01_Updater_for_User
Imports Xunit

''' <summary>The rules the Write job rests on: HEX page building, address helpers, conflict check, messages.</summary>
Public Class RuleTests
    ''' <summary>Runs one of modUpdate's HEX parsers on lines, with pages of pageSize bytes as its caller allocates them.</summary>
    Private Function Pages(ByVal parser As String, ByVal pageSize As Integer, ByVal ParamArray lines() As String) As T_DATA()
        ' A single page with a pageSize buffer goes in; the parser may replace the array, which is
        ' why it travels inside arguments.
        Dim data(0) As T_DATA
        ReDim data(0).data(pageSize - 1)
        Dim arguments() As Object = {lines, data}
        ' The parsers are private shared members, so they are reached by reflection; Invoke writes
        ' the changed ByRef array back into arguments(1).
        Assert.True(CBool(GetType(modUpdate).GetMethod(parser, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, arguments)))
        Return CType(arguments(1), T_DATA())
    End Function

    <Fact>
    Sub FpgaParserSplitsRecordsIntoPagesOf256()
        ' Trace: the 04 record sets the upper address to 0, and the 16 data bytes at &HF8 split at
        ' the 256-byte boundary, with 1 to 8 ending page 0 and 9 to 16 opening page &H100.
        Dim result() As T_DATA = Pages("makeFpgaCfgData", 256, ":020000040000FA", ":1000F8000102030405060708090A0B0C0D0E0F1070", ":00000001FF")
        Assert.Equal({0L, &H100L}, result.Select(Function(page) page.address))
        Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8}, result(0).data.Skip(&HF8).Select(Function(b) CInt(b)))
        Assert.Equal({9, 10, 11, 12, 13, 14, 15, 16}, result(1).data.Take(8).Select(Function(b) CInt(b)))
        Assert.All(result(1).data.Skip(8), Sub(b) Assert.Equal(CByte(&HFF), b))
        Assert.All(result, Sub(page) Assert.Equal(256, page.size))
    End Sub

    <Fact>
    Sub CpuParserKeepsTheApplicationWindowInPagesOf1024()
        ' Only the last data record, at &H203F8, lies in the application window: the AA bytes sit
        ' at &H100000 and the BB bytes at &H1FFF0.
        Dim result() As T_DATA = Pages("makeMainCpuData_Hex", 1024,
            ":020000040010EA", ":04000000AAAAAAAA54",
            ":020000040001F9", ":04FFF000BBBBBBBB21",
            ":020000040002F8", ":1003F8000102030405060708090A0B0C0D0E0F106D", ":00000001FF")
        Assert.Equal({&H20000L, &H20400L}, result.Select(Function(page) page.address))
        Assert.Equal({1, 2, 3, 4, 5, 6, 7, 8}, result(0).data.Skip(&H3F8).Select(Function(b) CInt(b)))
        Assert.Equal({9, 10, 11, 12, 13, 14, 15, 16}, result(1).data.Take(8).Select(Function(b) CInt(b)))
        Assert.All(result(1).data.Skip(8), Sub(b) Assert.Equal(CByte(&HFF), b))
        Assert.DoesNotContain(result, Function(page) page.data.Contains(CByte(&HAA)) OrElse page.data.Contains(CByte(&HBB)))
    End Sub

    <Fact>
    Sub AddressHelpersReadTheFixedFields()
        Assert.True(CheckIPAddress("255.255.255.255"))
        Assert.False(CheckIPAddress("255.255.256.255"))
        Assert.False(CheckIPAddress("255.255.255.2x5"))
        ' Fields padded with spaces in the masked box become three digits; TrimStrIp drops the
        ' leading zeros again.
        Assert.Equal("127.000.000.001", ZeroFillStrIp("127.0  .0  .1  "))
        Assert.Equal("127.0.0.1", TrimStrIp("127.000.000.001"))
    End Sub

    <Fact>
    Sub ConflictCheckComparesMainSubAndOwnAddresses()
        Dim listed() As String = Nothing
        Dim own() As IPAddress = Nothing
        GetNetworkInterface(own)
        SetNetworkInformation(E_NET_INDEX.MAIN_CPU, "127.0.0.1", 50003)
        ' True means no conflict; listed holds the main CPU address, the three sub addresses and
        ' then this machine's own addresses.
        Assert.True(ChecktoConflictIPAddress({"127.0.0.2", "127.0.0.3", "127.0.0.4"}, listed))
        Assert.Equal({"127.0.0.1", "127.0.0.2", "127.0.0.3", "127.0.0.4", own(0).ToString()}, listed.Take(5))
        Assert.False(ChecktoConflictIPAddress({"127.0.0.2", "127.0.0.3", "127.0.0.3"}, listed))
        ' A sub address equal to one of this machine's own addresses is a conflict, just as a
        ' repeated sub address is.
        Assert.False(ChecktoConflictIPAddress({"127.0.0.2", own(0).ToString(), "127.0.0.4"}, listed))
    End Sub

    <Fact>
    Sub CommunicationErrorHasItsMessage()
        Assert.False(String.IsNullOrEmpty(MessageOf(Sub() SubMsg(MSG_ERR_COMMUNICATION))))
    End Sub
End Class

' Flashes firmware onto a device over the network link chosen by an E_NET_INDEX: an FPGA
' configuration image through the Cfg flash commands, and CPU application images through the
' main-CPU flash commands. Each public update reads a resource of Intel HEX style text lines and
' packs the data records into fixed-size pages of T_DATA (an address plus a byte buffer). It then
' erases the target sectors, programs every page, reads every page back into a parallel array with
' the same addresses, and compares the two arrays. These steps must run in that order, and the
' first step that fails makes the update return False. Erase, write, read and verify each reset
' the shared progress bar and its label, and call DoEvents so the UI keeps repainting during long
' loops.
Option Explicit On

Module modUpdate

    ''' <summary>
    ''' Runs the full FPGA sequence: resource, page build, flash type query and NVR handling,
    ''' optional per-byte conversion, erase, program, read back, verify. Returns True only if every
    ''' step succeeds; an Exit Function or a jump to Exception yields False.
    ''' </summary>
    Public Function Update_FPGA(ByVal eIndex As modEthernet.E_NET_INDEX) As Boolean
        Dim strFile() As String = Nothing
        Dim tData() As modDefine.T_DATA = New modDefine.T_DATA(0) {} 'FPGA Cfg Data
        Dim tReadData() As modDefine.T_DATA = New modDefine.T_DATA(0) {} 'FPGA Cfg Read Data
        ' An upper bound of 255 gives data indices 0..255, a 256-byte page, which matches the 256
        ' entries of wTemp that makeFpgaCfgData copies into each page.
        Dim dwDataSize As Integer = 255  'Cfg Data Size(Byte)
        Dim i As Integer, j As Integer

        ' Any runtime error, such as a non-hex character in the resource, lands at Exception and
        ' returns False instead of propagating.
        On Error GoTo Exception
        My.Application.DoEvents()

        'Cfg Resource File (Read)
        If True <> modFile.ReadResource(TYPE_FPGA, strFile) Then
            ' Exit Function in a Boolean function returns the default, False.
            Exit Function
        End If

        'Cfg Data
        ReDim tData(0).data(dwDataSize)

        'Cfg Data (Read) 
        If True <> makeFpgaCfgData(strFile, tData) Then
            GoTo Exception
        End If

        ' One read element per built page keeps the indices of both arrays aligned for verifyData.
        ReDim tReadData(UBound(tData))

        'Flash Type (Get)
        If False = getCfgFlashType(eIndex) Then
            GoTo Exception
        End If

        'Flash Type Process
        If False = subFlashTypeProcess(eIndex) Then
            GoTo Exception
        End If

        ' This runs after the flash type steps and before any erase. It rewrites tData in place,
        ' so verifyData compares the read-back bytes against the converted values, not against the
        ' raw file bytes.
        If FLASH_M_ID_ALTERA = ManufacturerID Then
            For i = 0 To UBound(tData)
                For j = 0 To UBound(tData(i).data)
                    tData(i).data(j) = modSub.FncChangeMsbLsb(tData(i).data(j))
                Next
            Next
        End If

        'Read Data Space (Malloc)
        For i = 0 To UBound(tReadData)
            ' Each read buffer takes its write page's address, because the page read works on the
            ' element it is given and verifyData fails on any address mismatch.
            ReDim tReadData(i).data(dwDataSize)
            tReadData(i).address = tData(i).address
        Next

        'CFG Data (Erase)
        If False = eraseFpgaCfg(eIndex) Then
            ' Sectors must be erased before page programming, so this order must not change.
            GoTo Exception
        End If

        'CFG Data (Write)
        If False = writeFpgaCfg(eIndex, tData) Then
            GoTo Exception
        End If

        'CFG Data (Read)
        If False = readFpgaCfg(eIndex, tReadData) Then
            GoTo Exception
        End If

        'Verify
        If False = verifyData(VERIFY_FPGA, tData, tReadData) Then
            GoTo Exception
        End If

        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Parses each line by position, as in Intel HEX: characters 2-3 hold the byte count, 4-7 the
    ''' 16-bit offset, 8-9 the record type, and data starts at character 10. Type 4 sets the upper
    ''' address, type 0 fills the page buffer, type 1 flushes the last open page, and other types
    ''' are ignored. Returns a boxed True or False.
    ''' </summary>
    Private Function makeFpgaCfgData(ByVal strFile() As String, ByRef ptData() As modDefine.T_DATA) As Object
        Dim dwEndAddr As Integer
        Dim dwLen As Short
        Dim dwUpperAdr As Integer, dwLowerAdr As Integer, dwAddr As Integer
        Dim i As Integer, j As Integer, k As Integer
        Dim wTemp(255) As Short
        Dim dwDataSize As Integer
        Dim wType0 As Short
        Dim sTemp As String

        On Error GoTo Exception

        ' The buffer size comes from the caller's preallocated last element (255 here), so every
        ' appended page gets the same size.
        dwDataSize = UBound(ptData(UBound(ptData)).data)
        ptData(0).size = CFG_PAGE_SIZE

        For i = 0 To UBound(strFile)
            My.Application.DoEvents()
            'One Line Data
            sTemp = strFile(i)

            ' A line that is too short or holds non-hex text makes CInt throw, and the parse
            ' returns False.
            wType0 = CInt("&H" & Mid$(sTemp, 8, 2))
            Select Case wType0
                Case 4
                    'Upper Address
                    dwUpperAdr = CInt("&H" & Mid$(sTemp, 10, 4))
                    dwLowerAdr = 0
                    dwAddr = 0
                Case 0
                    'Data Line
                    dwLen = CInt("&H" & Mid$(sTemp, 2, 2))
                    dwAddr = CInt("&H" & Mid$(sTemp, 4, 4))
                    ' Only the low 8 bits of the offset pick the slot in the 256-entry buffer, so
                    ' a record at &H1234 starts writing at wTemp(&H34).
                    dwLowerAdr = CInt("&H" & Mid$(sTemp, 4, 4)) And &HFF

                    For j = 0 To dwLen - 1
                        wTemp(dwLowerAdr) = CInt("&H" & Mid$(sTemp, 10 + j * 2, 2))
                        dwLowerAdr = dwLowerAdr + 1

                        ' Reaching CFG_PAGE_SIZE closes the page; this relies on CFG_PAGE_SIZE
                        ' equalling the 256 entries of wTemp, otherwise the index would run past
                        ' the buffer.
                        If dwLowerAdr = CFG_PAGE_SIZE Then
                            'JUST : PAGE END
                            dwLowerAdr = 0

                            'Set Start Address
                            dwEndAddr = dwUpperAdr * &H10000 + dwAddr - &HFF
                            ' dwAddr is still the address of the byte just stored, because it is
                            ' incremented only after this block, so subtracting &HFF gives the
                            ' page start: upper &H0001 and last byte &H01FF give &H10000 + &H1FF -
                            ' &HFF = &H10100.
                            ptData(UBound(ptData)).address = dwEndAddr
                            For k = 0 To UBound(wTemp)
                                ptData(UBound(ptData)).data(k) = CByte(wTemp(k))
                                ' Flushed slots are refilled with &HFF, so bytes that the next
                                ' page never receives are sent as &HFF.
                                wTemp(k) = &HFF
                            Next

                            ' Appends the next page element; Preserve keeps the finished pages,
                            ' and the new buffer gets the same size as the others.
                            ReDim Preserve ptData(UBound(ptData) + 1)
                            ReDim Preserve ptData(UBound(ptData)).data(dwDataSize)
                            ptData(UBound(ptData)).size = CFG_PAGE_SIZE
                        End If

                        dwAddr = dwAddr + 1
                    Next j

                Case 1
                    'End Address
                    dwEndAddr = dwUpperAdr * &H10000 + dwAddr - dwLowerAdr
                    ' At the end record, dwAddr is one past the last stored byte and dwLowerAdr is
                    ' its offset into the open page, so their difference is that page's start:
                    ' next address &H0180 with offset &H80 gives &H0100. If the data ended exactly
                    ' on a page boundary, the element appended at that flush gets this address and
                    ' an all-&HFF buffer, and it is programmed like any other page.
                    ptData(UBound(ptData)).address = dwEndAddr
                    For j = 0 To UBound(wTemp)
                        ptData(UBound(ptData)).data(j) = CByte(wTemp(j))
                        wTemp(j) = &HFF
                    Next j
                    dwLowerAdr = 0
                Case Else
                    'Skip...
            End Select
        Next i

        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Queries the Cfg flash type and returns True only when the command succeeds. The next step,
    ''' subFlashTypeProcess, branches on modDefine.FlashType.
    ''' </summary>
    Private Function getCfgFlashType(ByVal eIndex As modEthernet.E_NET_INDEX) As Boolean
        On Error GoTo Exception
        If False = modCommand.CmdCfgFlashTypeRead(eIndex) Then
            Exit Function
        End If
        Return True
Exception:
        Return False
    End Function

    ''' <summary>
    ''' For EPCQ flash, reads the NVR and writes it only when the value read differs from
    ''' NVR_EPCQ_X1, so a register that already matches is left untouched. Every other flash type
    ''' needs no action and returns True. A failed read or write returns False.
    ''' </summary>
    Private Function subFlashTypeProcess(ByVal eIndex As modEthernet.E_NET_INDEX) As Boolean
        Dim bState As Boolean
        Dim wTemp As UShort

        On Error GoTo Exception
        bState = False
        'Flash Type
        Select Case modDefine.FlashType
            Case FLASH_ALTERA_EPCQ
                '------------------------
                'NVR(Non-Volatile Register)
                '--------------------------

                If False = modCommand.CmdCfgNVRRead(eIndex, wTemp) Then
                    Exit Function
                End If

                If NVR_EPCQ_X1 = wTemp Then
                    'Non Write
                    bState = True
                Else
                    If False = modCommand.CmdCfgNVRWrite(eIndex) Then
                        Exit Function
                    End If
                    bState = True
                End If
            Case Else
                bState = True
        End Select
        Return bState

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Erases sectors 0 through END_SECTOR_NUMBER_PB_01 inclusive, one command per sector, and
    ''' returns False at the first failure.
    ''' </summary>
    Private Function eraseFpgaCfg(ByVal eIndex As modEthernet.E_NET_INDEX) As Boolean
        Dim sector_max_no As Byte
        Dim i As Byte

        On Error GoTo Exception

        'Set End Sector No
        sector_max_no = END_SECTOR_NUMBER_PB_01

        'Progress Msg
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_FPGA & vbCrLf & UPDATE_MSG_ERASE)

        'Command
        For i = 0 To sector_max_no
            My.Application.DoEvents()
            If False = modCommand.CmdCfgFlashSectorErase(eIndex, i) Then
                Exit Function
            End If

            ' The percentage divides by sector_max_no, so that value must be nonzero. Because i is
            ' a Byte, the end sector must also stay below 255, or the loop counter overflows.
            ' Example: with a maximum of 63, sector 21 shows CInt(33.3) = 33.
            Call modProgressBar.SetProgressBarValue(CInt(i / sector_max_no * 100))
        Next
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Programs one page per element, in index order.
    ''' </summary>
    Private Function writeFpgaCfg(ByVal eIndex As modEthernet.E_NET_INDEX, ByVal tWriteData() As modDefine.T_DATA) As Boolean
        Dim i As Integer

        On Error GoTo Exception
        'Progress Msg
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_FPGA & vbCrLf & UPDATE_MSG_WRITE)

        'Command
        For i = 0 To UBound(tWriteData)
            My.Application.DoEvents()

            If False = modCommand.CmdCfgFlashPageProgram(eIndex, tWriteData(i)) Then
                Exit Function
            End If

            ' With a single page, UBound is 0, the ratio is 0/0 (NaN), CInt raises, and the
            ' handler returns False; this progress formula expects at least two pages.
            Call modProgressBar.SetProgressBarValue(CInt(i / UBound(tWriteData) * 100))
        Next
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' The address set on each element beforehand selects which flash page the command reads into
    ''' that element.
    ''' </summary>
    Private Function readFpgaCfg(ByVal eIndex As modEthernet.E_NET_INDEX, ByRef ptReadData() As modDefine.T_DATA) As Boolean
        Dim i As Integer
        On Error GoTo Exception
        'Progress Msg
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_FPGA & vbCrLf & UPDATE_MSG_READ)

        'Command
        For i = 0 To UBound(ptReadData)
            My.Application.DoEvents()
            If False = modCommand.CmdCfgFlashPageRead(eIndex, ptReadData(i)) Then
                Exit Function
            End If

            Call modProgressBar.SetProgressBarValue(CInt(i / UBound(ptReadData) * 100))
        Next
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Runs the same erase, write, read and verify sequence for the main CPU or a sub CPU, using
    ''' 1024-byte pages and no flash type step. All sub CPUs share one resource and differ only in
    ''' network index and verify label. Any other index leaves strFile Nothing, so UBound in the
    ''' parser throws and the update returns False.
    ''' </summary>
    Public Function Update_CPU(ByVal eIndex As modEthernet.E_NET_INDEX) As Boolean
        Dim strFile() As String = Nothing
        Dim tData() As modDefine.T_DATA = Nothing
        Dim tReadData() As modDefine.T_DATA = Nothing
        Dim i As Integer

        On Error GoTo Exception
        Select Case eIndex
            Case modEthernet.E_NET_INDEX.MAIN_CPU
                'Cpu Resource File (Read)
                If True <> modFile.ReadResource(TYPE_MAIN_CPU, strFile) Then
                    Exit Function
                End If
            Case modEthernet.E_NET_INDEX.SUB_CPU1, modEthernet.E_NET_INDEX.SUB_CPU2, modEthernet.E_NET_INDEX.SUB_CPU3
                'Cpu Resource File (Read)
                If True <> modFile.ReadResource(TYPE_SUB_CPU, strFile) Then
                    Exit Function
                End If
        End Select

        'Cpu Data
        ReDim tData(0)
        ' &H3FF gives 1024 bytes per page, matching the 1024 entries of wTemp in
        ' makeMainCpuData_Hex.
        ReDim tData(0).data(&H3FF)

        'Cpu Data (Read)
        If True <> makeMainCpuData_Hex(strFile, tData) Then
            GoTo Exception
        End If

        ReDim tReadData(UBound(tData))
        For i = 0 To UBound(tReadData)
            ReDim tReadData(i).data(&H3FF)
            tReadData(i).address = tData(i).address
        Next

        'Read Data Address (Set)
        For i = 0 To UBound(tData)
            tReadData(i).address = tData(i).address
        Next

        'CPU Data (Erase)
        If False = eraseMainCpuAplArea(eIndex) Then
            GoTo Exception
        End If

        'CPU Data (Write)
        If False = writeMainCpuAplArea(eIndex, tData) Then
            GoTo Exception
        End If

        'CPU Data (Read)
        If False = readMainCpuAplArea(eIndex, tReadData) Then
            GoTo Exception
        End If

        'Verify
        Select Case eIndex
            Case modEthernet.E_NET_INDEX.MAIN_CPU
                If False = verifyData(VERIFY_MAIN_CPU, tData, tReadData) Then
                    GoTo Exception
                End If
            Case modEthernet.E_NET_INDEX.SUB_CPU1
                If False = verifyData(VERIFY_SUB_CPU1, tData, tReadData) Then
                    GoTo Exception
                End If
            Case modEthernet.E_NET_INDEX.SUB_CPU2
                If False = verifyData(VERIFY_SUB_CPU2, tData, tReadData) Then
                    GoTo Exception
                End If
            Case modEthernet.E_NET_INDEX.SUB_CPU3
                If False = verifyData(VERIFY_SUB_CPU3, tData, tReadData) Then
                    GoTo Exception
                End If
        End Select
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Parses lines the same way as makeFpgaCfgData, but with 1024-byte pages selected by the mask
    ''' &amp;H3FF. A data record is kept only when its first absolute address lies within
    ''' APL_START_ADDRESS_PB_01..APL_END_ADDRESS_PB_01. Because only that first address is checked,
    ''' a record that starts inside the range is taken whole.
    ''' </summary>
    Private Function makeMainCpuData_Hex(ByVal strFile() As String, ByRef ptData() As modDefine.T_DATA) As Object
        Dim dwEndAddr As Integer
        Dim dwLen As Short
        Dim dwUpperAdr As Integer, dwLowerAdr As Integer, dwAddr As ULong
        Dim i As Integer, j As Integer, k As Integer
        Dim wTemp(&H3FF) As Short
        Dim dwDataSize As Integer
        Dim wType0 As Short
        Dim sTemp As String

        On Error GoTo Exception

        dwDataSize = UBound(ptData(UBound(ptData)).data)
        ptData(0).size = MAIN_CPU_PAGE_SIZE

        For i = 0 To UBound(strFile)
            'One Line Data
            sTemp = strFile(i)

            wType0 = CInt("&H" & Mid$(sTemp, 8, 2))
            Select Case wType0
                Case 4
                    'Upper Address
                    dwUpperAdr = CInt("&H" & Mid$(sTemp, 10, 4))
                    dwLowerAdr = 0
                    dwAddr = 0
                Case 0
                    'Data Line
                    dwLen = CInt("&H" & Mid$(sTemp, 2, 2))
                    ' dwAddr is updated even for records the range check then skips.
                    dwAddr = CInt("&H" & Mid$(sTemp, 4, 4))
                    If dwUpperAdr * &H10000 + dwAddr >= APL_START_ADDRESS_PB_01 And dwUpperAdr * &H10000 + dwAddr <= APL_END_ADDRESS_PB_01 Then
                        dwLowerAdr = CInt("&H" & Mid$(sTemp, 4, 4)) And &H3FF
                        For j = 0 To dwLen - 1
                            wTemp(dwLowerAdr) = CInt("&H" & Mid$(sTemp, 10 + j * 2, 2))
                            dwLowerAdr = dwLowerAdr + 1

                            If dwLowerAdr = MAIN_CPU_PAGE_SIZE Then
                                'JUST : PAGE END
                                dwLowerAdr = 0

                                'Set Start Address
                                dwEndAddr = dwUpperAdr * &H10000 + dwAddr - &H3FF
                                ' Same start-of-page arithmetic with a 1024-byte page: upper 0 and
                                ' last byte &H13FF give &H13FF - &H3FF = &H1000.
                                ptData(UBound(ptData)).address = dwEndAddr
                                For k = 0 To UBound(wTemp)
                                    ptData(UBound(ptData)).data(k) = CByte(wTemp(k))
                                    wTemp(k) = &HFF
                                Next

                                ReDim Preserve ptData(UBound(ptData) + 1)
                                ReDim Preserve ptData(UBound(ptData)).data(dwDataSize)

                                ptData(UBound(ptData)).size = MAIN_CPU_PAGE_SIZE
                            End If

                            dwAddr = dwAddr + 1
                        Next j
                    End If
                Case 1
                    'End Address
                    dwEndAddr = dwUpperAdr * &H10000 + dwAddr - dwLowerAdr
                    ptData(UBound(ptData)).address = dwEndAddr
                    For j = 0 To UBound(wTemp)
                        ptData(UBound(ptData)).data(j) = CByte(wTemp(j))
                    Next j
                    dwLowerAdr = 0
                Case Else
                    'Skip...
            End Select
        Next i
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Erases sectors START_SECTOR_AREA_PB_01 through END_SECTOR_AREA_PB_01 inclusive and returns
    ''' False at the first failed command. The progress ratio divides by (end - start), so the end
    ''' sector must be greater than the start sector.
    ''' </summary>
    Private Function eraseMainCpuAplArea(ByVal eIndex As modEthernet.E_NET_INDEX) As Boolean
        Dim sector_start_no As Byte
        Dim sector_end_no As Byte
        Dim i As Integer

        On Error GoTo Exception

        sector_start_no = START_SECTOR_AREA_PB_01
        sector_end_no = END_SECTOR_AREA_PB_01

        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Select Case eIndex
            Case modEthernet.E_NET_INDEX.MAIN_CPU
                Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_MAIN_CPU & vbCrLf & UPDATE_MSG_ERASE)
            Case modEthernet.E_NET_INDEX.SUB_CPU1, modEthernet.E_NET_INDEX.SUB_CPU2, modEthernet.E_NET_INDEX.SUB_CPU3
                ' Concatenating eIndex inserts the enum's numeric value between the two sub-CPU
                ' message parts.
                Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_SUB_CPU_1 & eIndex & UPDATE_MSG_TYPE_SUB_CPU_2 & vbCrLf & UPDATE_MSG_ERASE)
            Case Else

        End Select

        For i = sector_start_no To sector_end_no
            My.Application.DoEvents()
            If False = modCommand.CmdMainCpuFlashSectorErase(eIndex, i) Then
                Exit Function
            End If

            Call modProgressBar.SetProgressBarValue(CInt((i - sector_start_no) / (sector_end_no - sector_start_no) * 100))
        Next
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Writes one page per element with CmdMainCpuFlashPageWrite, in index order, under the same
    ''' single-page progress constraint as writeFpgaCfg.
    ''' </summary>
    Private Function writeMainCpuAplArea(ByVal eIndex As modEthernet.E_NET_INDEX, ByVal tWriteData() As modDefine.T_DATA) As Boolean
        Dim i As Integer
        On Error GoTo Exception
        'Progress Msg
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Select Case eIndex
            Case modEthernet.E_NET_INDEX.MAIN_CPU
                Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_MAIN_CPU & vbCrLf & UPDATE_MSG_WRITE)
            Case modEthernet.E_NET_INDEX.SUB_CPU1, modEthernet.E_NET_INDEX.SUB_CPU2, modEthernet.E_NET_INDEX.SUB_CPU3
                Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_SUB_CPU_1 & eIndex & UPDATE_MSG_TYPE_SUB_CPU_2 & vbCrLf & UPDATE_MSG_WRITE)
        End Select

        'Command
        For i = 0 To UBound(tWriteData)
            My.Application.DoEvents()
            If False = modCommand.CmdMainCpuFlashPageWrite(eIndex, tWriteData(i)) Then
                Exit Function
            End If

            Call modProgressBar.SetProgressBarValue(CInt(i / UBound(tWriteData) * 100))
        Next
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Reads each element's page at its preset address; the filled array goes to verifyData.
    ''' </summary>
    Private Function readMainCpuAplArea(ByVal eIndex As modEthernet.E_NET_INDEX, ByRef ptReadData() As modDefine.T_DATA) As Boolean
        Dim i As Integer
        On Error GoTo Exception
        'Progress Msg
        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Select Case eIndex
            Case modEthernet.E_NET_INDEX.MAIN_CPU
                Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_MAIN_CPU & vbCrLf & UPDATE_MSG_READ)
            Case modEthernet.E_NET_INDEX.SUB_CPU1, modEthernet.E_NET_INDEX.SUB_CPU2, modEthernet.E_NET_INDEX.SUB_CPU3
                Call modLbl.PutProgressBarMsg(UPDATE_MSG_TYPE_SUB_CPU_1 & eIndex & UPDATE_MSG_TYPE_SUB_CPU_2 & vbCrLf & UPDATE_MSG_READ)
        End Select

        'Command
        For i = 0 To UBound(ptReadData)
            My.Application.DoEvents()
            If False = modCommand.CmdMainCpuFlashPageRead(eIndex, ptReadData(i)) Then
                Exit Function
            End If

            Call modProgressBar.SetProgressBarValue(CInt(i / UBound(ptReadData) * 100))
        Next
        Return True

Exception:
        Return False
    End Function

    ''' <summary>
    ''' Compares the arrays page by page: the addresses must match, then bytes 0 to size-1. Any
    ''' mismatch returns False. tReadData must have at least as many elements as tWriteData; both
    ''' callers size it from UBound(tData). For sub CPUs, the label number is the verify type minus
    ''' 1; an unrecognised type shows only the verify message.
    ''' </summary>
    Private Function verifyData(ByVal type As Short, ByVal tWriteData() As modDefine.T_DATA, ByVal tReadData() As modDefine.T_DATA) As Boolean
        Dim str As String
        Dim i As Integer, j As Integer

        str = ""
        On Error GoTo Exception
        Select Case type
            Case VERIFY_MAIN_CPU
                str = UPDATE_MSG_TYPE_MAIN_CPU
            Case VERIFY_FPGA
                str = UPDATE_MSG_TYPE_FPGA
            Case VERIFY_SUB_CPU1, VERIFY_SUB_CPU2, VERIFY_SUB_CPU3
                str = UPDATE_MSG_TYPE_SUB_CPU_1 & CStr(type - 1) & UPDATE_MSG_TYPE_SUB_CPU_2
            Case Else

        End Select

        Call modProgressBar.SetProgressBarValue(0)
        Call modProgressBar.ControlBarStyleProgressBar(STYLE_BLOCKS)
        Call modLbl.PutProgressBarMsg(str & vbCrLf & UPDATE_MSG_VERIFY)

        For i = 0 To UBound(tWriteData)
            My.Application.DoEvents()
            If tWriteData(i).address <> tReadData(i).address Then
                Exit Function
            End If

            ' The byte count comes from the read-back element's size field, not from the written
            ' page's.
            For j = 0 To tReadData(i).size - 1
                If tWriteData(i).data(j) <> tReadData(i).data(j) Then
                    Exit Function
                End If
            Next

            Call modProgressBar.SetProgressBarValue(CInt(i / UBound(tWriteData) * 100))
        Next
        Return True

Exception:
        Return False
    End Function

End Module

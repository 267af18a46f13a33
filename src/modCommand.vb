''' <summary>
''' Builds and sends the device command frames. Each request starts with STX 01h, the sequence
''' number, a two-byte big-endian length, the command ID and the command sequence. A reply counts as
''' success only when byte 6 equals CMD_ACK.
''' </summary>
Module modCommand

#Region "Command Definition"
    '---------------------------------------
    '**      User Defined Constant
    '---------------------------------------
    Const CMD_ACK As Byte = &H41
    Const CMD_NAK As Byte = &H4E

    ''' <summary>
    ''' This counter is shared by all commands and is advanced only after an ACK. A failed or
    ''' refused command therefore leaves the next request with the same number.
    ''' </summary>
    Dim seqNo As Integer

    '---------------------------------------
    '**      Private Function Define
    '---------------------------------------

    Private Function incSeqNo(ByVal seq As Integer) As Integer
        ' Wraps 255 back to 0 so the value always fits the one-byte sequence field.
        If seq = 255 Then
            seq = 0
        Else
            seq = seq + 1
        End If
        incSeqNo = seq
    End Function

#End Region

#Region "### Main CPU Configration Command Interface function"
    '----------------------------------------
    '   Read Flash Manufacturer &Type
    '----------------------------------------
    Public Function CmdCfgFlashTypeRead(ByVal eIndex As E_NET_INDEX) As Boolean
        ' strCmd(6) has seven elements but UBound returns the highest index, so nCntLen is 6 and
        ' the length field is 6 - 4 = 2. The same pattern sizes every fixed-length request in this
        ' module.
        Dim strCmd(6) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        ' seqNo stays within 0 to 255 through incSeqNo, so the conversion to Byte cannot overflow.
        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 01h
        strCmd(4) = TARGET_FPGA_CFG

        '' Setting Command Sequence 00h
        strCmd(5) = CMD_CFG_FLASH_TYPE_READ

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                ' FlashType stays 0 unless the manufacturer byte is 20h and the next byte is BAh
                ' (giving 3) or 20h (giving 2).
                ManufacturerID = strRcv(7)
                FlashType = FLASH_TYPE_UNKNOWN
                Select Case (ManufacturerID)
                    Case FLASH_M_ID_ALTERA
                        Select Case (strRcv(8))
                            Case FLASH_MEM_TYPE_EPCQ
                                FlashType = FLASH_ALTERA_EPCQ
                            Case FLASH_MEM_TYPE_EPCS
                                FlashType = FLASH_ALTERA_EPCS
                        End Select
                End Select
                seqNo = incSeqNo(seqNo)
                CmdCfgFlashTypeRead = True : Exit Function
            End If
        End If
        CmdCfgFlashTypeRead = False : Exit Function
L0:
        CmdCfgFlashTypeRead = False : Exit Function
    End Function

#End Region

#Region "### Main CPU NVR Command Interface function"
    '----------------------------------------
    '   Read NVR Byte.
    '----------------------------------------
    Public Function CmdCfgNVRRead(ByVal eIndex As E_NET_INDEX, ByRef pVal_NVR As UInt16) As Boolean
        Dim strCmd(6) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 01h
        strCmd(4) = TARGET_FPGA_CFG

        '' Setting Command Sequence 05h
        strCmd(5) = CMD_CFG_FLASH_EPCQ_NVR_READ

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                ' Reply bytes 7 and 8 form a big-endian value, so 12h, 34h gives 1234h. The shifts
                ' bind tighter than Or.
                pVal_NVR = CUShort(strRcv(7)) << 8 Or CUShort(strRcv(8)) << 0
                seqNo = incSeqNo(seqNo)
                CmdCfgNVRRead = True : Exit Function
            End If
        End If
        CmdCfgNVRRead = False : Exit Function
L0:
        CmdCfgNVRRead = False : Exit Function
    End Function

    '------------------------------
    '   Write NVR Byte.
    '-----------------------------
    Public Function CmdCfgNVRWrite(ByVal eIndex As E_NET_INDEX) As Boolean
        ' Always writes the fixed pair EFh, 8Fh; the caller supplies no value.
        Dim strCmd(8) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 9byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 01
        strCmd(4) = TARGET_FPGA_CFG

        '' Setting Command Sequence 06
        strCmd(5) = CMD_CFG_FLASH_EPCQ_NVR_WRITE

        '' Write MSB NVR.
        strCmd(6) = &HEF

        '' Write LSB NVR.
        strCmd(7) = &H8F

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdCfgNVRWrite = True : Exit Function
            End If
        End If
        CmdCfgNVRWrite = False : Exit Function
L0:
        CmdCfgNVRWrite = False : Exit Function
    End Function
#End Region

#Region "### Main CPU Flash control Interface function"
    '----------------------------------
    '   Sector Erase
    '----------------------------------
    Public Function CmdCfgFlashSectorErase(ByVal eIndex As E_NET_INDEX, ByVal sectorNo As Integer) As Boolean
        ' sectorNo goes through CByte, so a value outside 0 to 255 raises an overflow, which On
        ' Error turns into False.
        Dim strCmd(9) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 10byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID &H1
        strCmd(4) = TARGET_FPGA_CFG

        '' Setting Command Sequence &H1
        strCmd(5) = CMD_CFG_FLASH_SECTOR_ERASE

        '' Setting Sector No.
        strCmd(6) = CByte(sectorNo)

        '' Setting Area
        strCmd(7) = &H0

        '' Setting reserve
        strCmd(8) = &H0

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdCfgFlashSectorErase = True : Exit Function
            End If
        End If
        CmdCfgFlashSectorErase = False : Exit Function
L0:
        CmdCfgFlashSectorErase = False : Exit Function
    End Function

    '-----------------------------------------------
    '   Bulk Erase Flash
    '-----------------------------------------------
    Public Function CmdCfgFlashBulkErase(ByVal eIndex As E_NET_INDEX) As Boolean
        Dim strCmd(6) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 01
        strCmd(4) = TARGET_FPGA_CFG

        '' Setting Command Sequence 02
        strCmd(5) = CMD_CFG_FLASH_BULK_ERASE

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdCfgFlashBulkErase = True : Exit Function
            End If
        End If
        CmdCfgFlashBulkErase = False : Exit Function
L0:
        CmdCfgFlashBulkErase = False : Exit Function
    End Function

    '--------------------------------------------------------
    '   Page Program E2Prom
    '--------------------------------------------------------
    Public Function CmdCfgFlashPageProgram(ByVal eIndex As E_NET_INDEX, ByVal tWriteData As T_DATA) As Boolean
        ' The data loop always copies 256 bytes into indices 9 to 264, so tWriteData.data needs at
        ' least 256 entries whatever size says.
        Dim strCmd(265) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer
        Dim addr As Long

        On Error GoTo L0

        '' address set
        addr = tWriteData.address
        ' For example, size 256 gives nCntLen 265, and the length field is 261, sent as 01h, 05h.
        nCntLen = tWriteData.size + 9

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        strCmd(1) = seqNo

        '' Setting Length High Part.

        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 01
        strCmd(4) = TARGET_FPGA_CFG

        '' Setting Command Sequence 03
        strCmd(5) = CMD_CFG_FLASH_PAGE_PROGRAM

        '' Setting Address MSB

        strCmd(6) = addr \ 65536
        ' The address goes out as three bytes, big-endian, so 012345h becomes 01h, 23h, 45h. From
        ' 1000000h upward the top byte exceeds 255, the implicit Byte conversion raises, and the
        ' function returns False.
        addr = addr Mod 65536
        '' Setting Address 2
        strCmd(7) = addr \ 256

        '' Setting Address to LSB
        strCmd(8) = addr Mod 256

        '' Setting Data
        For idx = 0 To 255
            strCmd(idx + 9) = tWriteData.data(idx)
        Next idx

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdCfgFlashPageProgram = True : Exit Function
            End If
        End If
        CmdCfgFlashPageProgram = False : Exit Function
L0:
        CmdCfgFlashPageProgram = False : Exit Function
    End Function

    '--------------------------------------------------------
    '   Page Read E2Prom
    '--------------------------------------------------------
    Public Function CmdCfgFlashPageRead(ByVal eIndex As E_NET_INDEX, ByRef ptReadData As T_DATA) As Boolean
        Dim strCmd(9) As Byte
        Dim strRcv(300) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer
        Dim addr As Long

        On Error GoTo L0

        '' Address Set
        addr = ptReadData.address

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 10byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 01
        strCmd(4) = TARGET_FPGA_CFG

        '' Setting Command Sequence 04
        strCmd(5) = CMD_CFG_FLASH_PAGE_READ

        '' Setting Address.
        strCmd(6) = addr \ 65536
        addr = addr Mod 65536
        '' Setting Address 2
        strCmd(7) = addr \ 256

        '' Setting Address to LSB
        strCmd(8) = addr Mod 256

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                ' The payload starts after the six header bytes and the ACK, so size is nRcvLen -
                ' 7. A seven-byte reply gives size 0 and copies nothing.
                ptReadData.size = nRcvLen - 7
                For idx = 0 To ptReadData.size - 1
                    ptReadData.data(idx) = strRcv(idx + 7)
                Next idx

                seqNo = incSeqNo(seqNo)
                CmdCfgFlashPageRead = True : Exit Function
            End If
        End If
        CmdCfgFlashPageRead = False : Exit Function
L0:
        CmdCfgFlashPageRead = False : Exit Function
    End Function

#End Region

#Region "### Main CPU Test Command Interface function"
    '----------------------------------
    '   Application Version Request
    '----------------------------------
    Public Function CmdTestReadMainCpuVersion(ByVal eIndex As E_NET_INDEX, ByRef pAplVer() As Byte) As Boolean
        Dim strCmd(6) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 03h
        strCmd(4) = TARGET_TEST

        '' Setting Command Sequence 00h
        strCmd(5) = CMD_TEST_READ_MAIN_CPU_VERSION

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                '' Read data setting.
                For idx = 0 To 10
                    ' Copies eleven bytes, reply bytes 7 to 17, so pAplVer needs at least eleven
                    ' elements or the index error returns False.
                    pAplVer(idx) = strRcv(idx + 7)
                Next idx

                seqNo = incSeqNo(seqNo)
                CmdTestReadMainCpuVersion = True : Exit Function
            End If
        End If
        CmdTestReadMainCpuVersion = False : Exit Function
L0:
        CmdTestReadMainCpuVersion = False : Exit Function
    End Function

    '----------------------------------------
    '   Read Main CPU E2Prom Request
    '----------------------------------------
    Public Function CmdTestReadCpuEepromPage(ByVal eIndex As E_NET_INDEX, ByRef ptReadData As T_DATA) As Boolean
        ' The address is only two bytes here, so only values below 10000h fit. A larger address
        ' overflows the high byte and returns False.
        Dim strCmd(8) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer
        Dim addr As Long

        On Error GoTo L0

        '' Address Setting.
        addr = ptReadData.address

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 9byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 03h
        strCmd(4) = TARGET_TEST

        '' Setting Command Sequence 03h
        strCmd(5) = CMD_TEST_READ_CPU_EEPROM_PAGE

        '' Setting Address High Byte.
        strCmd(6) = addr \ 256

        '' Setting Address Low Byte.
        strCmd(7) = addr Mod 256

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                '' Read data setting.
                For idx = 0 To 7
                    ' Eight data bytes are taken from reply bytes 7 to 14, so data needs at least
                    ' eight entries.
                    ptReadData.data(idx) = strRcv(idx + 7)
                Next idx

                seqNo = incSeqNo(seqNo)
                CmdTestReadCpuEepromPage = True : Exit Function
            End If
        End If
        CmdTestReadCpuEepromPage = False : Exit Function
L0:
        CmdTestReadCpuEepromPage = False : Exit Function

    End Function

    '----------------------------------------------
    '   Write Main CPU E2Prom
    '----------------------------------------------
    Public Function CmdTestWriteCpuEepromPage(ByVal eIndex As E_NET_INDEX, ByRef ptWriteData As T_DATA) As Boolean
        Dim strCmd(16) As Byte
        Dim strRcv(20) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer
        Dim addr As Long

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 17byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID 03h
        strCmd(4) = TARGET_TEST

        '' Setting Command Sequence 04h
        strCmd(5) = CMD_TEST_WRITE_CPU_EEPROM_PAGE

        '' Setting address 
        addr = ptWriteData.address
        nCntLen = UBound(strCmd)

        '' Setting Address High Byte.
        strCmd(6) = addr \ 256

        '' Setting Address Low Byte.
        strCmd(7) = addr Mod 256

        '' Setting Data Byte.
        For idx = 0 To 7
            ' The eight data bytes occupy indices 8 to 15. nCntLen is 16 from UBound, so the
            ' length field is 12.
            strCmd(idx + 8) = ptWriteData.data(idx)
        Next idx

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdTestWriteCpuEepromPage = True : Exit Function
            End If
        End If
        CmdTestWriteCpuEepromPage = False : Exit Function
L0:
        CmdTestWriteCpuEepromPage = False : Exit Function
    End Function
#End Region

#Region "### Main CPU Update Command Interface function"
    '----------------------------------------
    '   Flash Sector Erase
    '----------------------------------------
    Public Function CmdMainCpuFlashSectorErase(ByVal eIndex As E_NET_INDEX, ByVal sectorArea As Byte) As Boolean
        Dim strCmd(7) As Byte
        Dim strRcv(1280) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' STX
        strCmd(0) = &H1

        '' SEQ
        nCntLen = UBound(strCmd)  '' 8byte

        strCmd(1) = seqNo

        '' CNT(Length) MSB
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' CNT(Length) LSB
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' CMD ID=05H
        strCmd(4) = TARGET_MAIN_CPU

        '' CMD SEQ=00H
        strCmd(5) = CMD_MAIN_CPU_FLASH_SECTOR_ERASE
        ' sectorArea is placed in the frame unchanged as a single byte.
        strCmd(6) = sectorArea

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdMainCpuFlashSectorErase = True : Exit Function
            End If
        End If
        CmdMainCpuFlashSectorErase = False : Exit Function
L0:
        CmdMainCpuFlashSectorErase = False : Exit Function
    End Function

    '-----------------------------------------
    '   Flash Page Write
    '-----------------------------------------
    Public Function CmdMainCpuFlashPageWrite(ByVal eIndex As E_NET_INDEX, ByVal tWriteData As T_DATA) As Boolean
        Dim strRcv(1280) As Byte
        Dim strCmd() As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer
        Dim addr As Long

        On Error GoTo L0

        '' Address set
        addr = tWriteData.address
        nCntLen = tWriteData.size + 10
        ' ReDim gives indices 0 to nCntLen, so size data bytes fit from index 10 onward. The
        ' length field carries size + 6.
        ReDim strCmd(nCntLen)

        '' STX
        strCmd(0) = &H1

        '' SEQ
        strCmd(1) = seqNo

        '' CNT(Length) MSB
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' CNT(Length) LSB
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' CMD ID=05H
        strCmd(4) = TARGET_MAIN_CPU

        '' CMD SEQ=01H
        strCmd(5) = CMD_MAIN_CPU_FLASH_PAGE_WRITE

        '' Setting Address MSB
        strCmd(6) = addr \ &H1000000
        ' The address goes out as four bytes, big-endian, so 00012345h becomes 00h, 01h, 23h, 45h.
        ' A top byte over 255 raises, and the function returns False.
        addr = addr Mod &H1000000
        strCmd(7) = addr \ &H10000
        addr = addr Mod &H10000
        '' Setting Address 2
        strCmd(8) = addr \ &H100

        '' Setting Address to LSB
        strCmd(9) = addr Mod &H100

        '' Setting Data
        For idx = 0 To tWriteData.size - 1
            strCmd(idx + 10) = tWriteData.data(idx)
        Next idx

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdMainCpuFlashPageWrite = True : Exit Function
            End If
        End If
        CmdMainCpuFlashPageWrite = False : Exit Function
L0:
        CmdMainCpuFlashPageWrite = False : Exit Function
    End Function

    '--------------------------------------
    '   Flash Page Read
    '--------------------------------------
    Public Function CmdMainCpuFlashPageRead(ByVal eIndex As E_NET_INDEX, ByRef ptReadeData As T_DATA) As Boolean
        Dim strCmd(10) As Byte
        Dim strRcv(1280) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer
        Dim addr As Long

        On Error GoTo L0

        '' address set
        addr = ptReadeData.address

        '' STX
        strCmd(0) = &H1

        '' SEQ
        nCntLen = UBound(strCmd)  '' 11byte

        strCmd(1) = seqNo

        '' CNT(Length) MSB
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' CNT(Length) LSB
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' CMD ID=05H
        strCmd(4) = TARGET_MAIN_CPU

        '' CMD SEQ=02H
        strCmd(5) = CMD_MAIN_CPU_FLASH_PAGE_READ

        '' Setting Address MSB
        strCmd(6) = addr \ &H1000000
        addr = addr Mod &H1000000
        strCmd(7) = addr \ &H10000
        addr = addr Mod &H10000

        '' Setting Address 2
        strCmd(8) = addr \ &H100

        '' Setting Address to LSB
        strCmd(9) = addr Mod &H100

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                ' Same rule as the other page read: the payload starts at reply byte 7 and is
                ' nRcvLen - 7 bytes long.
                ptReadeData.size = nRcvLen - 7
                For idx = 0 To ptReadeData.size - 1
                    ptReadeData.data(idx) = strRcv(idx + 7)
                Next idx

                seqNo = incSeqNo(seqNo)
                CmdMainCpuFlashPageRead = True : Exit Function
            End If
        End If
        CmdMainCpuFlashPageRead = False : Exit Function
L0:
        CmdMainCpuFlashPageRead = False : Exit Function
    End Function

    '--------------------------------------------
    '   Reboot Main CPU
    '--------------------------------------------
    Public Function CmdMainCpuRebootRequest(ByVal eIndex As E_NET_INDEX) As Boolean
        Dim strCmd(6) As Byte
        Dim strRcv(1280) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID=5H
        strCmd(4) = TARGET_MAIN_CPU

        '' Setting Command sequence=5H
        strCmd(5) = CMD_MAIN_CPU_REBOOT_REQUEST

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdMainCpuRebootRequest = True : Exit Function
            End If
        End If
        CmdMainCpuRebootRequest = False : Exit Function
L0:
        CmdMainCpuRebootRequest = False : Exit Function
    End Function

    '------------------------------------------------------------
    '   Entering the Boot loader mode
    '------------------------------------------------------------
    Public Function CmdMainCpuEnterSelfProgram(ByVal eIndex As E_NET_INDEX) As Boolean
        ' Once this command is acknowledged the device switches to its boot loader, and
        ' BootEntryJob then closes the link.
        Dim strCmd(6) As Byte
        Dim strRcv(1280) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID=05H
        strCmd(4) = TARGET_MAIN_CPU

        '' Setting Command Sequence=06H
        strCmd(5) = CMD_MAIN_CPU_ENTER_SELF_PROGRAM

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                seqNo = incSeqNo(seqNo)
                CmdMainCpuEnterSelfProgram = True : Exit Function
            End If
        End If
        CmdMainCpuEnterSelfProgram = False : Exit Function
L0:
        CmdMainCpuEnterSelfProgram = False : Exit Function
    End Function
#End Region

#Region "### Main CPU Information Command Interface function"
    '-----------------------------------------------
    '   Boot loader Version
    '-----------------------------------------------
    Public Function CmdMainCpuBootVersionInfo(ByVal eIndex As E_NET_INDEX, ByRef pBootVer() As Byte) As Boolean
        Dim strCmd(6) As Byte
        Dim strRcv(1280) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID=05H
        strCmd(4) = TARGET_MAIN_CPU

        '' Setting Command Sequence=07H
        strCmd(5) = CMD_MAIN_CPU_BOOT_VERSION_INFO

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                '' Read data setting.
                For idx = 0 To nRcvLen - 8
                    ' Copies nRcvLen - 7 bytes, reply bytes 7 to nRcvLen - 1, so pBootVer must be
                    ' at least that long or the index error returns False.
                    pBootVer(idx) = strRcv(idx + 7)
                Next idx

                seqNo = incSeqNo(seqNo)
                CmdMainCpuBootVersionInfo = True : Exit Function
            End If
        End If
        CmdMainCpuBootVersionInfo = False : Exit Function
L0:
        CmdMainCpuBootVersionInfo = False : Exit Function
    End Function

    '-------------------------------
    '   Sub IP Address
    '-------------------------------
    Public Function CmdGetSubIPAddress(ByVal eIndex As E_NET_INDEX, ByRef pSubIP() As String) As Boolean
        Dim strCmd(6) As Byte
        Dim strRcv(1280) As Byte
        Dim nRcvLen As Integer
        Dim nCntLen As Integer
        Dim idx As Integer

        On Error GoTo L0

        '' Setting CMD_STX.
        strCmd(0) = &H1

        '' Setting SeqNo.
        nCntLen = UBound(strCmd)  '' 7byte

        strCmd(1) = seqNo

        '' Setting Length High Part.
        strCmd(2) = ((nCntLen - 4) \ 256)

        '' Setting Length Low Part.
        strCmd(3) = ((nCntLen - 4) Mod 256)

        '' Setting Command ID=05H
        strCmd(4) = TARGET_MAIN_CPU

        '' Setting Command Sequence=08H
        strCmd(5) = CMD_MAIN_CPU_GET_SUB_IP

        '' Ethernet Packet TX.
        If SendEthernetPacket(eIndex, strCmd, nCntLen, strRcv, nRcvLen) = True Then
            '' Do not arrive pressure response.
            If strRcv(6) = CMD_ACK Then
                '' Read data setting.
                ReDim pSubIP(strRcv(7) - 1)  '' number set
                ' Byte 7 holds the address count, and each address follows as four bytes starting
                ' at index 8, so a count of 3 uses bytes 8 to 19. A count of 0 makes the array
                ' empty and skips the loop.
                For idx = 0 To UBound(pSubIP)
                    pSubIP(idx) = strRcv(8 + (idx * 4)) & "." & strRcv(8 + (idx * 4 + 1)) & "." & strRcv(8 + (idx * 4 + 2)) & "." & strRcv(8 + (idx * 4 + 3))
                Next idx

                seqNo = incSeqNo(seqNo)
                CmdGetSubIPAddress = True : Exit Function
            End If
        End If
        CmdGetSubIPAddress = False : Exit Function
L0:
        CmdGetSubIPAddress = False : Exit Function
    End Function
#End Region

End Module

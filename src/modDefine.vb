Option Strict Off
Option Explicit On
''' <summary>
''' Shared constants, structures and globals for the updater. The protocol byte values here must
''' match what the control unit expects, so change them only together with the firmware.
''' </summary>
Module modDefine

    '==============================================================================
    '   Define
    '==============================================================================
    '------------------------------------------------------------------------------
    '   Target Define
    '------------------------------------------------------------------------------
    Public Const TARGET_PB_01 As Short = 0

    Public Const strTargetKind_PB As String = "PB"
    Public Const strTargetKind_RX As String = "RX"

    Public Const STR_TARGET As String = "PB-01"
    Public Const STR_GUI_VERSION As String = "1.00"
    Public Const STR_EMBEDDED_PACKAGE_VERSION As String = "1.04"
    Public Const STR_DATE As String = "150702A"
    ''' <summary>
    ''' Default PB-01 address, written with zero-padded octets.
    ''' </summary>
    Public Const STR_DEF_IP_ADDR_PB As String = "192.168.000.003"

    '------------------------------------------------------------------------------
    '   PortNo Define
    '------------------------------------------------------------------------------
    Public Const DEF_PORT_NUMBER_PB_01_MAIN As Integer = 50003
    ''' <summary>
    ''' The main and sub units listen on separate ports. SetNetworkInformation stores the chosen
    ''' port per E_NET_INDEX slot.
    ''' </summary>
    Public Const DEF_PORT_NUMBER_PB_01_SUB As Integer = 50004

    '------------------------------------------------------------------------------
    '   Target File
    '------------------------------------------------------------------------------
    Public Const STR_PB_01_MAIN_CPU As String = "PB-01_CPU_0"
    Public Const STR_PB_01_SUB_CPU As String = "PB-01_CPU_123"
    Public Const STR_FPGA As String = "PB-01_FPGA"
    ''' <summary>
    ''' Also sizes TargetInfo.strSubCpuBootVer in InitDefine, giving indices 0 to 2. It has the same
    ''' value as SUB_CPU_NUM.
    ''' </summary>
    Public Const PB_01_FILE_NUM As Integer = 3

    '==============================================================================
    '------------------------------------------------------------------------------
    '   Message
    '------------------------------------------------------------------------------
    Public Const MSG_GUI_VERSION As Integer = 0
    ''' <summary>
    ''' SubMsg selects its text by these ids. An id without a Case there shows a box with empty
    ''' text.
    ''' </summary>
    Public Const MSG_COMPLETE As Integer = 1

    Public Const MSG_GUI_DETAIL_VERSION As Integer = 10

    Public Const MSG_ERR_IPADDRESS As Integer = 128
    Public Const MSG_ERR_TARGET As Integer = 140
    Public Const MSG_ERR_UPDATE As Integer = 141
    Public Const MSG_ERR_COMMUNICATION As Integer = 143
    Public Const MSG_ERR_IP_CONFLICT As Integer = 138
    '------------------------------------------------------------------------------
    '   Updater Define
    '------------------------------------------------------------------------------
    Public Const STR_UPDATER As String = "Updater"
    ''' <summary>
    ''' The application area runs from &amp;H20000 to &amp;HFFFFF inclusive. That is &amp;HE0000 =
    ''' 917,504 bytes, or 896 pages of MAIN_CPU_PAGE_SIZE.
    ''' </summary>
    Public Const APL_START_ADDRESS_PB_01 As Long = &H20000
    Public Const APL_END_ADDRESS_PB_01 As Long = &HFFFFF

    '00 Type 
    Public Const PACKET_KIND As Byte = &H1

    '06 Type 
    Public Const TARGET_FPGA_CFG As Byte = &H1          '0x01 cfg flash
    ''' <summary>
    ''' Target codes go in the "06" byte. They select which command table below the "07" byte is
    ''' read against.
    ''' </summary>
    Public Const TARGET_RM_FLASH As Byte = &H2          '0x02 remote cpu flash
    Public Const TARGET_TEST As Byte = &H3              '0x03 test command
    Public Const TARGET_MAIN_CPU As Byte = &H5          '0x05 main cpu

    '07 Type
    ''2016/06/03 FPGA Update [START] ''
    Public Const CMD_CFG_FLASH_TYPE_READ As Byte = &H0          '0x0 FLASH TYPE READ Command; type = 0x0
    ''' <summary>
    ''' Command codes restart at 0x00 for each target, so the same byte means different commands. A
    ''' command byte is only meaningful together with its target byte.
    ''' </summary>
    Public Const CMD_CFG_FLASH_SECTOR_ERASE As Byte = &H1      '0x1 Sector Erase Command(Sector = 16KBytes); type = 0x1
    Public Const CMD_CFG_FLASH_BULK_ERASE As Byte = &H2        '0x2 Bulk Erase Command; type = 0x2
    Public Const CMD_CFG_FLASH_PAGE_PROGRAM As Byte = &H3      '0x3 Page Program Command; type = 0x3
    Public Const CMD_CFG_FLASH_PAGE_READ As Byte = &H4         '0x4 Page Read Command; type = 0x4
    Public Const CMD_CFG_FLASH_EPCQ_NVR_READ As Byte = &H5     '0x5 EPCQ NVR Read Command; type = 0x5
    Public Const CMD_CFG_FLASH_EPCQ_NVR_WRITE As Byte = &H6    '0x6 EPCQ NVR Write Command; type = 0x6

    '2016/06/03 FPGA Update [E N D] ''
    Public Const CMD_RM_CPU_TYPE_READ As Byte = &H0  '0x00 CPU TYPE READ Command; type = 0x00
    Public Const CMD_RM_FLASH_BULK_ERASE As Byte = &H1     '0x01 Bulk Erase Command; type = 0x01
    Public Const CMD_RM_FLASH_PAGE_PROGRAM As Byte = &H2   '0x02 Page Program Command; type = 0x02
    Public Const CMD_RM_FLASH_PAGE_READ As Byte = &H3      '0x03 Page Read Command; type = 0x03

    Public Const CMD_TEST_READ_MAIN_CPU_VERSION As Byte = &H0  '0x00 Read Main Cpu Version
    Public Const CMD_TEST_READ_FPGA_VERSION As Byte = &H1      '0x01 Read FPGA Version; type = 0x01
    Public Const CMD_TEST_READ_RM_CPU_VERSION As Byte = &H2    '0x02 Read Remote Cpu Version; type = 0x02
    Public Const CMD_TEST_READ_CPU_EEPROM_PAGE As Byte = &H3   '0x03 Read Cpu Eeprom; type = 0x03
    Public Const CMD_TEST_WRITE_CPU_EEPROM_PAGE As Byte = &H4  '0x04 Write Cpu Eeprom; type = 0x04

    Public Const CMD_MAIN_CPU_FLASH_SECTOR_ERASE As Byte = &H0  '0x00 Sector Erase Command(Sector = 16KBytes); type = 0x00
    Public Const CMD_MAIN_CPU_FLASH_PAGE_WRITE As Byte = &H1    '0x01 Flash Page Write Command; type = 0x01
    Public Const CMD_MAIN_CPU_FLASH_PAGE_READ As Byte = &H2     '0x02 Flash Page Read Command; type = 0x02
    Public Const CMD_MAIN_CPU_FLASH_WORD_WRITE As Byte = &H3    '0x03 Flash Word Write Command; type = 0x03
    Public Const CMD_MAIN_CPU_FLASH_WORD_READ As Byte = &H4     '0x04 Flash Word Read Command; type = 0x04
    Public Const CMD_MAIN_CPU_REBOOT_REQUEST As Byte = &H5      '0x05 Reboot Request Command; type = 0x05
    Public Const CMD_MAIN_CPU_ENTER_SELF_PROGRAM As Byte = &H6  '0x06 Enter Self Program Mode Request Command; type = 0x06
    Public Const CMD_MAIN_CPU_BOOT_VERSION_INFO As Byte = &H7   '0x07 Sub Cpu Boot Version Data; type = 0x07
    Public Const CMD_MAIN_CPU_GET_SUB_IP As Byte = &H8          '0x08 Get Sub CPU IP address; type = 0x08

    '------------------------------------------------------------------------------
    '   Misra Define
    '------------------------------------------------------------------------------
    Public Const START_SECTOR_AREA_PB_01 As Byte = 32
    ''' <summary>
    ''' 255 is the largest value a Byte can hold, so this range cannot grow without changing the
    ''' type.
    ''' </summary>
    Public Const END_SECTOR_AREA_PB_01 As Byte = 255

    Public Const START_SECTOR_NUMBER_PB_01 As Byte = 0    ' 0x00
    ''' <summary>
    ''' Sector numbers 0x00 to 0x1F are 32 entries.
    ''' </summary>
    Public Const END_SECTOR_NUMBER_PB_01 As Byte = 31    ' 0x1F

    '------------------------------------------------------------------------------
    '   Wait Define
    '------------------------------------------------------------------------------
    Public Const WAIT_2SEC As Integer = 1        ' 2sec
    ''' <summary>
    ''' These are arguments for SoftWait, not second counts; the trailing comments give the wait
    ''' each stands for. ConnectTarget waits WAIT_2SEC between pings.
    ''' </summary>
    Public Const WAIT_3SEC As Integer = 2        ' 3sec
    Public Const WAIT_5SEC As Integer = 4        ' 5sec
    Public Const WAIT_9SEC As Integer = 8        ' 9sec

    '------------------------------------------------------------------------------
    '   TCP Client socket define
    '------------------------------------------------------------------------------
    Public Const TCP_SEND_TIMEOUT As Integer = 10000
    ''' <summary>
    ''' Milliseconds, so 10 s. They are applied to the TcpClient at the start of every
    ''' SendEthernetPacket. A read that gets no data in time throws, and the call returns False.
    ''' </summary>
    Public Const TCP_RCV_TIMEOUT As Integer = 10000


    '------------------------------------------------------------------------------
    '   Progress Bar
    '------------------------------------------------------------------------------
    Public Const STYLE_BLOCKS As Integer = 1
    ''' <summary>
    ''' Values accepted by ControlBarStyleProgressBar; any other value leaves the style unchanged.
    ''' </summary>
    Public Const STYLE_CONTINUOUTS As Integer = 2
    Public Const STYLE_MARQUEE As Integer = 3

    '==============================================================================
    '   Eorror Define
    '==============================================================================
    Public Enum E_CMD_RET As Short
        ''' <summary>
        ''' Result codes for a command exchange: the unit's Ack or Nak, or E_NG for an error.
        ''' </summary>
        E_ACK = &H0       'IF Layer A Communication Ack
        E_NAK = &H1       'IF Layer A Communication Nak
        E_NG = &H2       'ERROR
    End Enum

    '------------------------------------------------------------------------------
    '   Updater
    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    '   Verify Define
    '------------------------------------------------------------------------------
    Public Const VERIFY_MAIN_CPU As Short = 0
    Public Const VERIFY_FPGA As Short = 1
    Public Const VERIFY_SUB_CPU1 As Short = 2
    Public Const VERIFY_SUB_CPU2 As Short = 3
    Public Const VERIFY_SUB_CPU3 As Short = 4

    '------------------------------------------------------------------------------
    '   update Define
    '------------------------------------------------------------------------------
    '   Progress Message
    '------------------------------------------------------------------------------
    '' Type E Message
    Public Const UPDATE_MSG_TYPE_MAIN_CPU As String = "MAIN CPU Update :"
    ''' <summary>
    ''' Joined directly, _1 and _2 give the same text as UPDATE_MSG_TYPE_SUB_CPU.
    ''' </summary>
    Public Const UPDATE_MSG_TYPE_SUB_CPU_1 As String = "SUB CPU"
    Public Const UPDATE_MSG_TYPE_SUB_CPU_2 As String = " Update :"
    Public Const UPDATE_MSG_TYPE_FPGA As String = "FPGA Update :"
    Public Const UPDATE_MSG_TYPE_SUB_CPU As String = "SUB CPU Update :"


    ' Progress Message
    Public Const UPDATE_MSG_MAKE As String = "Making update data ..."                   ' Make
    Public Const UPDATE_MSG_ERASE As String = "Erasing old data ..."                    ' Erase Old Data
    Public Const UPDATE_MSG_WRITE As String = "Writing update data ..."                 ' Write New Data
    Public Const UPDATE_MSG_READ As String = "Reading update data ..."                 ' Read New Data
    Public Const UPDATE_MSG_VERIFY As String = "Verifying update data ..."              ' Verify New Data
    Public Const UPDATE_MSG_ENTER_BOOT As String = "Entering to boot loader mode ..."   ' Enter to self Program mode
    Public Const UPDATE_MSG_RESET As String = "Now reseting  ..."                       '  Reset
    Public Const UPDATE_MSG_GET_IP As String = "Getting IP Address for sub ..."            ' GET SUB IP ADDRESS
    Public Const UPDATE_MSG_TCP_CONECT As String = "Now TCP connecting ..."        ' Connect Tcp
    Public Const UPDATE_MSG_PREPARE_FPGA As String = "Now preparing for FPGA Update ..."                ' Prepare For FPGA

    '==============================================================================
    '   structure
    '==============================================================================
    Public Structure T_TARGET_INFO
        ''' <summary>
        ''' Filled by InitDefine. Before that call all fields are empty and strSubCpuBootVer is
        ''' Nothing.
        ''' </summary>
        Dim strTarget As String
        Dim strVersion As String
        Dim strMainCpu As String
        Dim strSubCpu As String
        Dim strFpga As String
        Dim intFileNum As Integer
        Dim strMainCpuBootVer As String
        Dim strSubCpuBootVer() As String
    End Structure

    Public Structure T_FILE_PATH
        Dim mainCpu As String
        Dim subCpu As String
        Dim fpga As String
    End Structure
    Public Structure T_DATA
        Dim address As Long
        Dim size As Integer
        Dim data() As Byte
    End Structure

    '==============================================================================
    '   Variable Define
    '==============================================================================
    Public TargetInfo As T_TARGET_INFO
    ''' <summary>
    ''' Starts at 255, which is none of the TARGET_* codes.
    ''' </summary>
    Public WriteDestinationType As Integer = 255
    '------------------------------------------------------------------------------
    '	Version 
    '------------------------------------------------------------------------------
    Public PackageVersion As String

    Public MainCpuVersion As String
    Public RemoteCpuVersion As String

    Public ManufacturerID As Byte
    Public FlashType As Short

    ''' <summary>
    ''' SubMsg walks this for MSG_ERR_IP_CONFLICT. It must be filled first; otherwise UBound raises
    ''' and SubMsg returns False without showing a dialog.
    ''' </summary>
    Public ResultIP_Table() As String

    ''' <summary>
    ''' Must run before TargetInfo is read.
    ''' </summary>
    Public Sub InitDefine()
        TargetInfo.strTarget = STR_TARGET
        TargetInfo.strVersion = STR_GUI_VERSION
        TargetInfo.strMainCpu = STR_PB_01_MAIN_CPU
        TargetInfo.strSubCpu = STR_PB_01_SUB_CPU
        TargetInfo.strFpga = STR_FPGA
        TargetInfo.intFileNum = PB_01_FILE_NUM
        ReDim TargetInfo.strSubCpuBootVer(PB_01_FILE_NUM - 1)
    End Sub

    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------
    '   Define Values
    '------------------------------------------------------------------------------
    Public Const PACKET_KIND_R01DGUI_R01D As Byte = 1               '1 PC R01DGUI -> R01D
    ''' <summary>
    ''' Packet kind byte: 1 for GUI to unit, 3 for the production tool.
    ''' </summary>
    Public Const PACKET_KIND_R01D_PRODUCTION As Byte = 3            '3 PC R01D -> R01D Production Tool
    Public Const PACKET_CH As Byte = 0                              '0
    Public Const PACKET_READ As Byte = 0                            'Read 
    Public Const PACKET_WRITE As Byte = 1                           'Write
    Public Const CMD_DETECT_DEVICE As Byte = &HA            ' 0xA IsConnected
    Public Const CMD_CONNECTION_REQUEST As Byte = &HB       ' 0xB Connect
    Public Const CMD_MAIN_CPU_VERSION As Byte = &H73      ' 0x73 Main Cpu Version
    Public Const CMD_REMOTE_CPU_VERSION As Byte = &H75     ' 0x75 Remote Cpu Version

    '   Data
    Public Const DATA_DUMMY As Byte = &HFF

    '   Sum
    Public Const CHECK_SUM_DUMMY As Byte = &HAA
    ''' <summary>
    ''' Checksum field width in bytes.
    ''' </summary>
    Public Const CHECK_SUM_SIZE As Byte = 2

    Public Const FORM_TYPE_MAIN As Integer = 0

    ''' <summary>
    ''' ConnectTarget allows this many retries after the first ping. With 5, that is 6 pings and 5
    ''' waits before it gives up.
    ''' </summary>
    Public Const MAX_CONNECT_CNT As Integer = 5

    ''' <summary>
    ''' Transfer unit sizes per target. Data is sent one page at a time of the matching size.
    ''' </summary>
    Public Const MAIN_CPU_PAGE_SIZE As Integer = 1024       '1024 Byte per page

    Public Const CFG_PAGE_SIZE As Integer = 256             '256 Byte per page
    Public Const RM_CPU_PAGE_SIZE As Integer = 256          '256 Byte per page
    Public Const RX_EEPROM_PAGE_SIZE As Integer = 32        '32 Byte per page

    Public Const NVR_EPCQ_X1 As UInt16 = 61327US

    Public Const MAIN_CPU_NUM As Integer = 1
    Public Const SUB_CPU_NUM As Integer = 3

    '   Flash Type
    Public Const FLASH_M_ID_ALTERA As Byte = &H20 ' Altera Manufacturer ID

    ''' <summary>
    ''' EPCS memory type and the manufacturer ID share the value 0x20. Compare each against its own
    ''' byte of the flash type reply.
    ''' </summary>
    Public Const FLASH_MEM_TYPE_EPCS As Byte = &H20 ' EPCS Memory Type
    Public Const FLASH_MEM_TYPE_EPCQ As Byte = &HBA ' EPCQ Memory Type

    ''' <summary>
    ''' Values stored in FlashType.
    ''' </summary>
    Public Const FLASH_TYPE_UNKNOWN As Short = 0
    Public Const FLASH_XILINX_ As Short = 1
    Public Const FLASH_ALTERA_EPCS As Short = 2
    Public Const FLASH_ALTERA_EPCQ As Short = 3

    '   Device Data
    Public Const TYPE_MAIN_CPU As Short = &H0   ' 0x0
    ''' <summary>
    ''' ReadResource maps 0x0, 0x2 and 0x3 to embedded images. Any other value, 0x1 included, makes
    ''' it return False.
    ''' </summary>
    Public Const TYPE_FPGA As Short = &H2       ' 0x2
    Public Const TYPE_SUB_CPU As Short = &H3    ' 0x3

End Module

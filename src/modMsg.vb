Option Strict Off
Option Explicit On
Module modMsg
    '------------------------------------------------------------------------------
    '	Function Name	:   SubMsg
    '	Description		:	show the Error message
    '------------------------------------------------------------------------------
    Public Function SubMsg(ByVal intMsg As Integer) As Boolean
        ' Shows the dialog for a MSG_* id and returns True, or False if building or showing it
        ' raises. An id without a Case shows empty text with the default style.
        Dim str_form_title As String
        Dim str_msg As String = ""
        Dim str_dlg_title As String = ""
        Dim style As MsgBoxStyle
        Dim i As Integer

        On Error GoTo exitP

        ' The caption comes from the main form's title.
        str_form_title = FrmMain.Text

        Select Case (intMsg)
            Case modDefine.MSG_GUI_VERSION      'Main Form
                ' These version and date texts are literals, not STR_EMBEDDED_PACKAGE_VERSION,
                ' STR_GUI_VERSION or STR_DATE. Change both places together.
                str_dlg_title = "PB-01_Version 1.04 Updater"
                style = MsgBoxStyle.OkOnly
            Case modDefine.MSG_COMPLETE      'Main Form '
                str_dlg_title = "Firmware for PB-01 was updated to 1.04. "
                str_dlg_title += vbCrLf & "Please confirm a version from PB VERSION in CONFIGURATION menu."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Information
            Case modDefine.MSG_ERR_IPADDRESS      'Main Form
                str_dlg_title = "Please confirm PB-01 which you input."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_ERR_TARGET      'Update Form
                str_dlg_title = "Please identify connection between PB-01 and PC."
                str_dlg_title += vbCrLf & "Or please confirm whether IP address of PB-01 accords with IP address which you input."
                str_dlg_title += vbCrLf & "Or after rebooting PB-01, please update it again."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_ERR_COMMUNICATION      'Update Form
                str_dlg_title = "Communication with PB-01 failed. After rebooting PB-01, please update it again."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_ERR_UPDATE      'Update Form
                str_dlg_title = "An error occurred during update. After rebooting PB-01, please update it again."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_GUI_DETAIL_VERSION
                str_dlg_title = "PB-01 Version 1.04 Updater" & vbCrLf & vbCrLf
                str_dlg_title += "GUI Version: 1.00" & vbCrLf & vbCrLf
                str_dlg_title += "Date: 150702A" & vbCrLf & vbCrLf
                style = MsgBoxStyle.OkOnly

            Case modDefine.MSG_ERR_IP_CONFLICT
                str_dlg_title = "IP Address is conflicted." & vbCrLf
                str_dlg_title += "Please change IP Address configurations." & vbCrLf
                str_dlg_title += "Detected IP Addresses are as follows." & vbCrLf & vbCrLf
                ' ResultIP_Table must be filled before this message is requested, or the function
                ' returns False with no dialog.
                For i = 0 To UBound(modDefine.ResultIP_Table)
                    str_dlg_title = str_dlg_title & vbTab & modDefine.ResultIP_Table(i) & vbCrLf
                Next i
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical

        End Select

        MsgBox(str_dlg_title, style, str_form_title)

        SubMsg = True

        Exit Function
exitP:
        Return (False)
    End Function

End Module

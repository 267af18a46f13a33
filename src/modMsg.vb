' Shows a modal message box whose text and icon are picked by a message id from modDefine, titled
' with the main form's caption. SubMsg returns True once the box is closed and False if building
' or showing it raises.
Option Strict Off
Option Explicit On
Module modMsg
    '------------------------------------------------------------------------------
    '	Function Name	:   SubMsg
    '	Description		:	show the Error message
    '------------------------------------------------------------------------------
    Public Function SubMsg(ByVal intMsg As Integer) As Boolean
        Dim str_form_title As String
        Dim str_msg As String = ""
        Dim style As MsgBoxStyle
        Dim i As Integer

        On Error GoTo exitP

        str_form_title = FrmMain.Text

        Select Case (intMsg)
            Case modDefine.MSG_GUI_VERSION      'Main Form
                ' The version texts in these cases are fixed literals and are not read from the
                ' STR_ version constants in modDefine.
                str_msg = "PB-01_Version 1.04 Updater"
                style = MsgBoxStyle.OkOnly
            Case modDefine.MSG_COMPLETE      'Main Form '
                str_msg = "Firmware for PB-01 was updated to 1.04. "
                str_msg += vbCrLf & "Please confirm a version from PB VERSION in CONFIGURATION menu."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Information
            Case modDefine.MSG_ERR_IPADDRESS      'Main Form
                str_msg = "Please confirm PB-01 which you input."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_ERR_TARGET      'Update Form
                str_msg = "Please identify connection between PB-01 and PC."
                str_msg += vbCrLf & "Or please confirm whether IP address of PB-01 accords with IP address which you input."
                str_msg += vbCrLf & "Or after rebooting PB-01, please update it again."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_ERR_COMMUNICATION      'Update Form
                str_msg = "Communication with PB-01 failed. After rebooting PB-01, please update it again."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_ERR_UPDATE      'Update Form
                str_msg = "An error occurred during update. After rebooting PB-01, please update it again."
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical
            Case modDefine.MSG_GUI_DETAIL_VERSION
                str_msg = "PB-01 Version 1.04 Updater" & vbCrLf & vbCrLf
                str_msg += "GUI Version: 1.00" & vbCrLf & vbCrLf
                str_msg += "Date: 150702A" & vbCrLf & vbCrLf
                style = MsgBoxStyle.OkOnly

            Case modDefine.MSG_ERR_IP_CONFLICT
                str_msg = "IP Address is conflicted." & vbCrLf
                str_msg += "Please change IP Address configurations." & vbCrLf
                str_msg += "Detected IP Addresses are as follows." & vbCrLf & vbCrLf
                ' Lists every entry of ResultIP_Table on its own tab-indented line. If the table
                ' was never filled, UBound raises and the function returns False without showing a
                ' box.
                For i = 0 To UBound(modDefine.ResultIP_Table)
                    str_msg = str_msg & vbTab & modDefine.ResultIP_Table(i) & vbCrLf
                Next i
                style = MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical

        End Select

        ' MsgBox blocks until the user closes it, so the caller resumes only after that. An id
        ' with no Case leaves style at 0, the plain OK-only box.
        MsgBox(str_msg, style, str_form_title)

        SubMsg = True

        Exit Function
exitP:
        Return (False)
    End Function

End Module

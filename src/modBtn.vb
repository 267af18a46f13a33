Module modBtn

#Region "### Write Data button job"
    ''' <summary>
    ''' Runs the whole update: validate the address, connect to the main CPU, read the sub-CPU
    ''' addresses and enter boot mode. It then writes the main CPU, FPGA and three sub-CPUs and
    ''' reboots all four. Every failure ends at L1, which closes the links still open, makes the text
    ''' boxes editable again and shows message nErrNo.
    ''' </summary>
    Sub Btn_Update_Job()
        Dim nErrNo As Integer       '' Error Message Number
        Dim btAct As Integer        '' buffer Index shift value
        Dim strIP() As String       '' Separate number of IP address
        Dim bOK As Boolean

        ' Runtime errors also land at L1. nErrNo then holds whatever was last set, or 0 if nothing
        ' was set.
        On Error GoTo L1

        '' Step 0-1: Parmeter Setting.

        modTextBox.ControlReadOnlyTextBox(True)

        '' -- Textbox Lost Forcus

        FrmMain.LblIp.Focus()

        '' -- Check IP Address

        If CheckIPAddress(FrmMain.MaskedTxtIp.Text) = True Then
            ' The box keeps the zero-filled form. TrimStrIp below derives the address actually
            ' stored from it.
            FrmMain.MaskedTxtIp.Text = ZeroFillStrIp(FrmMain.MaskedTxtIp.Text)
        Else
            nErrNo = MSG_ERR_IPADDRESS
            GoTo L1
        End If

        '' -- Trim Address

        SetNetworkInformation(E_NET_INDEX.MAIN_CPU, TrimStrIp(FrmMain.MaskedTxtIp.Text), DEF_PORT_NUMBER_PB_01_MAIN)

        '' Step 1-1: Button hide

        ControlVisibleBtn(False, False)

        PutProgressBarMsg(UPDATE_MSG_TCP_CONECT)
        ControlBarStyleProgressBar(STYLE_MARQUEE)
        ControlVisibleProgressBar(True)
        ' Only the main CPU is connected at this point, on port 50003 set above. The sub-CPU
        ' addresses are not known until GetIPJob.
        bOK = ConnectTarget(E_NET_INDEX.MAIN_CPU)
        If bOK = False Then
            ControlVisibleBtn(True, True)
            ControlVisibleProgressBar(False)
            nErrNo = MSG_ERR_TARGET
            GoTo L1
        End If

        '' Step 1-3: Check Main CPU's IP.

        bOK = CheckTarget(E_NET_INDEX.MAIN_CPU)
        If bOK = False Then
            ' The link is closed here, so L1 finds it no longer open.
            DisconnectTarget(E_NET_INDEX.MAIN_CPU)
            nErrNo = MSG_ERR_TARGET
            GoTo L1
        Else
            '' Step 1-4: Get "IP Address" from Configure File.

            bOK = GetIPJob(E_NET_INDEX.MAIN_CPU, strIP)

            If bOK = False Then
                nErrNo = MSG_ERR_COMMUNICATION
                GoTo L1
            End If

            '' Step 1-5: Conflict IP to Configure File's IP.

            bOK = ChecktoConflictIPAddress(strIP, ResultIP_Table)

            If bOK = False Then
                nErrNo = MSG_ERR_IP_CONFLICT
                GoTo L1
            End If
        End If

        '' Step 1-6: Change IP Address. (Sub CPU_1, Sub CPU_2, Sub CPU_3)

        For btAct = 0 To 2 Step 1
            ' Only the first three addresses from GetIPJob are used, and fewer entries raise an
            ' index error that lands at L1. Adding 0 to 2 to SUB_CPU1 works only while the three
            ' sub-CPU members are consecutive in E_NET_INDEX.
            SetNetworkInformation(btAct + E_NET_INDEX.SUB_CPU1, strIP(btAct), DEF_PORT_NUMBER_PB_01_SUB)
        Next

        '' Step 1-7: Entering Boot mode.

        bOK = BootEntryJob(E_NET_INDEX.MAIN_CPU)

        If bOK = False Then
            nErrNo = MSG_ERR_UPDATE
            GoTo L1
        End If

        '' Step 1-8: Connect process. (Main CPU, Sub CPU_1, Sub CPU_2, Sub CPU_3)

        SoftWait(WAIT_9SEC)  '' waiting for network setting,

        ' BootEntryJob closed the main CPU link, so all four targets are connected again after the
        ' wait. MAIN_CPU plus 0 to 3 works only while the enum lists the main CPU directly
        ' followed by the three sub-CPUs. A failed connection here restores the buttons and
        ' jumps to L1.
        For btAct = 0 To 3 Step 1
            bOK = ConnectTarget(btAct + E_NET_INDEX.MAIN_CPU)
            If bOK = False Then
                ControlVisibleBtn(True, True)
                ControlVisibleProgressBar(False)
                nErrNo = MSG_ERR_TARGET
                GoTo L1
            End If
        Next

        '' Step 1-9: Update main CPU.

        bOK = Update_CPU(E_NET_INDEX.MAIN_CPU)
        If bOK = False Then
            nErrNo = MSG_ERR_UPDATE
            GoTo L1
        End If

        '' Step 1-10: Update FPGA.

        PutProgressBarMsg(UPDATE_MSG_PREPARE_FPGA)
        ControlBarStyleProgressBar(STYLE_MARQUEE)
        bOK = Update_FPGA(E_NET_INDEX.MAIN_CPU)
        If bOK = False Then
            nErrNo = MSG_ERR_UPDATE
            GoTo L1
        End If


        '' Step 1-11: Update SUB_CPU_1, SUB_CPU_2, SUB_CPU_3

        For btAct = 0 To 2 Step 1
            bOK = Update_CPU(E_NET_INDEX.SUB_CPU1 + btAct)
            If bOK = False Then
                nErrNo = MSG_ERR_UPDATE
                GoTo L1
            End If
        Next

        '' Step 1-12: Reset all device.

        For btAct = 0 To 3 Step 1
            ' Reboots start only after every write has succeeded. A failure on one device jumps to
            ' L1 before the remaining devices are reset.
            bOK = RebootJob(E_NET_INDEX.MAIN_CPU + btAct)
            If bOK = False Then
                nErrNo = MSG_ERR_UPDATE
                GoTo L1
            End If
        Next

        '' Step 1-13: normally done !!

        Call SoftWait(WAIT_3SEC) '' waiting to prevent from displaying err msg.

        '' Label clear

        PutProgressBarMsg("")

        ControlVisibleProgressBar(False)
        ControlVisibleBtn(True, True)

        '' -- Update done!!!!

        SubMsg(MSG_COMPLETE)

        '' -- Controlling of Enabling Textbox button.

        modTextBox.ControlReadOnlyTextBox(False)

        ' Without this exit the success path would fall into L1 and show a second message after
        ' SubMsg(1).
        Exit Sub
L1:
        '' -- Close the links still open.

        For btAct = 0 To 3 Step 1
            If IsConnect(E_NET_INDEX.MAIN_CPU + btAct) = True Then DisconnectTarget(E_NET_INDEX.MAIN_CPU + btAct)
        Next

        '' -- Controlling of Enabling Textbox button.

        modTextBox.ControlReadOnlyTextBox(False)

        Call PutProgressBarMsg("")

        '' Step 3: Operation bar close.
        ControlVisibleProgressBar(False)

        '' Step 4: Control visible of Buttons
        Call ControlVisibleBtn(True, True)

        '' Step 5: Msgbox (Error Handling Procedure)

        Call SubMsg(nErrNo)
    End Sub

    ''' <summary>
    ''' Sends the boot-entry command, then closes the TCP link, so callers must reconnect before
    ''' talking to the target again. It returns False on a send failure, a reply that is not ACK, or
    ''' a runtime error.
    ''' </summary>
    Public Function BootEntryJob(ByVal eIndex As E_NET_INDEX) As Boolean
        Dim bOK As Boolean        '' For Operation Job.

        On Error GoTo L1

        '' Step 1: Start Boot Entry Job.

        ControlVisibleBtn(False, False)                             '' Button hide.
        ControlVisibleProgressBar(True)                             '' ProgressBar visible.
        SetProgressBarValue(0)                                      '' initialize of ProgressBar value.
        ControlBarStyleProgressBar(STYLE_MARQUEE)                   '' visible operation of the ProgressBar.
        PutProgressBarMsg(UPDATE_MSG_ENTER_BOOT)                    '' put a message to ProgressBar.

        '' Step 2: Entering boot loader mode....

        bOK = CmdMainCpuEnterSelfProgram(eIndex)

        If bOK = False Then
            GoTo L1
        End If

        '' Step 3: Disconnect TCP Communication.

        bOK = DisconnectTarget(eIndex)
        If bOK = False Then
            GoTo L1
        End If

        BootEntryJob = True : Exit Function
L1:
        BootEntryJob = False
    End Function

    ''' <summary>
    ''' Same shape as BootEntryJob with the reboot command. The link is closed only after the reboot
    ''' was acknowledged.
    ''' </summary>
    Public Function RebootJob(ByVal eIndex As E_NET_INDEX) As Boolean
        Dim bOK As Boolean        '' Result of operation.

        On Error GoTo L1

        '' Step 1: Start Reset job.
        ControlVisibleBtn(False, False)                     '' Button hide.
        ControlVisibleProgressBar(True)                     '' ProgressBar visible.
        SetProgressBarValue(0)                              '' initialize of ProgressBar value.
        ControlBarStyleProgressBar(STYLE_MARQUEE)           '' visible operation of the ProgressBar.
        PutProgressBarMsg(UPDATE_MSG_RESET)                 '' put a message to ProgressBar.

        '' Step 2: Device Reset..

        bOK = CmdMainCpuRebootRequest(eIndex)

        If bOK = False Then
            GoTo L1
        End If

        '' Step 3: Disconnect TCP Communication.

        bOK = DisconnectTarget(eIndex)
        If bOK = False Then
            GoTo L1
        End If

        RebootJob = True : Exit Function
L1:
        RebootJob = False
    End Function
#End Region

#Region "### Exit button job"
    ''' <summary>
    ''' End stops the process right after the form closes, so nothing else runs afterwards.
    ''' </summary>
    Sub Btn_Exit_Job()
        Call FrmMain.Close()
        End
    End Sub
#End Region

#Region "### Button Init, Enabled and visible"
    Sub InitBtn()
        FrmMain.BtnWrite.Enabled = True
        FrmMain.BtnExit.Enabled = True
    End Sub

    Sub ControlEnabledBtn(ByVal bWrite As Boolean, ByVal bExit As Boolean)
        FrmMain.BtnWrite.Enabled = bWrite
        FrmMain.BtnExit.Enabled = bExit
    End Sub

    Sub ControlVisibleBtn(ByVal bWrite As Boolean, ByVal bExit As Boolean)
        FrmMain.BtnWrite.Visible = bWrite
        FrmMain.BtnExit.Visible = bExit
    End Sub
#End Region

End Module

Option Strict Off
Option Explicit On
Module modTextBox
	
	'************************************************************************
	'*  Module Name    : modTextBox.bas
	'*  Summary        : Module TextBox
	'*  Date of develop: 2011-06
	'************************************************************************
	
	'************************************************************************
	'*  Subroutine Name: InitTextBox
	'*  Summary        : Init TextBox
	'*  Arguments      : None.
	'*  Return         : None.
	'*  Note           : None.
	'************************************************************************
	Public Sub InitTextBox()
		' The default is written in the three-digit field layout that CheckIPAddress and TrimStrIp
		' read at fixed positions.
		PB_01_Updater_for_User.FrmMain.MaskedTxtIp.Text = STR_DEF_IP_ADDR_PB
	End Sub
	
	'************************************************************************
	'*  Subroutine Name: ControlReadOnlyTextBox
	'*  Summary        : Control ReadOnly TextBox
	'*  Arguments      : bIp
	'*  Return         : None.
	'*  Note           : None.
	'************************************************************************
	Public Sub ControlReadOnlyTextBox(ByVal bIp As Boolean)
		' True locks the address box against editing; False makes it editable again.
		PB_01_Updater_for_User.FrmMain.MaskedTxtIp.ReadOnly = bIp
	End Sub
	
	
End Module

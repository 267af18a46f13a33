Option Strict Off
Option Explicit On
Module modToolStrip
	
	'************************************************************************
	'*  Module Name    : modToolStrip.bas
	'*  Summary        : Module ToolStrip
	'*  Date of develop: 2011-06
	'************************************************************************
	
	'************************************************************************
	'*  Subroutine Name: InitToolStrip
	'*  Summary        : Init ToolStrip
	'*  Arguments      : None.
	'*  Return         : None.
	'*  Note           : None.
	'************************************************************************
	Public Sub InitToolStrip()
		' The version menu item is enabled at start; nothing in this module disables it again.
		PB_01_Updater_for_User.FrmMain.GUIVersionToolStripMenuItem.Enabled = True
	End Sub
	
	'************************************************************************
	'*  Subroutine Name: Tl_Gui_Version_Job
	'*  Summary        : Gui Version Job
	'*  Arguments      : None.
	'*  Return         : None.
	'*  Note           : None.
	'************************************************************************
	Public Sub Tl_Gui_Version_Job()
		' All work for the version menu item is delegated to SubMsg with MSG_GUI_VERSION.
		SubMsg(MSG_GUI_VERSION)
	End Sub
	
End Module

Option Strict Off
Option Explicit On
Module modTimer
	
	'************************************************************************
	'*  Module Name    : modTimer.bas
	'*  Summary        : Timer sub routines
	'*  Date of develop: 2011-06
	'************************************************************************
	
	Private timWait As Integer 'Waiting -second-
	
	'************************************************************************
	'*  Subroutine Name: InitTimer
	'*  Summary        : Init Timer
	'*  Arguments      : None.
	'*  Return         : None.
	'*  Note           : None.
	'************************************************************************
	Public Sub InitTimer()
		' One tick per 1000 ms makes timWait a count of seconds for SoftWait.
		PB_01_Updater_for_User.FrmMain.TimWait.Interval = 1000 '1000ms
		PB_01_Updater_for_User.FrmMain.TimWait.Enabled = True
	End Sub
	
	'************************************************************************
	'*  Subroutine Name: JobTimer
	'*  Summary        : Timer task
	'*  Arguments      : None.
	'*  Return         : None.
	'*  Note           : None.
	'************************************************************************
	Public Sub JobTimer()
		
		' The counter wraps to 0 after 60000 ticks, so it never exceeds 60000 and SoftWait must be
		' given at most 60000 seconds to end.
		If timWait = 60000 Then
			' Un-expected
			timWait = 0
		Else
			timWait = timWait + 1
		End If
		
	End Sub
	
	'************************************************************************
	'*  Subroutine Name: ClrTimWait
	'*  Summary        : Variable(timWait) is set zero.
	'*  Arguments      : None.
	'*  Return         : None.
	'*  Note           : None.
	'************************************************************************
	Public Sub ClrTimWait()
		timWait = 0
	End Sub
	
	'************************************************************************
	'*  Function Name  : GetTimWait
	'*  Summary        : Get the number of timer-counts.
	'*  Arguments      : None.
	'*  Return         : Wait second.
	'*  Note           : None.
	'************************************************************************
	Public Function GetTimWait() As Integer
		' Whole ticks counted since the last ClrTimWait.
		GetTimWait = timWait
	End Function
	
End Module

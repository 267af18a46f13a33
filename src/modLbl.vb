' Sets the text and visibility of the progress label on FrmMain.
Option Strict Off
Option Explicit On
Module modLbl
    '------------------------------------------------------------------------------
    '   Function Name   : InitLbl
    '   Description     :
    '------------------------------------------------------------------------------
    Public Sub InitLbl()
        ' An empty text clears the label without hiding it.
        FrmMain.LblProgress.Text = ""
    End Sub

    '------------------------------------------------------------------------------
    '   Function Name   : PutProgressBarMsg
    '   Description     :
    '------------------------------------------------------------------------------
    Public Sub PutProgressBarMsg(ByVal strMsg As String)
        FrmMain.LblProgress.Text = strMsg
    End Sub

    '------------------------------------------------------------------------------
    '	Function Name   : ControlVisibleProgressBarLabel
    '	Description		: Visible/Invisible for progress bar label
    '------------------------------------------------------------------------------
    Public Sub ControlVisibleProgressBarLabel(ByVal bVisible As Integer)
        ' bVisible is an Integer converted to Boolean under Option Strict Off. 0 hides the label
        ' and any other value shows it.
        FrmMain.LblProgress.Visible = bVisible
    End Sub
End Module

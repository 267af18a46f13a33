' Shows, hides, sets the value of and restyles the update progress bar on FrmMain. InitProgressBar
' starts it hidden, so ControlVisibleProgressBar(True) is needed before any progress appears.
Option Strict Off
Option Explicit On
Module modProgressBar

    '------------------------------------------------------------------------------
    '   Function Name   : InitProgressBar
    '   Description     :
    '------------------------------------------------------------------------------
    Public Sub InitProgressBar()
        FrmMain.PrgBarUpdate.Visible = False
    End Sub

    '------------------------------------------------------------------------------
    '	Function Name   : ControlVisibleProgressBar
    '	Description		: Visible/Invisible for progress bar 
    '------------------------------------------------------------------------------
    Public Sub ControlVisibleProgressBar(ByVal bVisible As Boolean)
        FrmMain.PrgBarUpdate.Visible = bVisible
    End Sub

    '------------------------------------------------------------------------------
    '	Function Name   : SetProgressBarValue
    '	Description		: Control bar value of progress bar
    '------------------------------------------------------------------------------
    Public Sub SetProgressBarValue(ByVal val As Integer)
        ' ProgressBar.Value raises ArgumentOutOfRangeException for a value outside the bar's
        ' Minimum to Maximum range, and nothing here catches it.
        FrmMain.PrgBarUpdate.Value = val
    End Sub

    '------------------------------------------------------------------------------
    '	Function Name   : ControlBarStyleProgressBar
    '	Description		: Control bar style of progress bar
    '------------------------------------------------------------------------------
    Public Sub ControlBarStyleProgressBar(ByVal style As Integer)

        ' Maps the module's STYLE_ codes onto ProgressBarStyle, and any other code leaves the
        ' current style unchanged. In Marquee style the bar animates continuously and does not
        ' show its Value.
        Select Case (style)
            Case STYLE_BLOCKS
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Blocks
            Case STYLE_CONTINUOUTS
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Continuous
            Case STYLE_MARQUEE
                FrmMain.PrgBarUpdate.Style = ProgressBarStyle.Marquee
        End Select

    End Sub

End Module

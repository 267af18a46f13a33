''' <summary>
''' The program's main window: loading it ends the process at once when PrevInstance reports another
''' running copy, and otherwise runs the setup routines in turn. Each button, timer and menu handler
''' only passes its event on to one job routine.
''' </summary>
Public Class FrmMain

    ''' <summary>
    ''' Load runs when the form is first shown, which the tests' WithMainForm relies on.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '' Another copy already runs: this one ends.
        If PrevInstance() = True Then
            End
        End If

        InitDefine()
        InitForm()
        InitBtn()
        InitLbl()
        InitProgressBar()
        InitTextBox()
        InitTimer()
        InitToolStrip()
    End Sub

    Private Sub BtnWrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnWrite.Click
        Btn_Update_Job()
    End Sub

    Private Sub BtnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnExit.Click
        Btn_Exit_Job()
    End Sub

    Private Sub TimWait_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimWait.Tick
        JobTimer()
    End Sub

    Private Sub GUIVersionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GUIVersionToolStripMenuItem.Click
        Tl_Gui_Version_Job()
    End Sub
End Class

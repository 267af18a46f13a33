Imports PB_01_Updater_for_User
Imports Xunit

''' <summary>The jobs of the main window: start, second copy, version and Exit.</summary>
Public Class AppJobTests
    <Fact>
    Sub StartOpensTheWindowAndASecondCopyEndsByItself()
        Dim window As String = Nothing
        ' StartProgram sets window to the id of the program's newly shown main window, or returns
        ' with window left Nothing if the process ends first.
        Using first As Process = StartProgram(window)
            Try
                Assert.Equal("PB-01 Updater", Xdotool("getwindowname " & window))
                ' The second copy should end by itself, so no window id is kept; StartProgram
                ' returns once that copy has exited or has shown a window.
                Using second As Process = StartProgram(Nothing)
                    Assert.True(second.WaitForExit(30000))
                    Assert.Equal(0, second.ExitCode)
                End Using
                ' Only the newcomer ends: the first copy must still be running.
                Assert.False(first.HasExited)
            Finally
                ' Killed in Finally so that a failed assertion leaves no program open on the
                ' display.
                first.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Sub MainFormStartsWithTheDefaultAddressAndNoProgressBar()
        WithMainForm(
            Sub(form)
                Assert.Equal("PB-01 Updater", form.Text)
                Assert.Equal("192.168.000.003", form.MaskedTxtIp.Text)
                Assert.True(form.BtnWrite.Visible AndAlso form.BtnExit.Visible)
                Assert.True(form.GUIVersionToolStripMenuItem.Enabled)
                Assert.False(form.PrgBarUpdate.Visible)
            End Sub)
    End Sub

    <Fact>
    Sub VersionMenuShowsTheVersion()
        ' MessageOf closes the box from a timer, so PerformClick returns and the box's text can be
        ' compared.
        WithMainForm(Sub(form) Assert.Equal("PB-01_Version 1.04 Updater", MessageOf(AddressOf form.GUIVersionToolStripMenuItem.PerformClick)))
    End Sub

    <Fact>
    Sub ExitButtonEndsTheProgram()
        Dim window As String = Nothing
        Using program As Process = StartProgram(window)
            ' The Exit button's centre, in window coordinates, as the form lays it out under Mono.
            Xdotool("mousemove --window " & window & " 303 178 click 1")
            Assert.True(program.WaitForExit(30000))
            Assert.Equal(0, program.ExitCode)
        End Using
    End Sub
End Class

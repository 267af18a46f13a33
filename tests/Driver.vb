Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports PB_01_Updater_for_User

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's main form in this process, as its modules reach it (the default
''' instance), and the built program as a child process on the same display.
''' </summary>
Module Driver
    ''' <summary>Shows the main form, so that its Load handler runs, hands it to job and disposes it.</summary>
    Sub WithMainForm(ByVal job As Action(Of FrmMain))
        Dim form As FrmMain = PB_01_Updater_for_User.My.MyProject.Forms.FrmMain
        Try
            form.Show()
            job(form)
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>Runs action while a timer closes the message box that it shows; returns that box's text.</summary>
    Function MessageOf(ByVal action As Action) As String
        Dim text As String = Nothing
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each open As Form In Application.OpenForms
                    If open.GetType().Name = "MessageBoxForm" Then
                        text = CStr(open.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(open))
                        open.Close()
                        Exit For
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return text
    End Function

    ''' <summary>
    ''' Starts the built program the way the README does: through a copy of the Mono runtime that
    ''' bears the program's name, so that the process name PrevInstance looks for is the program's.
    ''' Waits until the program shows a new main window (window: its id) or ends.
    ''' </summary>
    Function StartProgram(ByRef window As String) As Process
        Dim exe As String = GetType(FrmMain).Assembly.Location
        Dim runtime As String = Path.Combine(Path.GetDirectoryName(exe), "PB01UpdaterforUser")
        If Not File.Exists(runtime) Then File.Copy("/usr/bin/mono-sgen", runtime)
        Dim before() As String = MainWindows()
        Dim program As Process = Process.Start(New ProcessStartInfo(runtime, """" & exe & """") With {.UseShellExecute = False})
        Do
            Threading.Thread.Sleep(200)
            window = MainWindows().Except(before).FirstOrDefault()
        Loop While window Is Nothing AndAlso Not program.HasExited
        Return program
    End Function

    ''' <summary>Runs xdotool and returns what it prints.</summary>
    Function Xdotool(ByVal arguments As String) As String
        Using tool As Process = Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim output As String = tool.StandardOutput.ReadToEnd()
            tool.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    Private Function MainWindows() As String()
        Return Xdotool("search --onlyvisible --name ""^PB-01 Updater$""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function
End Module

Imports Res = SELDATO.My.Resources.Resources

Public Class LoginTests
    <Fact>
    Public Sub StartOpensTheLoginWindow()
        CleanStart()
        Using started As Process = Process.Start(New ProcessStartInfo("mono", """" & GetType(Login).Assembly.Location & """") With {.UseShellExecute = False})
            Try
                Dim windows As String = ""
                ' Polls the X window tree until windows titled SELDATO and Update both exist; the
                ' program must still be running then, and Finally kills it whatever the asserts
                ' do.
                WaitFor(Function()
                            Using xwininfo As Process = Process.Start(New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                                windows = xwininfo.StandardOutput.ReadToEnd()
                            End Using
                            Return windows.Contains("""SELDATO""") AndAlso windows.Contains("""Update""")
                        End Function)
                Assert.Contains("""SELDATO""", windows)
                Assert.Contains("""Update""", windows)
                Assert.False(started.HasExited)
            Finally
                started.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AdapterAndLanguageAreKeptForTheNextStart()
        ' CleanStart first empties the program's registry key, so the second Login can get index 1
        ' only from the first.
        CleanStart()
        Using login As New Login
            login.lstAdapter.SelectedIndex = 1
            login.lstLanguage.SelectedIndex = 1
        End Using
        Using login As New Login
            Assert.Equal(1, login.lstAdapter.SelectedIndex)
            Assert.Equal(1, login.lstLanguage.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutDatabaseTheSecondButtonEndsTheProgram()
        CleanStart()
        Using login As New Login
            ' Without a database the second button offers exit.
            Assert.Equal(Res.bExit, login.btnOffline.Text)
        End Using
        ' The click ends the program, so it runs in Child's process; exit code 0 means Login ended
        ' it, where Child left alone returns 3.
        Assert.Equal(0, RunChild("btnOffline").ExitCode)
    End Sub
End Class

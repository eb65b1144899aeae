Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a clean start for each Login, a message pump that waits for Login's work,
''' and a process of its own for Login where it ends the program.
''' </summary>
Module Harness
    Friend ReadOnly RegistryKey As String = Global.SELDATO.My.Resources.Registry

    ''' <summary>
    ''' Empties the program's registry key and points the data folder at a new one, which it returns.
    ''' </summary>
    Friend Function CleanStart() As String
        Registry.CurrentUser.DeleteSubKeyTree(RegistryKey, False)
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Environment.SetEnvironmentVariable(Global.SELDATO.My.Resources.Folder, folder)
        Return folder
    End Function

    Friend Sub WaitFor(done As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim limit As Date = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > limit
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Friend Function Lines(login As Login) As String()
        Return login.Listing.Items.Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' Runs Child in a new process with this one's registry and environment; returns its exit code and what it printed.
    ''' </summary>
    Friend Function RunChild(button As String) As (ExitCode As Integer, Output As String)
        Registry.CurrentUser.CreateSubKey(RegistryKey).Flush()
        Dim start As New ProcessStartInfo("mono", String.Format("""{0}"" {1}", Assembly.GetExecutingAssembly().Location, button)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using child As Process = Process.Start(start)
            Dim output As String = child.StandardOutput.ReadToEnd()
            child.WaitForExit()
            Return (child.ExitCode, output)
        End Using
    End Function
End Module

''' <summary>
''' Shows Login as the program builds it, presses the button named in the arguments and closes
''' each message box, printing its texts. Exits 0 when Login ends the program, 3 when it doesn't.
''' </summary>
Module Child
    Function Main(args() As String) As Integer
        Dim login As New Login
        Dim watch As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler watch.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot login).ToArray()
                                       Dim texts = box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String))
                                       Console.WriteLine(box.Text & ": " & String.Join(" ", texts.Select(Function(f) f.GetValue(box))))
                                       box.Close()
                                   Next
                               End Sub
        login.Show()
        CType(login.Controls(args(0)), Button).PerformClick()
        WaitFor(Function() False, 30)
        Return 3
    End Function
End Module

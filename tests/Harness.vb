''' <summary>
''' Starts the program as its start does, on a UI thread of its own, with the board stand-in on a
''' pseudo-terminal, and drives its windows.
''' </summary>
Module Harness
    Public Const BoardPort As String = "/dev/ttyACM7"
    Public ReadOnly ReceivedImage As String = IO.Path.Combine(IO.Path.GetTempPath(), "VMXRupdater.Tests.bin")
    Public ReadOnly Settings As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\VMXR\")

    Public Function StartProgram() As Form1
        Dim ui As New Threading.Thread(Sub() Global.VMXR_updater.My.MyApplication.Main(New String() {}))
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        WaitFor(Function() Application.OpenForms.OfType(Of Form1)().Any(Function(f) f.Visible))
        Return Application.OpenForms.OfType(Of Form1)().First()
    End Function

    Public Sub CloseProgram(ByVal program As Form1)
        If Not program.IsDisposed Then OnUi(program, Sub() program.Close())
        WaitFor(Function() Application.OpenForms.Count = 0)
    End Sub

    Public Sub OnUi(ByVal window As Form, ByVal action As Action)
        Dim result As IAsyncResult = window.BeginInvoke(action)
        Assert.That(result.AsyncWaitHandle.WaitOne(10000), "The window does not answer")
        window.EndInvoke(result)
    End Sub

    Public Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Assert.Fail("Timed out")
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Clicks WRITE once the connection check has no version query out: a query whose reply
    ''' comes in with the header's acknowledgement ends the transfer with a reply length error.
    ''' </summary>
    Public Sub ClickWrite(ByVal program As Form1)
        WaitFor(Function() program.ToolStripStatusLabel1.Text.StartsWith("Connect to Ver.") AndAlso program.Button1.Enabled)
        OnUi(program, Sub() program.Timer1.Stop())
        Threading.Thread.Sleep(200)
        OnUi(program, Sub()
                          program.Button1.PerformClick()
                          program.Timer1.Start()
                      End Sub)
    End Sub

    ''' <summary>Closes the message box that Form1 shows on its worker thread.</summary>
    Public Sub CloseMessageBox()
        Dim messageBox As Form = Nothing
        WaitFor(Function()
                    messageBox = Application.OpenForms.OfType(Of Form)().FirstOrDefault(
                        Function(f) Not TypeOf f Is Form1 AndAlso Not TypeOf f Is AboutFm)
                    Return messageBox IsNot Nothing
                End Function, 30)
        OnUi(messageBox, Sub() messageBox.Close())
    End Sub

    Public Function StartBoard(Optional ByVal version As String = "1.24",
                               Optional ByVal failingBlock As String = "") As Process
        IO.File.Delete(ReceivedImage)
        Dim info As New ProcessStartInfo("mono", String.Join(" ",
            IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "Board.exe"),
            BoardPort, version, ReceivedImage, failingBlock))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        ' The preload library is for the program only.
        info.EnvironmentVariables.Remove("LD_PRELOAD")
        Dim board As Process = Process.Start(info)
        board.StandardOutput.ReadLine()
        Return board
    End Function

    Public Sub StopBoard(ByVal board As Process)
        If Not board.HasExited Then board.Kill()
        board.WaitForExit()
        IO.File.Delete(BoardPort)
    End Sub
End Module

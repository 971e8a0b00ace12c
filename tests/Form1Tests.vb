''' <summary>
''' The program's jobs, through Form1 as its start creates it and the board stand-in on a
''' pseudo-terminal.
''' </summary>
<TestFixture>
Public Class Form1Tests
    ''' <summary>
    ''' Each test sets the program and the board it starts, so that the teardown closes just those.
    ''' </summary>
    Dim program As Form1
    Dim board As Process

    <SetUp>
    Public Sub ForgetTheSavedPort()
        ' Without a saved port the program starts with no port chosen; False keeps the delete from
        ' throwing when the value is absent.
        Settings.DeleteValue("Comport", False)
        program = Nothing
        board = Nothing
    End Sub

    <TearDown>
    Public Sub CloseProgramAndBoard()
        Try
            ' The board is stopped in Finally, so a program that fails to close still leaves no
            ' board process or port link behind.
            If program IsNot Nothing Then CloseProgram(program)
        Finally
            If board IsNot Nothing Then StopBoard(board)
        End Try
    End Sub

    Private Sub StartWithTheSavedBoard(Optional ByVal version As String = "1.24",
                                       Optional ByVal failingBlock As String = "")
        ' The board comes first, so its port link exists before the program starts and opens the
        ' saved port.
        board = StartBoard(version, failingBlock)
        Settings.SetValue("Comport", BoardPort)
        program = StartProgram()
    End Sub

    <Test>
    Public Sub StartShowsThePortListAndUnconnect()
        program = StartProgram()
        Assert.That(program.ComboBox1.Items, [Is].EqualTo(IO.Ports.SerialPort.GetPortNames()))
        Assert.That(program.ToolStripStatusLabel1.Text, [Is].EqualTo("Unconnect"))
    End Sub

    <Test>
    Public Sub AboutOpensTheAboutWindowEachTime()
        program = StartProgram()
        ' A second pass checks that a new About window opens after the first one was disposed.
        For Each time As Integer In {1, 2}
            OnUi(program, Sub() program.AboutToolStripMenuItem.PerformClick())
            Dim about As AboutFm = Nothing
            WaitFor(Function()
                        about = Application.OpenForms.OfType(Of AboutFm)().FirstOrDefault()
                        Return about IsNot Nothing AndAlso about.Visible
                    End Function)
            Assert.That(about.Label1.Text, [Is].EqualTo("VMXR updater  (Ver1.24)"))
            OnUi(about, Sub() about.Button1.PerformClick())
            WaitFor(Function() about.IsDisposed)
        Next
    End Sub

    <Test>
    Public Sub ExitClosesTheMainWindow()
        program = StartProgram()
        OnUi(program, Sub() program.ExitToolStripMenuItem.PerformClick())
        WaitFor(Function() program.IsDisposed)
    End Sub

    <Test>
    Public Sub ChosenPortIsOpenedSavedAndReopenedAfterARestart()
        board = StartBoard()
        program = StartProgram()
        ' Choosing the port opens it and saves it under Comport, and the restart below opens it
        ' again from that saved value.
        OnUi(program, Sub() program.ComboBox1.SelectedIndex = program.ComboBox1.FindStringExact(BoardPort))
        Assert.That(program.SerialPort1.IsOpen)
        Assert.That(Settings.GetValue("Comport"), [Is].EqualTo(BoardPort))
        CloseProgram(program)
        program = StartProgram()
        Assert.That(program.SerialPort1.IsOpen)
        Assert.That(program.SerialPort1.PortName, [Is].EqualTo(BoardPort))
    End Sub

    <Test>
    Public Sub EmptyPortChoiceOpensNoPort()
        StartWithTheSavedBoard()
        WaitFor(Function() program.ToolStripStatusLabel1.Text.StartsWith("Connect to Ver."))
        ' Index -1 clears the choice; an error message box would show up as a second open form.
        OnUi(program, Sub() program.ComboBox1.SelectedIndex = -1)
        WaitFor(Function() program.ToolStripStatusLabel1.Text = "Unconnect")
        Assert.That(program.SerialPort1.IsOpen, [Is].False)
        Assert.That(Application.OpenForms.Count, [Is].EqualTo(1), "An error was shown")
    End Sub

    <Test>
    Public Sub ConnectionCheckShowsTheVersionUntilTheBoardStopsAnswering()
        StartWithTheSavedBoard()
        WaitFor(Function() program.ToolStripStatusLabel1.Text = "Connect to Ver.1.24" AndAlso program.Button1.Enabled)
        ' SIGSTOP freezes the board without closing its pseudo-terminal, so the connection check
        ' gets no reply; the teardown's kill still ends it.
        Process.Start("kill", "-STOP " & board.Id).WaitForExit()
        WaitFor(Function() program.ToolStripStatusLabel1.Text = "Unconnect" AndAlso Not program.Button1.Enabled)
    End Sub

    <TestCase("1.24", 224)>
    <TestCase("1.13", 32)>
    Public Sub WriteSendsTheWholeEmbeddedImage(ByVal version As String, ByVal blockSize As Integer)
        StartWithTheSavedBoard(version)
        ' The read starts before the click, because the board prints its next line only once it
        ' has saved the whole image; StartBoard has already read its first line.
        Dim received As Task(Of String) = board.StandardOutput.ReadLineAsync()
        ClickWrite(program)
        CloseMessageBox()
        Dim image As New IO.MemoryStream
        GetType(Form1).Assembly.GetManifestResourceStream("VMXR_updater.ivt_vm1_unsigned_124.bin").CopyTo(image)
        Assert.That(received.Wait(10000), "The board saved no image")
        ' The block count is the image length over the block size, rounded up: with 224-byte
        ' blocks, 23 blocks means 4929 to 5152 bytes.
        Assert.That(received.Result, Does.Contain(" in " & Math.Ceiling(image.Length / blockSize) & " blocks"))
        Assert.That(IO.File.ReadAllBytes(ReceivedImage), [Is].EqualTo(image.ToArray()))
        WaitFor(Function() program.Button1.Text = "Finished!!")
        Assert.That(program.ProgressBar1.Value, [Is].EqualTo(program.ProgressBar1.Maximum))
    End Sub

    ''' <summary>Block 22 is the last of the image's 23 blocks.</summary>
    <TestCase("5")>
    <TestCase("22")>
    Public Sub FailedFlashWriteStopsTheTransfer(ByVal failingBlock As String)
        ' The board answers the given block with a failed flash write.
        StartWithTheSavedBoard(failingBlock:=failingBlock)
        ClickWrite(program)
        CloseMessageBox()
        Assert.That(program.ProgressBar1.Value, [Is].LessThan(program.ProgressBar1.Maximum))
        ' The board saves the image only after accepting the last block, so no file may exist.
        Assert.That(IO.File.Exists(ReceivedImage), [Is].False)
    End Sub
End Class

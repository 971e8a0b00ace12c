''' <summary>
''' A serial updater form that checks the device on the chosen COM port by asking for its version,
''' then sends it an embedded binary image in numbered, checksummed blocks, one block for each
''' acknowledgement. Timer1 drives the idle polling and the reply timeout, DataReceived passes
''' replies to executeUpdater, and Timer2 refreshes the port list and the controls. updaterStatus,
''' sendCnt, unitNumber and UnitDataNumber are shared between the UI thread and the port's event
''' thread. A transfer starts with Button1, which loads the image and sends the start frame before
''' any block goes out.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Opened or created once for the form under the current user's hive. It keeps the last chosen
    ''' port under "Comport" and the last picked file under "file".
    ''' </summary>
    Dim regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\VMXR\")
Private Sub ExitToolStripMenuItem_Click(sender As System.Object,
                                          e As System.EventArgs) _
         Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    Enum UpdaterStatus_
        Idle
        WaitingAck
        WaitingWriteStart
        Finished
    End Enum
    Dim updaterStatus As UpdaterStatus_
    ''' <summary>
    ''' Payload bytes per block frame, 224 unless a version reply lowers it to 32. The block count
    ''' in Button1 and the block sizes in sendingData both divide by it.
    ''' </summary>
    Dim UnitDataNumber As Integer = 224
    Dim fs
    Dim fileSize As Long
    ''' <summary>
    ''' Holds the whole image once Button1 loads it; its starting size is replaced by ReDim.
    ''' </summary>
    Dim binBuf(1) As Byte
    Dim binBuf2(1) As Byte
    ''' <summary>
    ''' Number of blocks: the file size divided by UnitDataNumber, rounded up.
    ''' </summary>
    Dim unitNumber As Long
    ''' <summary>
    ''' Index of the next block to send. It also counts the blocks sent, so it equals unitNumber
    ''' once the last block is out.
    ''' </summary>
    Dim sendCnt As Long
    ''' <summary>
    ''' Timer1 ticks spent in WaitingAck, reset to 0 when a query is sent.
    ''' </summary>
    Dim waitAckCnt As Long
    Dim isConnect As Boolean
    ''' <summary>
    ''' Port count seen by the last checkComport call. It starts at 0, so the first call fills the
    ''' list whenever any port exists.
    ''' </summary>
    Dim comportNum As Integer
    Dim versionNo As String
    Private Sub Form1_Load(sender As System.Object,
                           e As System.EventArgs) _
                           Handles MyBase.Load

        updaterStatus = UpdaterStatus_.Idle
        comportNum = 0
        ToolStripStatusLabel2.Text = ""
        ProgressBar1.Visible = False
        Call setConnectStatus(False)
        ' GetValue returns Nothing when the value is absent, and VB compares Nothing as equal to
        ' an empty string, so a first run skips opening the port.
        If regkey.GetValue("Comport") <> "" Then
            Try
                SerialPort1.PortName = regkey.GetValue("Comport")
                SerialPort1.Open()
            Catch ex As Exception
                MessageBox.Show(ex.Message,
                          "Please config Comport for Setting",
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
                SerialPort1.Close()
                ' Returning here skips checkComport and the Timer1 start below.
                Exit Sub
            End Try
        End If
        Call checkComport()
        ' Starts the idle polling: each tick in Idle sends a version query.
        Timer1.Enabled = True
    End Sub

    Private Sub Form1_FormClosing(sender As Object,
                                  e As FormClosingEventArgs) _
                              Handles Me.FormClosing
        Select Case updaterStatus
            Case UpdaterStatus_.Idle
            Case UpdaterStatus_.WaitingAck
            Case UpdaterStatus_.WaitingWriteStart
            Case UpdaterStatus_.Finished
        End Select
    End Sub
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim ofd As New OpenFileDialog()

        'ダイアログボックスの初期設定
        '[ファイルの種類]に表示される選択肢
        '[バイナリファイル]を指定
        ofd.Filter = _
            "Binary file(*.bin)|*.bin"

        '[ファイルの種類]ではじめに選択されるインデックス番号
        ofd.FilterIndex = 2

        'ダイアログボックスのタイトルを指定
        ofd.Title = "Select file"

        '最後に選択したディレクトリを記憶ON
        ofd.RestoreDirectory = True

        ofd.CheckFileExists = False

        '存在しないパスが指定されたとき
        'エラーメッセージを表示する
        ofd.CheckPathExists = True

        'ダイアログボックスを表示する.
        If ofd.ShowDialog() = DialogResult.OK Then
            '選択された, 
            'OpenFileDialogクラスのFileNameプロパティ
            'ファイル名をテキストボックスに表示して返す
            TextBox1.Text = ofd.FileName
            regkey.SetValue("file", ofd.FileName)
        End If
    End Sub

    Private Sub SerialPort1_DataReceived(sender As System.Object,
                                         e As System.IO.Ports.SerialDataReceivedEventArgs) _
                                         Handles SerialPort1.DataReceived

        If SerialPort1.IsOpen Then
            Select Case updaterStatus
                Case UpdaterStatus_.Idle
                Case UpdaterStatus_.WaitingAck, UpdaterStatus_.WaitingWriteStart
                    ' Replies are parsed only while a query or a transfer is waiting. In Idle, the
                    ' next Timer1 call to executeUpdater reads the pending bytes and drops them.
                    Call executeUpdater()
            End Select
        End If

    End Sub
    Sub sendingData()

        Dim lnum As Long
        Dim msgSize As Long
        Dim checkSum As Integer

        ' Sized for the largest frame: command, three index bytes, length, up to UnitDataNumber
        ' data bytes and checksum, which is 230 elements at 224.
        Dim sendMsg(UnitDataNumber + 5) As Byte

        checkSum = 0
        sendMsg(0) = &H30
        ' Every block but the last is full. The last carries the remainder, or a full block when
        ' the size divides evenly: 1000 bytes at 224 gives 5 blocks, the last with 104 bytes.
        If sendCnt < unitNumber - 1 Then
            msgSize = UnitDataNumber
        Else
            If fileSize Mod UnitDataNumber = 0 Then
                msgSize = UnitDataNumber
            Else
                msgSize = fileSize Mod UnitDataNumber
            End If
        End If

        For lnum = 0 To msgSize - 1
            sendMsg(5 + lnum) = binBuf(sendCnt * UnitDataNumber + lnum)
            checkSum = checkSum + binBuf(sendCnt * UnitDataNumber + lnum)
            ' The checksum keeps only the low 8 bits of the byte sum, so 0xF0 + 0x20 = 0x110
            ' becomes 0x10.
            checkSum = checkSum And &HFF
        Next
        ' The block index goes big-endian in three bytes, so index 300 gives 0x00, 0x01, 0x2C.
        sendMsg(1) = (sendCnt And &HFF0000) >> 16
        sendMsg(2) = (sendCnt And &HFF00) >> 8
        sendMsg(3) = sendCnt And &HFF
        ' One byte is enough because msgSize never exceeds UnitDataNumber.
        sendMsg(4) = msgSize
        sendMsg(5 + msgSize) = checkSum
        ' Frame length is the data plus the five header bytes and the checksum.
        SerialPort1.Write(sendMsg, 0, msgSize + 6)

    End Sub
    Delegate Sub delegate_UpdateTextbox(ByVal str As String)
    Private Sub UpdateTextbox(ByVal str As String)
    End Sub
    Delegate Sub delegate_UpdateProgressBar(ByVal finishValue As Long, ByVal currentValue As Long)
    Private Sub UpdateProgressBar(ByVal finishValue As Long, ByVal currentValue As Long)
        ProgressBar1.Maximum = CInt(finishValue)
        ProgressBar1.Value = CInt(currentValue)
    End Sub
    Delegate Sub delegate_UpdateLabel(ByVal text As String)
    Private Sub UpdateLabel(ByVal text As String)
        ' The label shows the progress bar's value, not the passed text.
        Label2.Text = ProgressBar1.Value
    End Sub
    Delegate Sub delegate_UpdateTextbox2(ByVal str As String)
    Private Sub UpdateTextbox2(ByVal str As String)
    End Sub
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim sendMsg(6) As Byte
        Dim fStream As System.IO.Stream = Nothing
        Dim fReader As System.IO.BinaryReader = Nothing
        sendMsg(0) = &H20
        ProgressBar1.Visible = True
        ' The image comes from an embedded resource, not from the file chosen with Button2.
        fStream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("VMXR_updater.ivt_vm1_unsigned_124.bin")
        fReader = New System.IO.BinaryReader(fStream)
        ReDim binBuf(fStream.Length - 1)
        fReader.Read(binBuf, 0, binBuf.Length)
        fileSize = binBuf.Length
        fReader.Close()
        ' Start frame: 0x20, the file size in three big-endian bytes, then the block count in
        ' three more, seven bytes in all.
        sendMsg(1) = (fileSize And &HFF0000) >> 16
        sendMsg(2) = (fileSize And &HFF00) >> 8
        sendMsg(3) = fileSize And &HFF

        ' Rounds up, so 448 bytes gives 2 blocks and 449 gives 3.
        If (fileSize Mod UnitDataNumber) = 0 Then
            unitNumber = fileSize \ UnitDataNumber
        Else
            unitNumber = (fileSize \ UnitDataNumber) + 1
        End If

        sendMsg(4) = (unitNumber And &HFF0000) >> 16
        sendMsg(5) = (unitNumber And &HFF00) >> 8
        sendMsg(6) = unitNumber And &HFF
        sendCnt = 0
        ' The state is set before the write, so the device's first 0x80 reply is read as the
        ' request for block 0.
        updaterStatus = UpdaterStatus_.WaitingWriteStart
        SerialPort1.Write(sendMsg, 0, sendMsg.GetLength(0))

    End Sub
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs)
        Dim sendMsg(0) As Byte
        sendMsg(0) = &H10

        ' Sends the same one-byte query that executeUpdater sends from Idle.
        updaterStatus = UpdaterStatus_.WaitingAck
        SerialPort1.Write(sendMsg, 0, sendMsg.GetLength(0))
    End Sub
    Private Sub executeUpdater()
        Dim rcvMsgs() As Byte
        If SerialPort1.IsOpen = False Then
            Try
                ' When the port was closed, this call only reopens it and reads nothing; the reply
                ' is taken on a later event.
                SerialPort1.PortName = regkey.GetValue("Comport")
                SerialPort1.Open()
                Call setConnectStatus(True)
                Console.WriteLine("executeUpdater:1")
            Catch ex As Exception
                Call setConnectStatus(False)
                Console.WriteLine("executeUpdater:2")
                Exit Sub
            End Try
        Else
            Try
                ' Takes everything pending in one read, and reads nothing when nothing is pending.
                ' A reply split across two events fails the length checks below.
                ReDim rcvMsgs(SerialPort1.BytesToRead - 1)
                If rcvMsgs.Length > 0 Then SerialPort1.Read(rcvMsgs, 0, rcvMsgs.GetLength(0))
                Console.WriteLine("executeUpdater:3")
            Catch ex As Exception
                Call setConnectStatus(False)
                Console.WriteLine("executeUpdater:4")
                Exit Sub
            End Try
        End If
        Select Case updaterStatus
            Case UpdaterStatus_.Idle
                Dim txMessage(0) As Byte
                txMessage(0) = &H10
                ' The state is set before the write, so a fast reply raised on the port's thread is
                ' handled as a version reply and not as Idle.
                waitAckCnt = 0
                updaterStatus = UpdaterStatus_.WaitingAck
                If sendData(txMessage, txMessage.GetLength(0)) = False Then
                    updaterStatus = UpdaterStatus_.Idle
                    Call setConnectStatus(False)
                End If
                Console.WriteLine("executeUpdater:Idle")
            Case UpdaterStatus_.WaitingAck
                Dim upperNum As Byte
                Dim lowerNum As Byte
                ' A version reply is 0x81 followed by two version bytes; a fourth byte, if
                ' present, is not read.
                If (rcvMsgs.Length = 4) Or (rcvMsgs.Length = 3) Then
                    If rcvMsgs(0) = &H81 Then
                        ' Byte 1 is split into decimal digits. Bytes 1 and 13 give "1.13", and
                        ' since 1*100+13 = 113 is below 114, blocks shrink to 32 bytes.
                        upperNum = rcvMsgs(1) \ 10
                        lowerNum = rcvMsgs(1) Mod 10
                        If upperNum = 0 Then
                            versionNo = lowerNum & "." & rcvMsgs(2)
                        Else
                            versionNo = upperNum & "." & lowerNum & rcvMsgs(2)
                        End If
                        If (rcvMsgs(1) * 100 + rcvMsgs(2)) < 114 Then
                            UnitDataNumber = 32
                        End If
                        ' This runs on the port's thread, so the status bar is updated on the UI
                        ' thread.
                        Me.BeginInvoke(New Action(Of Boolean)(AddressOf setConnectStatus), True)
                    End If
                End If
                ' Any reply, valid or not, returns to Idle, so the next Timer1 tick queries again
                ' and restarts the timeout count.
                updaterStatus = UpdaterStatus_.Idle
                Console.WriteLine("executeUpdater:WaitingAck")
            Case UpdaterStatus_.WaitingWriteStart
                Try
                    If (rcvMsgs.Length = 1) Or (rcvMsgs.Length = 2) Then

                        ' Only the last byte is judged, so a two-byte reply counts by its second
                        ' byte.
                        Select Case rcvMsgs(rcvMsgs.Length - 1)
                            Case &H80
                                '試しにプログレスバーの更新
                                ' DataReceived runs off the UI thread, so the progress bar is
                                ' updated through Invoke. It shows the blocks acknowledged so far.
                                ProgressBar1.Invoke(New delegate_UpdateProgressBar(AddressOf UpdateProgressBar), unitNumber, sendCnt)
                                '終了処理
                                ' The transfer is finished only once the last block is acknowledged.
                                If sendCnt = unitNumber Then
                                    MsgBox("Finished!!")
                                    updaterStatus = UpdaterStatus_.Idle
                                    ExitToolStripMenuItem.Enabled = True
                                Else
                                    ' Sends block sendCnt, then advances. With 5 blocks, blocks 0
                                    ' to 4 go out on five acks, and the sixth ack sees sendCnt = 5
                                    ' and finishes.
                                    Call sendingData()
                                    sendCnt = sendCnt + 1
                                End If
                            Case &HF0
                                ' Each error code ends the transfer at Idle; sendCnt keeps its
                                ' value until Button1 resets it to 0.
                                MsgBox("Err")
                                updaterStatus = UpdaterStatus_.Idle
                            Case &HF1
                                MsgBox("Err Checksum")
                                updaterStatus = UpdaterStatus_.Idle
                            Case &HF2
                                MsgBox("Err 番号通りデータが来てない")
                                updaterStatus = UpdaterStatus_.Idle
                            Case &HF3
                                MsgBox("Err Data VERIFY")
                                updaterStatus = UpdaterStatus_.Idle
                            Case Else

                        End Select
                    Else
                        ' Any other reply length also ends the transfer.
                        Console.WriteLine("RcvMsg Length Err ({0})", rcvMsgs.Length)
                        updaterStatus = UpdaterStatus_.Idle
                    End If
                    Console.WriteLine("executeUpdater:WaitingWriteStart")
                Catch ex As Exception
                    Console.WriteLine("executeUpdater:5")
                    ' A failed write ends the transfer, as an error reply does.
                    MsgBox(ex.Message)
                    updaterStatus = UpdaterStatus_.Idle
                    Exit Sub
                End Try
            Case UpdaterStatus_.Finished
                Button1.Enabled = False
                Button1.Text = "Finished"
                ComboBox1.Enabled = False
                ExitToolStripMenuItem.Enabled = True
                Console.WriteLine("executeUpdater:Finished")
        End Select
    End Sub
    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        'ここで待機させることによってタイムアウト（Timer数）によるエラー処理を入れられる
        Select Case updaterStatus
            Case UpdaterStatus_.Idle
                ' In Idle, each tick sends a version query through executeUpdater, which keeps the
                ' connection status current.
                Call executeUpdater()
                waitAckCnt = 0
            Case UpdaterStatus_.WaitingAck
                ' The wait is about 500 ms. At a 100 ms interval the limit is 5, and the seventh
                ' tick in WaitingAck, with the count at 6, gives up.
                If waitAckCnt > (500 / Timer1.Interval) Then
                    updaterStatus = UpdaterStatus_.Idle
                    Call setConnectStatus(False)
                Else
                    waitAckCnt = waitAckCnt + 1
                End If
        End Select
    End Sub

    Private Function sendData(ByVal buffer() As Byte, ByVal count As Integer) As Boolean
        Dim returnValue As Boolean
        returnValue = True
        Try
            If SerialPort1.IsOpen = False Then
                ' The port is reopened from the saved name when closed. Any open or write
                ' exception becomes a False result instead of propagating.
                SerialPort1.PortName = regkey.GetValue("Comport")
                SerialPort1.Open()
            End If
            SerialPort1.Write(buffer, 0, count)
        Catch ex As Exception
            returnValue = False
        End Try
        Return returnValue
    End Function

    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            If SerialPort1.IsOpen Then
                ' The port is closed before PortName changes, since SerialPort rejects a new name
                ' while open.
                SerialPort1.Close()
            End If
            If ComboBox1.Text <> "" Then
                SerialPort1.PortName = ComboBox1.Text
                SerialPort1.Open()
            End If

            ' Returning to Idle lets Timer1 query the newly opened port on its next tick.
            updaterStatus = UpdaterStatus_.Idle
        Catch ex As Exception
            MessageBox.Show(ex.Message, _
                      "Error", _
                      MessageBoxButtons.OK, MessageBoxIcon.Error)
            SerialPort1.Close()
            Exit Sub
        End Try
        ' Reached only after a successful open, because the error path exits first.
        regkey.SetValue("Comport", ComboBox1.Text)
    End Sub
    Private Sub setConnectStatus(ByVal aValue As Boolean)
        If aValue = True Then
            isConnect = True
            ' Uses the version text from the last 0x81 reply.
            ToolStripStatusLabel1.Text = "Connect to Ver." & versionNo
        Else
            isConnect = False
            ToolStripStatusLabel1.Text = "Unconnect"
        End If
    End Sub
    Private Sub checkComport()
        '使用できるシリアルポートの名前をすべて取得する
        Dim ports() As String = IO.Ports.SerialPort.GetPortNames()
        Dim regElementName As String
        ' The list is rebuilt only when the port count changes.
        If comportNum <> ports.Length Then
            ComboBox1.Items.Clear()
            For Each port As String In ports
                ComboBox1.Items.Add(port)
            Next port
            regElementName = regkey.GetValue("Comport")
            If regElementName <> "" Then
                ' Setting the index raises SelectedIndexChanged, which reopens the port.
                ' FindString returns -1 for an unlisted name, which clears the selection.
                ComboBox1.SelectedIndex = ComboBox1.FindString(regElementName)
            End If
        End If
        comportNum = ports.Length

    End Sub
    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        Call checkComport()

        ' A value equal to Maximum means every block was acknowledged, so the form switches to its
        ' finished look.
        If ProgressBar1.Value < ProgressBar1.Maximum Then
            If updaterStatus = UpdaterStatus_.WaitingWriteStart Then
                Button1.Enabled = False
                ComboBox1.Enabled = False
                ' A value of 3 out of 5 shows as about 60%.
                ToolStripStatusLabel2.Text = "(" & (ProgressBar1.Value / ProgressBar1.Maximum).ToString("P0") & ")"
                ExitToolStripMenuItem.Enabled = False
            Else
                ' Outside a transfer, the start button follows the connection flag set by the
                ' version query.
                Button1.Enabled = isConnect
                ComboBox1.Enabled = True
            End If
        Else
            Button1.Enabled = False
            Button1.Text = "Finished!!"
            ComboBox1.Enabled = False
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutFm.Show()
    End Sub
End Class

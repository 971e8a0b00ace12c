' Board stand-in: plays the robot controller board on a pseudo-terminal, so that the updater can
' be tried without the board. It is not part of the program.
' Usage: mono Board.exe [port, /dev/ttyACM0] [version, 1.24] [image file, received.bin] [block at
' which the flash write fails, none]
' It links the pty's slave under the port's name, where Mono's port list shows it, and answers:
'   0x10 -> 0x81, major, minor
'   0x20, image size (3 bytes), block count (3 bytes) -> 0x80
'   0x30, block index (3 bytes), length, payload, checksum -> 0x80, or 0xF1 for a wrong checksum,
'   0xF2 for a block out of order and 0xF3 for a failed flash write or, after the last block, a
'   size that differs from the header's
'   anything else -> 0xF0
Module Board
    Declare Function posix_openpt Lib "libc" (ByVal flags As Integer) As Integer
    Declare Function grantpt Lib "libc" (ByVal fd As Integer) As Integer
    Declare Function unlockpt Lib "libc" (ByVal fd As Integer) As Integer
    Declare Function ptsname Lib "libc" (ByVal fd As Integer) As IntPtr
    Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer) As Integer
    Declare Function read Lib "libc" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal count As IntPtr) As IntPtr
    Declare Function write Lib "libc" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal count As IntPtr) As IntPtr
    Declare Function symlink Lib "libc" (ByVal target As String, ByVal link As String) As Integer
    Declare Function unlink Lib "libc" (ByVal path As String) As Integer
    Const O_RDWR As Integer = 2
    Const O_NOCTTY As Integer = &H100

    Dim master As Integer

    Sub Main(ByVal args() As String)
        Dim portName As String = If(args.Length > 0, args(0), "/dev/ttyACM0")
        Dim version() As String = If(args.Length > 1, args(1), "1.24").Split("."c)
        Dim imageFile As String = If(args.Length > 2, args(2), "received.bin")
        Dim failingBlock As Long = If(args.Length > 3, CLng(args(3)), -1)

        master = posix_openpt(O_RDWR Or O_NOCTTY)
        If master < 0 OrElse grantpt(master) <> 0 OrElse unlockpt(master) <> 0 Then
            Throw New System.IO.IOException("No pseudo-terminal")
        End If
        Dim slaveName As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptsname(master))
        ' The slave is held open, so that the master reads on when the program closes its port.
        open(slaveName, O_RDWR Or O_NOCTTY)
        Process.Start("stty", "-F " & slaveName & " raw -echo").WaitForExit()
        unlink(portName)
        If symlink(slaveName, portName) <> 0 Then
            Throw New System.IO.IOException("Cannot link " & portName)
        End If
        AddHandler Console.CancelKeyPress, Sub() unlink(portName)
        Console.WriteLine("Board Ver.{0}.{1} on {2} ({3})", version(0), version(1), portName, slaveName)

        Dim pending As New List(Of Byte)
        Dim chunk(4095) As Byte
        Dim image As New List(Of Byte)
        Dim imageSize As Long
        Dim blockCount As Long
        Dim nextBlock As Long
        Do
            Dim count As Integer = read(master, chunk, New IntPtr(chunk.Length)).ToInt32()
            If count <= 0 Then
                Threading.Thread.Sleep(10)
                Continue Do
            End If
            pending.AddRange(chunk.Take(count))
            Do While pending.Count > 0
                Select Case pending(0)
                    Case &H10
                        Call reply(&H81, CByte(version(0)), CByte(version(1)))
                        pending.RemoveAt(0)
                    Case &H20
                        If pending.Count < 7 Then Exit Do
                        imageSize = number(pending, 1)
                        blockCount = number(pending, 4)
                        image.Clear()
                        nextBlock = 0
                        pending.RemoveRange(0, 7)
                        Call reply(&H80)
                    Case &H30
                        If pending.Count < 6 OrElse pending.Count < 6 + pending(4) Then Exit Do
                        Dim index As Long = number(pending, 1)
                        Dim payload As List(Of Byte) = pending.GetRange(5, pending(4))
                        Dim checkSum As Byte = pending(5 + pending(4))
                        pending.RemoveRange(0, 6 + payload.Count)
                        If (payload.Sum(Function(b) CInt(b)) And &HFF) <> checkSum Then
                            Call reply(&HF1)
                        ElseIf index <> nextBlock Then
                            Call reply(&HF2)
                        ElseIf index = failingBlock Then
                            Call reply(&HF3)
                        Else
                            image.AddRange(payload)
                            nextBlock = nextBlock + 1
                            If nextBlock < blockCount Then
                                Call reply(&H80)
                            ElseIf image.Count <> imageSize Then
                                Call reply(&HF3)
                            Else
                                System.IO.File.WriteAllBytes(imageFile, image.ToArray())
                                Console.WriteLine("Received {0} bytes in {1} blocks, saved to {2}",
                                                  image.Count, blockCount, imageFile)
                                Call reply(&H80)
                            End If
                        End If
                    Case Else
                        pending.RemoveAt(0)
                        Call reply(&HF0)
                End Select
            Loop
        Loop
    End Sub

    ''' <summary>A 24-bit big-endian number at the given offset.</summary>
    Private Function number(ByVal bytes As List(Of Byte), ByVal offset As Integer) As Long
        Return (CLng(bytes(offset)) << 16) Or (CLng(bytes(offset + 1)) << 8) Or bytes(offset + 2)
    End Function

    ''' <summary>Each reply goes out in one write, as the board sends it.</summary>
    Private Sub reply(ByVal ParamArray bytes() As Byte)
        write(master, bytes, New IntPtr(bytes.Length))
    End Sub
End Module

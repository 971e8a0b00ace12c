' Stand-in for SerialPort's DataReceived event, which Mono's System.dll never raises. It is compiled
' into the program only off Windows (see src/VMXRupdater.vbproj). It watches Form1's SerialPort1
' and, when bytes are pending, runs Form1's DataReceived handling on a worker thread, as .NET does.
Partial Class Form1
    Private Sub WatchSerialPort1(sender As System.Object,
                                 e As System.EventArgs) _
                                 Handles MyBase.Load
        Dim watcher As New System.Threading.Thread(
            Sub()
                Do Until IsDisposed
                    Try
                        If SerialPort1.IsOpen AndAlso SerialPort1.BytesToRead > 0 Then
                            Call SerialPort1_DataReceived(SerialPort1, Nothing)
                        End If
                    Catch ex As Exception
                        ' The port was closed while it was looked at.
                    End Try
                    System.Threading.Thread.Sleep(2)
                Loop
            End Sub)
        watcher.IsBackground = True
        watcher.Start()
    End Sub
End Class

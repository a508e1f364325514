' Part of the stand-in reader (stubs/): its command line. It links the port name to a
' pseudo-terminal and answers there; given a command after "--", it starts that command with the
' shim preloaded (LD_PRELOAD) and stops when the command ends.
'   mono ReaderStandIn.exe [--port COM9] [--card icode[:UID]|mifare[:serial]|none] [-- command ...]
Module Program

    Function Main(args() As String) As Integer
        Dim Port As String = "COM9"
        Dim Card As String = "icode"
        Dim i As Integer = 0
        While i < args.Length AndAlso args(i) <> "--"
            Select Case args(i)
                Case "--port" : i += 1 : Port = args(i)
                Case "--card" : i += 1 : Card = args(i)
                Case Else
                    Console.Error.WriteLine("Unknown option: " & args(i))
                    Return 2
            End Select
            i += 1
        End While
        Using Reader As New ReaderStandIn(Port, Card)
            Console.WriteLine("Stand-in reader with card " & Card & " on " & IO.Path.GetFullPath(Port))
            If i >= args.Length - 1 Then
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End If
            Dim Start As New ProcessStartInfo(args(i + 1), String.Join(" ", args.Skip(i + 2).Select(Function(a) If(a.Contains(" "), """" & a & """", a))))
            Start.UseShellExecute = False
            Start.EnvironmentVariables("LD_PRELOAD") = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ptyshim.so")
            Using Child As Process = Process.Start(Start)
                Child.WaitForExit()
                Return Child.ExitCode
            End Using
        End Using
    End Function
End Module

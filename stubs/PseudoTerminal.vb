' Part of the stand-in reader (stubs/): a raw pseudo-terminal through libc, its slave side linked
' to a port name, since Mono's SerialPort opens the port name as a path.
Imports System.Runtime.InteropServices

Friend Class PseudoTerminal
    Implements IDisposable

    Private Const O_RDWR As Integer = 2
    Private Const O_NOCTTY As Integer = &H100
    Private Const POLLIN As Short = 1

    <StructLayout(LayoutKind.Sequential)>
    Private Structure PollFd
        Public Fd As Integer
        Public Events As Short
        Public REvents As Short
    End Structure

    <DllImport("libc", SetLastError:=True)> Private Shared Function posix_openpt(flags As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function grantpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function unlockpt(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function ptsname(fd As Integer) As IntPtr
    End Function
    <DllImport("libc", EntryPoint:="open")> Private Shared Function NativeOpen(path As String, flags As Integer) As Integer
    End Function
    <DllImport("libc", EntryPoint:="close")> Private Shared Function NativeClose(fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Shared Function tcgetattr(fd As Integer, termios() As Byte) As Integer
    End Function
    <DllImport("libc")> Private Shared Sub cfmakeraw(termios() As Byte)
    End Sub
    <DllImport("libc")> Private Shared Function tcsetattr(fd As Integer, actions As Integer, termios() As Byte) As Integer
    End Function
    <DllImport("libc")> Private Shared Function symlink(target As String, linkPath As String) As Integer
    End Function
    <DllImport("libc")> Private Shared Function poll(ByRef fds As PollFd, count As UInteger, timeout As Integer) As Integer
    End Function
    <DllImport("libc", EntryPoint:="read")> Private Shared Function NativeRead(fd As Integer, buffer() As Byte, count As IntPtr) As IntPtr
    End Function
    <DllImport("libc", EntryPoint:="write")> Private Shared Function NativeWrite(fd As Integer, buffer() As Byte, count As IntPtr) As IntPtr
    End Function

    Private ReadOnly Master As Integer
    Private ReadOnly Slave As Integer
    Private ReadOnly LinkPath As String

    Public Sub New(linkPath As String)
        Master = posix_openpt(O_RDWR Or O_NOCTTY)
        If Master < 0 OrElse grantpt(Master) <> 0 OrElse unlockpt(Master) <> 0 Then
            Throw New IO.IOException("No pseudo-terminal: errno " & Marshal.GetLastWin32Error())
        End If
        Dim SlaveName As String = Marshal.PtrToStringAnsi(ptsname(Master))
        ' The stand-in keeps the slave side open itself, so the master never sees a hang-up while
        ' the program closes and opens the port.
        Slave = NativeOpen(SlaveName, O_RDWR Or O_NOCTTY)
        ' No echo and no CR/LF changes: struct termios is 60 bytes on Linux.
        Dim Termios(63) As Byte
        tcgetattr(Slave, Termios)
        cfmakeraw(Termios)
        tcsetattr(Slave, 0, Termios)
        Me.LinkPath = linkPath
        IO.File.Delete(linkPath)
        If symlink(SlaveName, linkPath) <> 0 Then Throw New IO.IOException("Cannot link " & linkPath)
    End Sub

    ''' <summary>
    ''' Waits up to timeout milliseconds for bytes from the program; returns how many were read.
    ''' </summary>
    Public Function Read(buffer() As Byte, timeout As Integer) As Integer
        Dim Request As New PollFd With {.Fd = Master, .Events = POLLIN}
        If poll(Request, 1, timeout) <= 0 Then Return 0
        Return NativeRead(Master, buffer, New IntPtr(buffer.Length)).ToInt32()
    End Function

    Public Sub Write(bytes() As Byte)
        NativeWrite(Master, bytes, New IntPtr(bytes.Length))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(LinkPath)
        NativeClose(Slave)
        NativeClose(Master)
    End Sub
End Class

' Wraps one SerialPort that callers set up with a "baud,parity,data,stop" text and a COM number,
' then open, write text or bytes to, and read from. The Setting and Port setters only fill fields.
' Connect copies those fields onto the SerialPort, so changes made after Connect apply only at the
' next Connect. Arriving data is announced by one DataReceived event, fed by the SerialPort's own
' event or, on Mono, by a polling thread, and the handler is expected to call GetData. Reads are
' decoded by a Decoder that carries partial characters from one call to the next.
Imports System.IO.Ports

Namespace EvmeNia.MultipleCommunication.Unifier
Friend Class USerialPort
    Private WithEvents _SerialPort As New System.IO.Ports.SerialPort
    Private _Setting As String
    Private _Port As Integer
    Private _BaudRate As Integer = 9600
    Private _Parity As System.IO.Ports.Parity = Parity.None
    Private _DataBits As Integer = 8
    Private _StopBits As System.IO.Ports.StopBits = StopBits.One
    ''' <summary>
    ''' This default text matches the four field defaults above, so Setting reads back consistently
    ''' before it is ever assigned.
    ''' </summary>
    Private _ComPort_Setting As String = "9600,n,8,1"
    Private _ComPort_Port As String = "COM1"
    Private _Encoding As System.Text.Encoding = System.Text.Encoding.Default
    ' Keeps the bytes of a character split across reads until the rest arrives.
    Private _Decoder As System.Text.Decoder = _Encoding.GetDecoder()
    Public Event DataReceived(ByVal sender As Object) 'Port接收到Data可以讀取
    Public Property Setting() As String
            Get
                Return _ComPort_Setting
            End Get
            Set(ByVal value As String)
            ' The text is stored before it is checked, so after an exception Setting returns the
            ' rejected text while the fields keep their earlier values; a text without exactly
            ' four comma-separated parts is stored but changes no field.
            _ComPort_Setting = value
            If InStr(value, ",") > 0 Then
                Dim Fields() As String = Split(value, ",")
                If Fields.Length = 4 Then

                    ' Char.IsNumber receives a String here, which is narrowed to its first
                    ' character, so only that character is tested.
                    If Not Char.IsNumber(Fields(0)) Then Throw New System.ApplicationException("BaudRate錯誤!")

                    Select Case Fields(1).ToUpper
                        Case "O", "E", "M", "N"

                        Case Else
                            Throw New System.ApplicationException("Parity錯誤!")
                    End Select

                    If Not Char.IsNumber(Fields(2)) Then Throw New System.ApplicationException("DataBit錯誤!")
                    If Not Char.IsNumber(Fields(3)) Then Throw New System.ApplicationException("StopBit錯誤!")


                    ' Example: "19200,e,7,2" gives 19200 baud, Parity.Even, 7 data bits and
                    ' StopBits.Two, because the last digit is cast to the StopBits enum, whose
                    ' values 0 to 3 are None, One, Two and OnePointFive.
                    _BaudRate = Val(Fields(0))
                    Select Case Fields(1).ToUpper
                        Case "O"
                            _Parity = Parity.Odd
                        Case "E"
                            _Parity = Parity.Even
                        Case "M"
                            _Parity = Parity.Mark
                        Case "N"
                            _Parity = Parity.None

                    End Select
                    _DataBits = CInt(Fields(2))
                    _StopBits = CInt(Fields(3))

                End If
            End If

        End Set
        End Property
        Public Property Port() As Integer
            Get
                ' Drops the three-character "COM" prefix, so "COM12" reads as 12.
                Return Integer.Parse(_ComPort_Port.Substring(3))
            End Get
            Set(ByVal value As Integer)

                _ComPort_Port = "COM" & value.ToString
        End Set
    End Property
    Public ReadOnly Property State() As Integer
            Get
                If _SerialPort Is Nothing Then Return MCommunicationStates.Closed
                Return IIf(_SerialPort.IsOpen, MCommunicationStates.Connected, MCommunicationStates.Closed)
            End Get
        End Property
        Public Property Encoding() As System.Text.Encoding
            Get
                Return _Encoding
            End Get
            Set(ByVal value As System.Text.Encoding)
                _Encoding = value
                ' A fresh decoder discards any bytes of an unfinished character that the old
                ' decoder was holding.
                _Decoder = value.GetDecoder()
            End Set
        End Property
        Public ReadOnly Property GetPortNames() As String()
            Get
                Return System.IO.Ports.SerialPort.GetPortNames()
            End Get
        End Property
        Public Sub Connect()
        _SerialPort.BaudRate = _BaudRate
        _SerialPort.Parity = _Parity
        _SerialPort.DataBits = _DataBits
        _SerialPort.StopBits = _StopBits
        _SerialPort.PortName = _ComPort_Port
        _SerialPort.WriteTimeout = 500
            _SerialPort.Open()
        ' Mono's SerialPort never raises DataReceived, so there a background thread raises it
        ' while the port is open and bytes wait to be read.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            Dim Poll As New Threading.Thread(AddressOf PollReceived)
            Poll.IsBackground = True
            Poll.Start()
        End If
        End Sub
        Private Sub PollReceived()
        Try
            While _SerialPort.IsOpen
                If _SerialPort.BytesToRead > 0 Then
                    ' The event is raised on every pass while bytes wait, so the handler must
                    ' drain them with GetData or it fires again at once.
                    RaiseEvent DataReceived(Me)
                Else
                    Threading.Thread.Sleep(1)
                End If
            End While
        Catch ex As InvalidOperationException
            ' The port was closed between the check and the read.
        Catch ex As IO.IOException
            ' The device went away; the port stays open until Close.
        End Try
        End Sub
        Public Sub Close()
        _SerialPort.Close()
        End Sub
        Public Sub SendData(ByVal Data As String)
            SendData(_Encoding.GetBytes(Data))
        End Sub
        Public Sub SendData(ByVal bytes() As Byte)
            _SerialPort.Write(bytes, 0, bytes.Length)
        End Sub
        Public Sub GetData(ByRef Data As String)
            Dim CommBuffer() As Byte
            GetData(CommBuffer)
            ' GetCharCount leaves the decoder unchanged, and GetChars then keeps the trailing
            ' bytes of an incomplete character for the next call; with UTF-8, if only the first
            ' byte of a two-byte character has arrived, the array is empty and that byte waits.
            Dim Chars(_Decoder.GetCharCount(CommBuffer, 0, CommBuffer.Length) - 1) As Char
            _Decoder.GetChars(CommBuffer, 0, CommBuffer.Length, Chars, 0)
            Data = Chars
        End Sub
        Public Sub GetData(ByRef bytes() As Byte)
        ' Sizes the buffer to what is waiting right now; with nothing waiting the array is empty
        ' and Read asks for zero bytes.
        ReDim bytes(_SerialPort.BytesToRead - 1)
        _SerialPort.Read(bytes, 0, bytes.Length)
        End Sub
        Private Sub _SerialPort_DataReceived(sender As Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles _SerialPort.DataReceived
            ' Passes the wrapper rather than the SerialPort as sender; SerialPort raises this on a
            ' secondary thread, so handlers do not run on the UI thread.
            RaiseEvent DataReceived(Me)
    End Sub
End Class
End Namespace

' Stand-in for the serial card reader, a device that cannot be had here (stubs/). It answers the
' program's command frames on a pseudo-terminal as ../shared/reader-protocol.md sets out, computing
' every reply from its own state: mode, clock, log records and the card in its field.
Public Class ReaderStandIn
    Implements IDisposable

    Public Const DefaultICodeUid As String = "0A1B2C3D4E5F07E0"
    Public Const DefaultMifareSerial As String = "1A2B3C4D"
    Public Const SerialNumber As String = "RS000123"
    Public Const FirmwareVersion As String = "V2.10-STANDIN-01"

    Private ReadOnly Terminal As PseudoTerminal
    Private ReadOnly Worker As Threading.Thread
    Private Running As Boolean = True

    ' "icode", "mifare" or "none"; CardId is the ICode UID in the reader's order or the Mifare serial.
    Private ReadOnly CardKind As String
    Private ReadOnly CardId As String
    Private Mode As String = "0"
    Private Action As String = "0"
    Private NetworkId As String = "01"
    ' Parameter 01 is the auto-off time in seconds, four hex digits.
    Private ReadOnly Parameters As New Dictionary(Of String, String) From {{"01", "012C"}, {"02", "0000"}, {"03", "0000"}}
    ' The clock starts at 2000-01-01 00:00:00, as a reader's does before anyone sets it.
    Private ClockOffset As TimeSpan = New DateTime(2000, 1, 1) - DateTime.Now
    Private ReadOnly Logs As New List(Of String)
    ' The ICode tag: 28 blocks of 4 bytes (8 hex digits each), its AFI and DSFID and their locks.
    Private ReadOnly TagBlocks As String() = Enumerable.Repeat("00000000", 28).ToArray()
    Private Afi As String = "00"
    Private Dsfid As String = "00"
    Private AfiLocked As Boolean
    Private DsfidLocked As Boolean
    ' The Mifare card: 16 sectors of 4 blocks of 16 bytes (32 hex digits each); key A and key B of
    ' every sector are CardKey. The reader's key store holds a key per key type and sector.
    Private Const CardKey As String = "FFFFFFFFFFFF"
    Private ReadOnly CardBlocks As String() = Enumerable.Repeat(New String("0"c, 32), 64).ToArray()
    Private ReadOnly StoredKeys As String() = Enumerable.Repeat(CardKey, 32).ToArray()
    Private LoginKey As String = CardKey

    ''' <summary>
    ''' Card: "icode[:UID]", "mifare[:serial]" or "none". The port link is made at once.
    ''' </summary>
    Public Sub New(portPath As String, card As String)
        Dim Parts() As String = card.Split(":"c)
        CardKind = Parts(0).ToLowerInvariant()
        Select Case CardKind
            Case "icode"
                CardId = If(Parts.Length > 1, Parts(1), DefaultICodeUid)
            Case "mifare"
                CardId = If(Parts.Length > 1, Parts(1), DefaultMifareSerial)
            Case "none"
            Case Else
                Throw New ArgumentException("Unknown card: " & card)
        End Select
        Terminal = New PseudoTerminal(portPath)
        Worker = New Threading.Thread(AddressOf Serve)
        Worker.IsBackground = True
        Worker.Start()
    End Sub

    Private Sub Serve()
        Dim Buffer(1023) As Byte
        Dim Frame As New List(Of Byte)
        While Running
            Dim Count As Integer = Terminal.Read(Buffer, 50)
            For i As Integer = 0 To Count - 1
                If Buffer(i) = &H1 Then
                    Frame.Clear()
                ElseIf Buffer(i) = &HD Then
                    Dim Command As String = Text.Encoding.ASCII.GetString(Frame.ToArray())
                    Frame.Clear()
                    ' Payload, then two hex digits of 01 XOR every payload byte.
                    Dim Payload As String = Command.Substring(0, Math.Max(0, Command.Length - 2))
                    If Payload <> "" AndAlso Command.Substring(Payload.Length) = Checksum(&H1, Payload) Then
                        For Each Reply As String In Answer(Payload)
                            Send(Reply)
                        Next
                    End If
                Else
                    Frame.Add(Buffer(i))
                End If
            Next
        End While
    End Sub

    Private Shared Function Checksum(seed As Integer, payload As String) As String
        For Each c As Char In payload
            seed = seed Xor AscW(c)
        Next
        Return seed.ToString("X2")
    End Function

    Private Sub Send(payload As String)
        Terminal.Write(Text.Encoding.ASCII.GetBytes(ChrW(2) & payload & Checksum(&H2, payload) & vbCr))
    End Sub

    Private Function Clock() As String
        Return (DateTime.Now + ClockOffset).ToString("yyyyMMddHHmmss")
    End Function

    ''' <summary>
    ''' The reply payloads to one command payload, in the order they are sent.
    ''' </summary>
    Private Function Answer(payload As String) As List(Of String)
        Dim Replies As New List(Of String)
        Dim Letter As String = payload.Substring(0, 1)
        Dim Args As String = payload.Substring(1)
        Select Case Letter
            Case "A"
                If Args.Length = 1 AndAlso "01234".Contains(Args) Then Mode = Args
                Replies.Add("A" & Mode)
                ' The card arrives once each time mode 1 or 2 is set.
                If Args.Length = 1 AndAlso (Mode = "1" OrElse Mode = "2") AndAlso CardId IsNot Nothing Then
                    Replies.Add(CardId)
                    Logs.Add(Clock() & CardId)
                End If
            Case "B"
                If Args <> "" Then Action = Args
                Replies.Add("B" & Action)
            Case "C"
                If CardId Is Nothing Then
                    Replies.Add("C00")
                Else
                    Replies.Add(If(CardKind = "icode", "C01", "C") & CardId)
                    Logs.Add(Clock() & CardId)
                End If
            Case "D" To "O"
                Dim Reply As String = If(CardKind = "mifare", AnswerMifare(Letter, Args), AnswerICode(Letter, Args))
                If Reply IsNot Nothing Then Replies.Add(Reply)
            Case "R"
                Dim Number As String = Left(Args, 2)
                If Parameters.ContainsKey(Number) Then
                    If Args.Length > 2 Then Parameters(Number) = Args.Substring(2)
                    Replies.Add("R" & Number & Parameters(Number))
                End If
            Case "S"
                Replies.Add("S" & SerialNumber)
            Case "T"
                If Args <> "" Then NetworkId = Args
                Replies.Add("T" & NetworkId)
            Case "V"
                Replies.Add("V" & FirmwareVersion)
            Case "W"
                Dim SetTo As DateTime
                If DateTime.TryParseExact(Args, "yyyyMMddHHmmss", Nothing, Globalization.DateTimeStyles.None, SetTo) Then
                    ClockOffset = SetTo - DateTime.Now
                End If
                Replies.Add("W" & Clock())
            Case "X"
                If Args = "" Then
                    Replies.Add("X" & Logs.Count.ToString("D6"))
                Else
                    Dim No As Integer = CInt(Val(Args))
                    Dim Record As String = ""
                    If No >= 1 AndAlso No <= Logs.Count Then Record = Logs(No - 1)
                    Replies.Add("X" & No.ToString("D6") & Logs.Count.ToString("D6") & Record)
                End If
            Case "Y"
                If Args = "5A" Then Logs.Clear()
                Replies.Add(If(Args = "5A", "Y00", "Y01"))
        End Select
        Return Replies
    End Function

    Private Shared Function IsHex(text As String) As Boolean
        Return text <> "" AndAlso text.All(AddressOf Uri.IsHexDigit)
    End Function

    ''' <summary>
    ''' The ICode reader's tag commands G to L; every one but G names the tag by its UID in the
    ''' reader's order, and another UID, or no tag, gets the failure reply.
    ''' </summary>
    Private Function AnswerICode(letter As String, args As String) As String
        If Not "GHIJKL".Contains(letter) Then Return Nothing
        If CardKind <> "icode" OrElse (letter <> "G" AndAlso Not args.StartsWith(CardId)) Then Return letter & "10"
        Dim Rest As String = If(letter = "G", "", args.Substring(CardId.Length))
        Select Case letter
            Case "G"
                Return "G00" & Afi & Dsfid & CardId
            Case "H", "I"
                ' First block and number of blocks less one, two hex digits each.
                If Rest.Length < 4 OrElse Not IsHex(Rest.Substring(0, 4)) Then Return letter & "10"
                Dim First As Integer = Convert.ToInt32(Rest.Substring(0, 2), 16)
                Dim Count As Integer = Convert.ToInt32(Rest.Substring(2, 2), 16) + 1
                If First + Count > TagBlocks.Length Then Return letter & "10"
                If letter = "H" Then Return "H0000" & String.Concat(TagBlocks.Skip(First).Take(Count))
                Dim Data As String = Rest.Substring(4)
                If Data.Length <> Count * 8 OrElse Not IsHex(Data) Then Return "I10"
                For i As Integer = 0 To Count - 1
                    TagBlocks(First + i) = Data.Substring(i * 8, 8).ToUpperInvariant()
                Next
                Return "I00"
            Case "J"
                Return "J00" & Afi & Dsfid & CardId & "03" & "1B"
            Case "K"
                Return "K" & WriteOrLock(Afi, AfiLocked, Rest)
            Case Else
                Return "L" & WriteOrLock(Dsfid, DsfidLocked, Rest)
        End Select
    End Function

    ' K and L: with a value it writes the AFI or DSFID, without one it locks it; once locked, both
    ' fail. Returns the status.
    Private Shared Function WriteOrLock(ByRef value As String, ByRef locked As Boolean, rest As String) As String
        If locked OrElse (rest <> "" AndAlso (rest.Length <> 2 OrElse Not IsHex(rest))) Then Return "10"
        If rest = "" Then locked = True Else value = rest
        Return "00"
    End Function

    Private Shared Function KeyType(text As String) As Integer
        Return Array.IndexOf({"60", "61"}, text)
    End Function

    ''' <summary>
    ''' The Mifare reader's card commands D to O. Key type "60" is key A, "61" key B; H to O carry
    ''' the key after the type, or use the login key when it is left out.
    ''' </summary>
    Private Function AnswerMifare(letter As String, args As String) As String
        Dim Fail As String = letter & "10"
        Dim Type As Integer = KeyType(Left(args, 2))
        Select Case letter
            Case "D"
                ' Type, key, sector, the key again.
                If Type < 0 OrElse args.Length <> 28 OrElse Not IsHex(args) OrElse args.Substring(2, 12) <> args.Substring(16) Then Return Fail
                Dim Sector As Integer = Convert.ToInt32(args.Substring(14, 2), 16)
                If Sector > 15 Then Return Fail
                StoredKeys(Type * 16 + Sector) = args.Substring(2, 12).ToUpperInvariant()
                Return "D00"
            Case "E"
                If Type < 0 OrElse args.Length <> 4 OrElse Not IsHex(args) Then Return Fail
                Dim Sector As Integer = Convert.ToInt32(args.Substring(2), 16)
                If Sector > 15 Then Return Fail
                LoginKey = StoredKeys(Type * 16 + Sector)
                Return "E00"
            Case "F"
                If args.Length <> 12 OrElse Not IsHex(args) Then Return Fail
                LoginKey = args.ToUpperInvariant()
                Return "F00"
            Case "G"
                Return "G00" & CardId
        End Select
        ' The length of each command's own fields after the type and the key.
        Dim Index As Integer = "HIJKLMNO".IndexOf(letter)
        Dim Tail As Integer = {2, 34, 2, 10, 10, 10, 2, 4}(Index)
        If Type < 0 OrElse (args.Length <> Tail + 2 AndAlso args.Length <> Tail + 14) OrElse Not IsHex(args) Then Return Fail
        Dim Key As String = If(args.Length = Tail + 14, args.Substring(2, 12).ToUpperInvariant(), LoginKey)
        Dim Fields As String = args.Substring(args.Length - Tail).ToUpperInvariant()
        ' An absolute block number, or the first sector for N and O.
        Dim First As Integer = Convert.ToInt32(Fields.Substring(0, 2), 16)
        Dim Count As Integer = If(letter = "O", Convert.ToInt32(Fields.Substring(2, 2), 16), 1)
        If Key <> CardKey OrElse First + Count > If(letter >= "N", 16, 64) OrElse Count < 1 Then Return Fail
        Select Case letter
            Case "H"
                Return "H00" & CardBlocks(First)
            Case "I"
                CardBlocks(First) = Fields.Substring(2)
                Return "I00"
            Case "J"
                Return "J00" & CardBlocks(First).Substring(0, 8)
            Case "N", "O"
                Return letter & "00" & String.Concat(CardBlocks.Skip(First * 4).Take(Count * 4))
        End Select
        ' K writes the value (the block's first 4 bytes), L adds to it and M takes from it.
        Dim Value As Long = Convert.ToInt64(Fields.Substring(2), 16)
        Dim Old As Long = Convert.ToInt64(CardBlocks(First).Substring(0, 8), 16)
        If letter = "L" Then Value = Old + Value
        If letter = "M" Then Value = Old - Value
        Dim Text As String = (Value And &HFFFFFFFFL).ToString("X8")
        CardBlocks(First) = Text & CardBlocks(First).Substring(8)
        Return letter & "00" & Text
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Running = False
        Worker.Join()
        Terminal.Dispose()
    End Sub
End Class

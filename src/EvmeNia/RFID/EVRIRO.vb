' Drives a card reader over a serial link: public command methods take hex command strings from
' EVRIRO0200Module, turn them into bytes and write them to a USerialPort, and every result comes
' back through ReadDataEvent. Incoming bytes pass from the port's DataReceived handler into
' GetPacket, which cuts them into packets ending in a carriage return, even when a packet spans
' several reads, and queues them. A background thread started by Connect takes each packet off the
' queue and turns it into text, and CheckData dispatches it on its first letter, its length and a
' two-character status. SelectModule decides whether the letters D to O are read as ICode or
' Mifare replies, and it is read when each reply is decoded. Connect must succeed before commands
' do anything, and Close stops the worker and drops the queue.
Imports EvmeNia.MultipleCommunication.Unifier

Namespace EvmeNia.RFID
''' <summary>
''' Driver for the serial card reader. Commands go out as hex strings built by EVRIRO0200Module.
''' Replies are split into packets as they arrive, decoded on a worker thread, and reported through
''' ReadDataEvent.
''' </summary>
Public Class EVRIRO

    ''' <summary>
    ''' Datetime is the local time stamp built by SendEvent, and MsgData is either decoded reply
    ''' text or a word such as "Success", "Fail" or "No Card". Decoded replies are raised on the
    ''' worker thread that runs CheckPackeData, while Connect, Close and send errors raise it on the
    ''' calling thread, so a handler that touches UI controls has to marshal the call itself.
    ''' </summary>
    Public Event ReadDataEvent(ByVal Datetime As String, ByVal MsgState As ReadDataMsgEnum, ByVal MsgData As String)

    ''' <summary>
    ''' Nothing while no port is open. Assigning it hooks _uSP_DataReceived through WithEvents, and
    ''' only Connect and Close ever assign it.
    ''' </summary>
    Private WithEvents _uSP As USerialPort

    ''' <summary>
    ''' Copied into the USerialPort only inside Connect, so a change made while connected takes
    ''' effect only after Close and a new Connect. Port below works the same way.
    ''' </summary>
    Private _Setting As String
    Public Property Setting() As String
        Get
            Return _Setting
        End Get
        Set(ByVal value As String)
            _Setting = value
        End Set
    End Property

    Private _Port As Integer
    Public Property Port() As Integer
        Get
            Return _Port
        End Get
        Set(ByVal value As Integer)
            _Port = value
        End Set
    End Property

    ''' <summary>
    ''' Kinds of message carried by ReadDataEvent. Connect carries both "Connected" and
    ''' "Disconnected", Error carries an exception message, and LoseCommand carries a reply that
    ''' matched no known shape.
    ''' </summary>
    Public Enum ReadDataMsgEnum
        Connect
        AutoSendMode
        SetActionType
        ReadData
        ReaderParameter
        SerialNumberSN
        NetworkID
        FirmwareVersion
        DataTime
        GetLogNumber
        GetLogData
        DeleteLog
        IC_Inventory
        IC_ReadBlock
        IC_WrtieBlock
        IC_ReadTagInformation
        IC_TagID
        IC_WriteLockAFI
        IC_WriteLockDSFID
        M1_TagID
        M1_ReadcardSNR
        M1_WriteKeyToEEPROM
        M1_LoadkeyFromInternal
        M1_LoadkeyWithUserDefine
        M1_LoadLogin
        M1_ReadCardData
        M1_WriteCardData
        M1_ReadBlockValue
        M1_WrieBlockValue
        M1_Increment
        M1_Decrement
        M1_ReadCardPageData
        M1_ReadCardMulitPageData
        [Error]
        LoseCommand
    End Enum

    ''' <summary>
    ''' Chooses how CheckData reads replies that start with D to O, where the same letter means one
    ''' thing for ICode cards and another for Mifare cards.
    ''' </summary>
    Enum SelectModule_enum
        ICode
        Mifare
    End Enum

    ''' <summary>
    ''' 0 while waiting for the first byte of a packet and 1 while collecting the rest. It is kept
    ''' between reads, so a packet may span several DataReceived calls.
    ''' </summary>
    Private _GetPacketType As Integer
    ''' <summary>
    ''' Queue of complete packets as Byte arrays, created by Connect and set to Nothing by Close.
    ''' CheckPackeData compares its own reference against this field to know when to stop.
    ''' </summary>
    Private _GetPacketBuff As ArrayList
    ''' <summary>
    ''' Bytes of the packet being collected, stored as boxed Byte values and replaced at the start
    ''' of each packet, so an array already queued is never touched again.
    ''' </summary>
    Private _GetPacketTmpBuff As ArrayList
    Private _CheckPacke_Th As System.Threading.Thread
    ''' <summary>
    ''' Run flag for the worker loop: Connect sets it and Close clears it.
    ''' </summary>
    Private _CheckPacke_Th_Flag As Boolean

    ''' <summary>
    ''' The worker reads this each time it decodes a reply, without locking. A change therefore
    ''' applies to every reply decoded after it, including replies to commands sent before the
    ''' change.
    ''' </summary>
    Private _SelectModule As SelectModule_enum = SelectModule_enum.ICode
    Public Property SelectModule() As SelectModule_enum
        Get
            Return _SelectModule
        End Get
        Set(value As SelectModule_enum)
            _SelectModule = value
        End Set
    End Property

    ''' <summary>
    ''' Each value is the ASCII code of the mode character. AutoSendMode sends Chr(value), and
    ''' CheckData maps an "A" reply back with Asc, so A3_KeyboardMode is &amp;H33, sent and answered
    ''' as "3". Members without a value continue by one from the member before.
    ''' </summary>
    Public Enum AutoSendTagSNRModeState            '自動讀卡方式
        A0_OffAutoSend = &H30
        A1_ProtocolMode
        A2_IDmode
        A3_KeyboardMode
        A4_OffAutoReadCard
    End Enum

    ''' <summary>
    ''' Values are ASCII codes of the action character, sent with Chr and decoded with Asc as for
    ''' AutoSendTagSNRModeState. m00 to m09 run from &amp;H30 to &amp;H39, that is "0" to "9". m10
    ''' and m11 are "A" and "B", m12 and m13 are "M" and "N", and the later members set their own
    ''' codes, none repeating another member's.
    ''' </summary>
    Public Enum SetActionTypeState
        m00_Normal = &H30
        m01_Beep_GreenLED_03Sec
        m02_Beep_YellowLED_03Sec
        m03_Beep_GreenLED_1Sec
        m04_Beep_YellowLED_1Sec
        m05_ErrorMessage
        m06_GreenLED_On
        m07_YellowLED_On
        m08_Beep_On
        m09_GreenLED_On_YellowLED_On

        m10_StopReader = &H41         '停止讀卡機作業(避免同時讀卡使RS232資料亂了)
        m11_ResumeReader              '恢復讀卡機作業

        m12_SelectExternal_Antenna_U5 = &H4D '選擇外接接頭天線 'U5
        m13_SelectBuilt_In_Antenna_U5 '選擇內接接頭天線 'U5

        'Bluetoth
        m14_RF_Power_OffOn = &H50
        m15_RF_Power_Off_BT = &H43
        m16_RF_Power_On_BT = &H44
        m17_Bluetooth_Off_BT = &H49
        m18_Bluetoonth_On_BT = &H4A
        m19_Power_Off_BT = &H4B
        m20_Power_Off_BT = &H52
    End Enum

    ''' <summary>
    ''' A read that throws shows a message box, and that chunk of bytes is lost. GetPacket's state
    ''' is left as it was, so a packet in progress continues with the next chunk that arrives.
    ''' </summary>
    Private Sub _uSP_DataReceived(ByVal sender As Object) Handles _uSP.DataReceived
        Dim Data() As Byte
        Try
            _uSP.GetData(Data)
        Catch ex As Exception
            MsgBox(ex.Message)
            Exit Sub
        End Try
        GetPacket(Data)
    End Sub

    ''' <summary>
    ''' Setting and Port must be assigned before Connect, which copies them into the port.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Does nothing when a port is already open. A connect that returns without throwing but leaves
    ''' State false drops the port and raises no event. One that throws raises an Error event with
    ''' the exception message.
    ''' </summary>
    Public Sub Connect()
        If _uSP Is Nothing Then
            _uSP = New USerialPort
            With _uSP
                .Setting = _Setting
                .Port = _Port
                Try
                    .Connect()
                    If .State Then
                        ' The packet queue and worker thread exist only after a successful
                        ' connect. Until then SendToReader ignores every call.
                        ' The serial thread adds to the queue while the worker takes from it.
                        _GetPacketBuff = ArrayList.Synchronized(New ArrayList)
                        ' CheckPackeData reads _GetPacketBuff when it begins running and serves
                        ' only that queue.
                        _CheckPacke_Th = New Threading.Thread(AddressOf CheckPackeData)
                        ' A background worker does not keep the process alive without Close.
                        _CheckPacke_Th.IsBackground = True
                        _CheckPacke_Th_Flag = True
                        _CheckPacke_Th.Start()
                        SendEvent(ReadDataMsgEnum.Connect, "Connected")
                    Else
                        _uSP = Nothing
                    End If
                Catch ex As Exception
                    _uSP = Nothing
                    SendEvent(ReadDataMsgEnum.Error, ex.Message)
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no port is open. Replies that are queued but not yet decoded are dropped
    ''' along with the queue.
    ''' </summary>
    Public Sub Close()
        If _uSP IsNot Nothing Then
            _uSP.Close()
            ' Clearing the flag, or dropping the queue, ends the worker loop at its next check, even
            ' when a Connect follows at once. The thread is not joined.
            _CheckPacke_Th_Flag = False
            _uSP = Nothing
            _GetPacketBuff = Nothing
            SendEvent(ReadDataMsgEnum.Connect, "Disconnected")
        End If
    End Sub

    ''' <summary>
    ''' Sends mode A3_KeyboardMode as the character "3". An "A3" reply is reported as AutoSendMode
    ''' "KeyboardMode".
    ''' </summary>
    Public Sub AutoReadCard()
        AutoSendMode(AutoSendTagSNRModeState.A3_KeyboardMode)
    End Sub

    ''' <summary>
    ''' Sends mode A0_OffAutoSend as the character "0".
    ''' </summary>
    Public Sub StopReadCard()
        AutoSendMode(AutoSendTagSNRModeState.A0_OffAutoSend)
    End Sub

    ''' <summary>
    ''' In state 0 any byte, even a CR or &amp;H2, opens a new packet and is kept as its first byte.
    ''' In state 1 a CR closes the packet, which is copied to a Byte array and queued with the CR as
    ''' its last byte. An &amp;H2 in state 1 discards the partial packet and the &amp;H2 itself, so
    ''' the next byte opens a fresh packet. For example, "S", "1", "2", CR queues a 4-byte packet,
    ''' while "X", "9", &amp;H2, "V", CR queues only "V" and CR.
    ''' </summary>
    Private Sub GetPacket(ByVal buff() As Byte)
        For Each Val As Byte In buff
            Select Case _GetPacketType
                Case 0
                    _GetPacketTmpBuff = New ArrayList
                    _GetPacketTmpBuff.Add(Val)
                    _GetPacketType = 1
                Case 1
                    If Val = &HD Then
                        _GetPacketTmpBuff.Add(Val)
                        ' VB array bounds are upper indexes, so Count - 1 sizes the array to
                        ' exactly Count bytes.
                        Dim Data(_GetPacketTmpBuff.Count - 1) As Byte
                        _GetPacketTmpBuff.CopyTo(Data)
                        _GetPacketBuff.Add(Data)
                        _GetPacketType = 0
                    ElseIf Val = &H2 Then
                        _GetPacketType = 0
                    Else
                        _GetPacketTmpBuff.Add(Val)
                    End If

            End Select
        Next Val
    End Sub

    Private Sub CheckPackeData()
        Dim StTmp As String
        Dim BuffTmp() As Byte
        Dim PacketBuff As ArrayList = _GetPacketBuff

        ' Runs on its own thread and takes queued packets oldest first, so every reply is decoded
        ' and reported here. It serves the queue of the Connect that started it, until Close.
        While _CheckPacke_Th_Flag = True AndAlso PacketBuff Is _GetPacketBuff
            If PacketBuff.Count > 0 Then
                ' Reading index 0 and removing it are two separate calls. This is sound here
                ' because each queue has one worker, and that worker is the only code that removes
                ' from it.
                BuffTmp = PacketBuff(0)
                PacketBuff.RemoveAt(0)
                ' A packet starting with &H2 loses that byte and its last three bytes, the CR
                ' included. A 10-byte packet yields the 6 characters at indexes 1 to 6. Any other
                ' packet loses only the trailing CR. Encoding.Default is the system ANSI code
                ' page, so bytes above &H7F decode according to the machine's regional settings.
                ' A packet that leaves no text, such as a truncated &H2 packet, is dropped.
                If BuffTmp(0) = &H2 Then
                    StTmp = New String(System.Text.Encoding.Default.GetChars(BuffTmp, 1, Math.Max(BuffTmp.Length - 4, 0)))
                Else
                    StTmp = New String(System.Text.Encoding.Default.GetChars(BuffTmp, 0, BuffTmp.Length - 1))
                End If
                If StTmp <> "" Then CheckData(StTmp)
            Else
                ' An empty queue is polled every millisecond rather than waited on, so each pass
                ' also rechecks the flag and the queue reference.
                System.Threading.Thread.Sleep(1)
            End If
        End While
    End Sub

    Private Sub SendEvent(ByVal msgState As ReadDataMsgEnum, ByVal MsgData As String)
        Dim Now As String
        ' The stamp has the form yyyy/MM/dd HH:mm:ss on a 24-hour clock. In .NET date formatting,
        ' "/" and ":" become the current culture's date and time separators.
        Now = Format(DateAndTime.Now, "yyyy/MM/dd") & Format(DateAndTime.Now, " HH:mm:ss")
        RaiseEvent ReadDataEvent(Now, msgState, MsgData)
    End Sub

    ''' <summary>
    ''' Dispatches one decoded reply on its first character, the command letter. SendDataTmp is
    ''' everything after that letter and may be empty. Within most letters, the first two characters
    ''' of SendDataTmp are a status: "00" means success, "10" means failure, and the rest is data. A
    ''' status outside the cases raises nothing unless the branch hands the text to CheckTagID. Mid
    ''' is used where the text may be shorter than two characters, because it returns what is there
    ''' instead of throwing.
    ''' </summary>
    Private Sub CheckData(ByVal strtmp As String)
        Dim TagIDState As String
        Dim FirststTmp As String = strtmp.Substring(0, 1)
        Dim SendDataTmp As String = strtmp.Substring(1)
        Dim AutoSendTagSNRMode As AutoSendTagSNRModeState
        Dim SetActionType As SetActionTypeState
        Select Case FirststTmp
            Case "A" '自動傳送模式
                If SendDataTmp.Length = 1 AndAlso [Enum].IsDefined(GetType(AutoSendTagSNRModeState), Asc(SendDataTmp)) Then
                    ' Asc of the one-character reply is the enum value. Substring(3) drops the
                    ' "A0_" style prefix, so a reply of "3" is reported as "KeyboardMode". A
                    ' character that is no mode raises no event.
                    AutoSendTagSNRMode = Asc(SendDataTmp)
                    SendEvent(ReadDataMsgEnum.AutoSendMode, AutoSendTagSNRMode.ToString().Substring(3))
                End If
            Case "B" '設定動作模式
                ' As with "A", the reply must be one character defined in SetActionTypeState. For
                ' example, "BA" gives Asc("A") = &H41, which is m10_StopReader, reported as
                ' "StopReader".
                If SendDataTmp.Length = 1 AndAlso [Enum].IsDefined(GetType(SetActionTypeState), Asc(SendDataTmp)) Then
                    SetActionType = Asc(SendDataTmp)
                    ' Substring(4) drops the four-character "m01_" style prefix, so a reply of "1"
                    ' is reported as "Beep_GreenLED_03Sec".
                    SendEvent(ReadDataMsgEnum.SetActionType, SetActionType.ToString.Substring(4))
                End If
            Case "C" '讀卡資料命令
                ' Read-card replies are told apart by the length after "C". Length 2 is a bare
                ' status. Lengths 4 and 18 carry 2 or 16 data characters after a "01" status, and
                ' those characters alone are reported. Any other length goes to CheckTagID, so "C"
                ' followed by 8 characters is reported as M1_TagID.
                Select Case SendDataTmp.Length
                    Case 2 '沒卡片、沒輸入完或按下按扭
                        TagIDState = Mid(SendDataTmp, 1, 2)

                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.ReadData, "No Card")
                            Case "10"
                                SendEvent(ReadDataMsgEnum.ReadData, "Key Press")
                            Case "01"
                                SendEvent(ReadDataMsgEnum.ReadData, "Same Tag")
                        End Select
                    Case 4 '沒卡片、沒輸入完或按下按扭
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.ReadData, "No Card")
                            Case "10"
                                SendEvent(ReadDataMsgEnum.ReadData, "Key press")
                            Case "01"
                                SendEvent(ReadDataMsgEnum.ReadData, SendDataTmp.Substring(2))
                        End Select
                    Case 18 '有SerialData
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.ReadData, "No Card")
                            Case "10"
                                SendEvent(ReadDataMsgEnum.ReadData, "Key press")
                            Case "01"
                                SendEvent(ReadDataMsgEnum.ReadData, SendDataTmp.Substring(2))
                        End Select

                    Case Else
                        CheckTagID(SendDataTmp)
                End Select
            Case "D"
                ' Only Mifare mode decodes "D", and an ICode-mode reply is dropped without an
                ' event. The same holds for "E", "F", "N" and "O".
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                    Case SelectModule_enum.Mifare
                        If SendDataTmp.Length >= 2 Then
                            TagIDState = SendDataTmp.Substring(0, 2)
                            Select Case TagIDState
                                Case "00"
                                    SendEvent(ReadDataMsgEnum.M1_WriteKeyToEEPROM, "Success")
                                Case "10"
                                    SendEvent(ReadDataMsgEnum.M1_WriteKeyToEEPROM, "Fail")
                            End Select
                        End If
                End Select
            Case "E"
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                    Case SelectModule_enum.Mifare
                        If SendDataTmp.Length >= 2 Then
                            TagIDState = SendDataTmp.Substring(0, 2)
                            Select Case TagIDState
                                Case "00"
                                    SendEvent(ReadDataMsgEnum.M1_LoadkeyFromInternal, "Success")
                                Case "10"
                                    SendEvent(ReadDataMsgEnum.M1_LoadkeyFromInternal, "Fail")
                            End Select
                        End If
                End Select
            Case "F"
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                    Case SelectModule_enum.Mifare
                        If SendDataTmp.Length >= 2 Then
                            TagIDState = SendDataTmp.Substring(0, 2)
                            Select Case TagIDState
                                Case "00"
                                    SendEvent(ReadDataMsgEnum.M1_LoadkeyWithUserDefine, "Success")
                                Case "10"
                                    SendEvent(ReadDataMsgEnum.M1_LoadkeyWithUserDefine, "Fail")
                            End Select
                        End If
                End Select
            Case "G"
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                        Dim TagID As String
                        Dim DSFID As String
                        Dim AFI As String
                        ' A success payload is the status, then 2, 2 and 16 characters, reported
                        ' as "AFI;DSFID;TagID". Status "01", and a shorter success, report nothing.
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                If SendDataTmp.Length < 22 Then Exit Select
                                AFI = SendDataTmp.Substring(2, 2)
                                DSFID = SendDataTmp.Substring(4, 2)
                                TagID = SendDataTmp.Substring(6, 16)
                                SendEvent(ReadDataMsgEnum.IC_Inventory, AFI & ";" & DSFID & ";" & TagID)
                            Case "01"

                            Case "10"
                                SendEvent(ReadDataMsgEnum.IC_Inventory, "Fail")
                        End Select
                    Case SelectModule_enum.Mifare
                        ' On status "00", every character after the status is reported as the card
                        ' number, whatever its length. Status "01" raises nothing.
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                Dim SNR As String = SendDataTmp.Substring(2)
                                SendEvent(ReadDataMsgEnum.M1_ReadcardSNR, SNR)
                            Case "01"

                            Case "10"
                                SendEvent(ReadDataMsgEnum.M1_ReadcardSNR, "Fail")
                        End Select
                End Select
            Case "H"
                Select Case _SelectModule
                    ' In both modes, status "00" reports the rest of the reply as block data, as
                    ' IC_ReadBlock for ICode or M1_ReadCardData for Mifare.
                    Case SelectModule_enum.ICode
                        If SendDataTmp.Length < 2 Then Exit Select
                        TagIDState = SendDataTmp.Substring(0, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.IC_ReadBlock, SendDataTmp.Substring(2))
                            Case "10"
                                SendEvent(ReadDataMsgEnum.IC_ReadBlock, "Fail")
                        End Select
                    Case SelectModule_enum.Mifare
                        If SendDataTmp.Length >= 2 Then
                            TagIDState = SendDataTmp.Substring(0, 2)
                            Select Case TagIDState
                                Case "00"
                                    SendEvent(ReadDataMsgEnum.M1_ReadCardData, SendDataTmp.Substring(2))
                                Case "10"
                                    SendEvent(ReadDataMsgEnum.M1_ReadCardData, "Fail")
                            End Select
                        End If
                End Select
            Case "I"
                ' A reply with fewer than two characters after "I" raises nothing in either mode.
                If SendDataTmp.Length >= 2 Then
                    TagIDState = Mid(SendDataTmp, 1, 2)
                    Select Case _SelectModule
                        Case SelectModule_enum.ICode

                            ' ICode write replies are judged by length. Up to 12 characters is a
                            ' status reply. A longer one is reported whole, command letter
                            ' included, as LoseCommand.
                            Select Case SendDataTmp.Length
                                Case Is <= 12 '成功寫入資料
                                    TagIDState = Mid(SendDataTmp, 1, 2)
                                    Select Case TagIDState
                                        Case "00"
                                            SendEvent(ReadDataMsgEnum.IC_WrtieBlock, "Success")
                                        Case "10"
                                            SendEvent(ReadDataMsgEnum.IC_WrtieBlock, "Fail")
                                    End Select
                                Case Is > 12 '掉Command
                                    SendEvent(ReadDataMsgEnum.LoseCommand, strtmp)
                            End Select
                        ' Mifare reports the text after a "00" status as the write result.
                        Case SelectModule_enum.Mifare
                            Select Case TagIDState
                                Case "00"
                                    SendEvent(ReadDataMsgEnum.M1_WriteCardData, SendDataTmp.Substring(2))
                                Case "10"
                                    SendEvent(ReadDataMsgEnum.M1_WriteCardData, "Fail")
                            End Select
                    End Select
                End If
            Case "J"
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                        If SendDataTmp.Length < 2 Then Exit Select
                        TagIDState = SendDataTmp.Substring(0, 2)

                        Select Case TagIDState
                            Case "00"
                                Dim TagID As String
                                Dim DSFID As String
                                Dim AFI As String
                                Dim Bytes As String
                                Dim Block As String

                                ' Fields are cut at offsets 2, 4, 6 (16 characters), 22 and 24 and
                                ' joined with ";" in that order, so a success payload needs at
                                ' least 26 characters; a shorter one reports nothing.
                                If SendDataTmp.Length < 26 Then Exit Select
                                AFI = SendDataTmp.Substring(2, 2)
                                DSFID = SendDataTmp.Substring(4, 2)
                                TagID = SendDataTmp.Substring(6, 16)
                                Bytes = SendDataTmp.Substring(22, 2)
                                Block = SendDataTmp.Substring(24, 2)
                                SendEvent(ReadDataMsgEnum.IC_ReadTagInformation, AFI & ";" & DSFID & ";" & TagID & ";" & Bytes & ";" & Block)
                            Case "10"
                                SendEvent(ReadDataMsgEnum.IC_ReadTagInformation, "Fail")
                        End Select
                    Case SelectModule_enum.Mifare
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.M1_ReadBlockValue, SendDataTmp.Substring(2))
                            Case "10"
                                SendEvent(ReadDataMsgEnum.M1_ReadBlockValue, "Fail")
                            ' In Mifare mode any other status, or a payload under two characters, is
                            ' tried as a bare tag ID.
                            Case Else
                                CheckTagID(SendDataTmp)
                        End Select
                    Case Else
                        CheckTagID(SendDataTmp)
                End Select
            Case "K"
                ' ICode reads "K" as the AFI lock result and Mifare as the block-value write. As
                ' with "J" and "L", a Mifare reply with any other status is tried as a bare tag
                ' ID.
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                        If SendDataTmp.Length < 2 Then Exit Select
                        TagIDState = SendDataTmp.Substring(0, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.IC_WriteLockAFI, "Success")
                            Case "10"
                                SendEvent(ReadDataMsgEnum.IC_WriteLockAFI, "Fail")
                        End Select
                    Case SelectModule_enum.Mifare
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.M1_WrieBlockValue, SendDataTmp.Substring(2))
                            Case "10"
                                SendEvent(ReadDataMsgEnum.M1_WrieBlockValue, "Fail")
                            Case Else
                                CheckTagID(SendDataTmp)
                        End Select
                    Case Else
                        CheckTagID(SendDataTmp)

                End Select
            Case "L"
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                        If SendDataTmp.Length < 2 Then Exit Select
                        TagIDState = SendDataTmp.Substring(0, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.IC_WriteLockDSFID, "Success")
                            Case "10"
                                SendEvent(ReadDataMsgEnum.IC_WriteLockDSFID, "Fail")
                        End Select
                    Case SelectModule_enum.Mifare
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.M1_Increment, SendDataTmp.Substring(2))
                            Case "10"
                                SendEvent(ReadDataMsgEnum.M1_Increment, "Fail")
                            Case Else
                                CheckTagID(SendDataTmp)
                        End Select
                    Case Else
                        CheckTagID(SendDataTmp)
                End Select
            Case "M"
                ' Only Mifare has an "M" reply. In ICode mode the whole text after "M" goes to
                ' CheckTagID, so 16 characters starting with "E0" come out as IC_TagID.
                Select Case _SelectModule
                    Case SelectModule_enum.Mifare
                        TagIDState = Mid(SendDataTmp, 1, 2)
                        Select Case TagIDState
                            Case "00"
                                SendEvent(ReadDataMsgEnum.M1_Decrement, SendDataTmp.Substring(2))
                            Case "10"
                                SendEvent(ReadDataMsgEnum.M1_Decrement, "Fail")
                            Case Else
                                CheckTagID(SendDataTmp)
                        End Select
                    Case Else
                        CheckTagID(SendDataTmp)
                End Select

            Case "N"
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                    Case SelectModule_enum.Mifare
                        If SendDataTmp.Length >= 2 Then
                            TagIDState = SendDataTmp.Substring(0, 2)

                            Select Case TagIDState
                                Case "00"
                                    SendEvent(ReadDataMsgEnum.M1_ReadCardPageData, SendDataTmp.Substring(2))
                                Case "10"
                                    SendEvent(ReadDataMsgEnum.M1_ReadCardPageData, "Fail")
                            End Select
                        End If
                End Select

            Case "O"
                Select Case _SelectModule
                    Case SelectModule_enum.ICode
                    Case SelectModule_enum.Mifare
                        If SendDataTmp.Length >= 2 Then
                            TagIDState = SendDataTmp.Substring(0, 2)

                            Select Case TagIDState
                                Case "00"
                                    SendEvent(ReadDataMsgEnum.M1_ReadCardMulitPageData, SendDataTmp.Substring(2))
                                Case "10"
                                    SendEvent(ReadDataMsgEnum.M1_ReadCardMulitPageData, "Fail")
                            End Select
                        End If
                End Select
            Case "R"
                ' Statuses "01", "02" and "03" all report only the text after the status, so the
                ' event alone does not show which parameter answered. The caller has to track
                ' which request it sent.
                If SendDataTmp.Length >= 2 Then
                    Dim Value As String
                    TagIDState = SendDataTmp.Substring(0, 2)
                    Select Case TagIDState
                        Case "01"
                            Value = SendDataTmp.Substring(2)
                            SendEvent(ReadDataMsgEnum.ReaderParameter, Value)
                        Case "02"
                            Value = SendDataTmp.Substring(2)
                            SendEvent(ReadDataMsgEnum.ReaderParameter, Value)
                        Case "03"
                            Value = SendDataTmp.Substring(2)
                            SendEvent(ReadDataMsgEnum.ReaderParameter, Value)
                    End Select
                End If
            ' "W" and "T" pass the whole text after the letter through unchecked, even when it is
            ' empty.
            Case "W"
                SendEvent(ReadDataMsgEnum.DataTime, SendDataTmp)
            Case "T"
                SendEvent(ReadDataMsgEnum.NetworkID, SendDataTmp)
            Case "X"
                Dim LogNo As String
                Dim LogNum As String
                Dim LogDateTime As String
                Dim TagID As String
                ' Log replies are told apart by length. Lengths 34, 42 and 50 share one layout: log
                ' number (6), count (6), date and time (14), then the rest as the tag ID, so the ID
                ' is 8, 16 or 24 characters. Length 12 is passed on with a "NoData" prefix. Other
                ' lengths raise no event.
                Select Case SendDataTmp.Length
                    Case 6
                        SendEvent(ReadDataMsgEnum.GetLogNumber, SendDataTmp)
                    Case 12
                        SendEvent(ReadDataMsgEnum.GetLogData, "NoData" & SendDataTmp)
                    Case 34
                        LogNo = SendDataTmp.Substring(0, 6)
                        LogNum = SendDataTmp.Substring(6, 6)
                        LogDateTime = SendDataTmp.Substring(12, 14)
                        TagID = SendDataTmp.Substring(26)
                        SendEvent(ReadDataMsgEnum.GetLogData, LogNo & ";" & LogNum & ";" & LogDateTime & ";" & TagID)
                    Case 42
                        LogNo = SendDataTmp.Substring(0, 6)
                        LogNum = SendDataTmp.Substring(6, 6)
                        LogDateTime = SendDataTmp.Substring(12, 14)
                        TagID = SendDataTmp.Substring(26)
                        SendEvent(ReadDataMsgEnum.GetLogData, LogNo & ";" & LogNum & ";" & LogDateTime & ";" & TagID)
                    Case 50
                        LogNo = SendDataTmp.Substring(0, 6)
                        LogNum = SendDataTmp.Substring(6, 6)
                        LogDateTime = SendDataTmp.Substring(12, 14)
                        TagID = SendDataTmp.Substring(26)
                        SendEvent(ReadDataMsgEnum.GetLogData, LogNo & ";" & LogNum & ";" & LogDateTime & ";" & TagID)

                End Select
            Case "Y"
                ' Here "01", not "10", is the failure status.
                If SendDataTmp.Length >= 2 Then
                    TagIDState = Mid(SendDataTmp, 1, 2)
                    Select Case TagIDState
                        Case "00"
                            SendEvent(ReadDataMsgEnum.DeleteLog, "Success")
                        Case "01"
                            SendEvent(ReadDataMsgEnum.DeleteLog, "Fail")

                    End Select
                End If
            Case "S"
                ' "S" and "V" are reported only at exactly 8 and 16 characters. Other lengths
                ' raise nothing.
                If SendDataTmp.Length = 8 Then
                    SendEvent(ReadDataMsgEnum.SerialNumberSN, SendDataTmp)
                End If
            Case "V"
                If SendDataTmp.Length = 16 Then
                    SendEvent(ReadDataMsgEnum.FirmwareVersion, SendDataTmp)
                End If
            ' Text whose first character has no case above is checked whole, first character
            ' included, as a tag ID. A hex ID that begins with a letter A to F is routed into that
            ' letter's case instead, so only IDs starting with a digit arrive here.
            Case Else
                CheckTagID(strtmp)
        End Select
    End Sub

    ''' <summary>
    ''' Classifies a bare ID by length. 16 characters is an ICode ID if it starts or ends with "E0",
    ''' and one ending in "E0" goes through EVRIRO0200Module.ReverseTagID before it is reported. 8
    ''' characters is a Mifare ID. Anything else, including 16 characters with "E0" at neither end,
    ''' is LoseCommand.
    ''' </summary>
    Private Sub CheckTagID(ByVal strtmp As String)
        If strtmp.Length = 16 Then
            If strtmp.Substring(0, 2) = "E0" Then
                SendEvent(ReadDataMsgEnum.IC_TagID, strtmp)

            ElseIf strtmp.Substring(14, 2) = "E0" Then
                strtmp = EVRIRO0200Module.ReverseTagID(strtmp)
                SendEvent(ReadDataMsgEnum.IC_TagID, strtmp)
            Else
                SendEvent(ReadDataMsgEnum.LoseCommand, strtmp)
            End If
        ElseIf strtmp.Length = 8 Then
            SendEvent(ReadDataMsgEnum.M1_TagID, strtmp)
        Else
            SendEvent(ReadDataMsgEnum.LoseCommand, strtmp)
        End If
    End Sub

    ''' <summary>
    ''' Turns a hex string into bytes two characters at a time, so "0A41" becomes &amp;H0A,
    ''' &amp;H41, and writes them in one SendData call. Without an open port it returns without
    ''' sending or reporting anything. An odd-length string or a non-hex pair throws to the caller
    ''' before anything is sent. A failed send is caught and reported as an Error event. An empty
    ''' string sends an empty array.
    ''' </summary>
    Private Sub SendToReader(ByVal strtmp As String)
        Dim intTmp As Integer
        Dim DataTmp As New ArrayList
        If _uSP IsNot Nothing Then
            If _uSP.State Then

                For intTmp = 0 To strtmp.Length - 1 Step 2
                    DataTmp.Add(Convert.ToByte(strtmp.Substring(intTmp, 2), 16))
                Next
                Dim Data(DataTmp.Count - 1) As Byte
                DataTmp.CopyTo(Data)
                Try
                    _uSP.SendData(Data)
                Catch ex As Exception
                    SendEvent(ReadDataMsgEnum.Error, ex.Message)
                End Try
            End If
        End If
    End Sub

    Public Sub AutoSendMode() '目前狀態
        SendToReader(EVRIRO0200Module.AutoSendMode_Command)
    End Sub

    ''' <summary>
    ''' Chr turns the enum's ASCII code into the one-character argument, so A0_OffAutoSend becomes
    ''' "0".
    ''' </summary>
    Public Sub AutoSendMode(ByVal mode As AutoSendTagSNRModeState)
        SendToReader(EVRIRO0200Module.AutoSendMode_Command(Chr(mode)))
    End Sub

    Public Sub SetActionType()
        SendToReader(EVRIRO0200Module.SetActionType_Command)
    End Sub

    ''' <summary>
    ''' Chr gives the action character, so m10_StopReader is sent as "A".
    ''' </summary>
    Public Sub SetActionType(ByVal SetActionType As SetActionTypeState)
        SendToReader(EVRIRO0200Module.SetActionType_Command(Chr(SetActionType)))
    End Sub

    Public Sub ReadData()
        SendToReader(EVRIRO0200Module.ReadData_Command)
    End Sub

    ''' <summary>
    ''' 設定自動關機時間
    ''' </summary>
    ''' <param name="Sec">關機時間,單位秒</param>
    ''' <remarks></remarks>
    Public Sub SetReaderAutoOffTime(ByVal Sec As Integer)
        ' Sec is sent under parameter "01" as at least four uppercase hex digits, so 60 becomes
        ' "003C". X4 only pads, so values above 65535 give five or more digits. Values under 10
        ' throw before anything is sent.
        If Sec >= 10 Then
            Dim Value As String = Sec.ToString("X4")
            SendToReader(EVRIRO0200Module.Readerparmeter_Command("01", Value))
        Else
            Throw New Exception("自動關機時間過短,有可能造成讀卡機無法正常開機。")
        End If
    End Sub

    ''' <summary>
    ''' Parameter and value go to the command builder unchanged. An "R" reply is reported as
    ''' ReaderParameter with the text after its status.
    ''' </summary>
    Public Sub ReadParameter(ByVal Parameter As String, Optional ByVal value As String = "")
        SendToReader(EVRIRO0200Module.Readerparmeter_Command(Parameter, value))
    End Sub

    Public Sub SerialNamberSN()
        SendToReader(EVRIRO0200Module.SerialNamberSN_Command)
    End Sub

    Public Sub NetworkID(Optional ByVal ID As String = "")
        SendToReader(EVRIRO0200Module.NetworkID_Command(ID))
    End Sub

    Public Sub ReadVersion()
        SendToReader(EVRIRO0200Module.ReadFirmwareVersion_Command)
    End Sub
#Region "EVRIRO V2.0 Command Build"

    ''' <summary>
    ''' Replies reported as DataTime, GetLogNumber, GetLogData and DeleteLog are decoded by the "W",
    ''' "X" and "Y" branches of CheckData.
    ''' </summary>
    Public Sub GetDateTime_V2Only()
        SendToReader(EVRIRO0200Module.GetDateTime_V2Only_Command)
    End Sub

    Public Sub SetDateTime_V2Only(ByVal DateTime As String)
        SendToReader(EVRIRO0200Module.SetDateTime_V2Only_Command(DateTime))
    End Sub

    Public Sub GetLogNumber_V2Only()
        SendToReader(EVRIRO0200Module.GetLogNumber_V2Only_Command)
    End Sub

    Public Sub ReadOneLog_V2Only(ByVal No As String)
        SendToReader(EVRIRO0200Module.ReadOneLog_V2Only_Command(No))
    End Sub

    Public Sub DeleteAllLog_V2Only(ByVal Check As String)
        SendToReader(EVRIRO0200Module.DeleteAllLog_V2Only_Command(Check))
    End Sub

#End Region




    ''' <summary>
    ''' Passed unchanged to every Mifare command builder below. KeyA is 0 and KeyB is 1.
    ''' </summary>
    Public Enum MifareKeyAB_Enum

        KeyA = 0
        KeyB = 1
    End Enum

#Region "EVRIRO V2.1 Command Build"

    ''' <summary>
    ''' In ICode mode, a "G" reply is decoded as IC_Inventory with AFI, DSFID and tag ID.
    ''' </summary>
    Public Sub IC_Inventory()
        SendToReader(EVRIRO0200Module.IC_ReadTagSNR_Command)
    End Sub

    Public Sub IC_ReadTagBlockData(ByVal SNR As String, ByVal first As String, ByVal Block As String)
        ' An SNR starting with "E", such as an ID in the form IC_TagID reports, is passed through
        ' ReverseTagID before the command is built. Any other SNR is used as given.
        If Mid(SNR, 1, 1) = "E" Then SNR = EVRIRO0200Module.ReverseTagID(SNR)
        SendToReader(EVRIRO0200Module.IC_ReadTagBlockData_Command(SNR, first, Block))
    End Sub

    Public Sub IC_WriteTagBlockData(ByVal SNR As String, ByVal first As String, ByVal Block As String, ByVal Data As String)
        If Mid(SNR, 1, 1) = "E" Then SNR = EVRIRO0200Module.ReverseTagID(SNR)
        SendToReader(EVRIRO0200Module.IC_WriteTagBlockData_Command(SNR, first, Block, Data))
    End Sub

    ''' <summary>
    ''' Unlike the block read and write, this passes the SNR on without the "E" check. The AFI and
    ''' DSFID methods below do the same with their UID.
    ''' </summary>
    Public Sub IC_ReadTagInformation(ByVal SNR As String)
        SendToReader(EVRIRO0200Module.IC_ReadTagInformation_Command(SNR))
    End Sub

    Public Sub IC_AFI_Lock(ByVal UID As String)
        SendToReader(EVRIRO0200Module.IC_AFI_Lock_Command(UID))
    End Sub

    Public Sub IC_AFI_Wirte(ByVal UID As String, ByVal AFI As String)
        SendToReader(EVRIRO0200Module.IC_AFI_Write_Command(UID, AFI))
    End Sub

    Public Sub IC_DSFID_Lock(ByVal UID As String)
        SendToReader(EVRIRO0200Module.IC_DSFID_Lock_Command(UID))
    End Sub

    Public Sub IC_DSFID_Write(ByVal UID As String, ByVal DSFID As String)
        SendToReader(EVRIRO0200Module.IC_DSFID_Write_Command(UID, DSFID))
    End Sub

    ''' <summary>
    ''' In Mifare mode, a "D" reply reports this result as M1_WriteKeyToEEPROM.
    ''' </summary>
    Public Sub Mifate_WriteKeyToEEPROM(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte, ByVal Key As String)
        SendToReader(EVRIRO0200Module.Mifate_WriteKeyToEEPROM_Command(KeyAB, Sector, Key))
    End Sub

    Public Sub Mifare_LoadKeyFromInternal(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte)

        SendToReader(EVRIRO0200Module.Mifare_LoadKeyFromInternal_Command(KeyAB, Sector))
    End Sub

    Public Sub Mifare_LoadKeyFromUserKey(ByVal Key As String)
        SendToReader(EVRIRO0200Module.Mifare_LoadKeyFromUserKey_Command(Key))
    End Sub

    Public Sub Mifate_ReadCardSNR()
        SendToReader(EVRIRO0200Module.Mifate_ReadCardSNR_Command())
    End Sub

    Public Sub Mifare_ReadCardData(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte, ByVal Block As Byte)
        ' Mod binds tighter than +, so the address is Sector * 4 + (Block Mod 4). Sector 2, block
        ' 1 gives 9, and block 5 also gives 9. The sum is an Integer narrowed to Byte, so sector
        ' 64 or more exceeds 255 and throws OverflowException before anything is sent.
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_ReadCardData_Command(KeyAB, Add))
    End Sub

    ''' <summary>
    ''' This overload also takes Key. Every Sector and Block method below works out the address the
    ''' same way.
    ''' </summary>
    Public Sub Mifare_ReadCardData(ByVal KeyAB As MifareKeyAB_Enum, ByVal Key As String, ByVal Sector As Byte, ByVal Block As Byte)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_ReadCardData_Command(KeyAB, Key, Add))
    End Sub

    Public Sub Mifare_WriteCardData(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte, ByVal Block As Byte, ByVal Data As String)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_WriteCardData_Command(KeyAB, Add, Data))
    End Sub

    Public Sub Mifare_WriteCardData(ByVal KeyAB As MifareKeyAB_Enum, ByVal Key As String, ByVal Sector As Byte, ByVal Block As Byte, ByVal Data As String)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_WriteCardData_Command(KeyAB, Key, Add, Data))
    End Sub

    Public Sub Mifare_ReadBlockVaule(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte, ByVal Block As Byte)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_ReadBlockVaule_Command(KeyAB, Add))
    End Sub

    Public Sub Mifare_ReadBlockVaule(ByVal KeyAB As MifareKeyAB_Enum, ByVal Key As String, ByVal Sector As Byte, ByVal Block As Byte)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_ReadBlockVaule_Command(KeyAB, Key, Add))
    End Sub

    Public Sub Mifare_WriteBlockValue(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte, ByVal Block As Byte, ByVal Value As Integer)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_WriteBlockValue_Command(KeyAB, Add, Value))
    End Sub

    Public Sub Mifare_WriteBlockValue(ByVal KeyAB As MifareKeyAB_Enum, ByVal key As String, ByVal Sector As Byte, ByVal Block As Byte, ByVal Value As Integer)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifare_WriteBlockValue_Command(KeyAB, key, Add, Value))
    End Sub

    Public Sub Mifate_IncrementBlockValue(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte, ByVal Block As Byte, ByVal Value As Integer)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifate_IncrementBlockValue_Command(KeyAB, Add, Value))
    End Sub

    Public Sub Mifate_IncrementBlockValue(ByVal KeyAB As MifareKeyAB_Enum, ByVal key As String, ByVal Sector As Byte, ByVal Block As Byte, ByVal Value As Integer)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifate_IncrementBlockValue_Command(KeyAB, key, Add, Value))
    End Sub

    Public Sub Mifate_DecrementBlockValue(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte, ByVal Block As Byte, ByVal Value As Integer)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifate_DecrementBlockValue_Command(KeyAB, Add, Value))
    End Sub

    Public Sub Mifate_DecrementBlockValue(ByVal KeyAB As MifareKeyAB_Enum, ByVal key As String, ByVal Sector As Byte, ByVal Block As Byte, ByVal Value As Integer)
        Dim Add As Byte = Sector * 4 + Block Mod 4
        SendToReader(EVRIRO0200Module.Mifate_DecrementBlockValue_Command(KeyAB, key, Add, Value))
    End Sub

    ''' <summary>
    ''' Sector is passed as given, without the block-address arithmetic of the methods above.
    ''' </summary>
    Public Sub Mifare_ReadCardPageData(ByVal KeyAB As MifareKeyAB_Enum, ByVal Sector As Byte)
        SendToReader(EVRIRO0200Module.Mifare_ReadCardPageData_Command(KeyAB, Sector))

    End Sub

    Public Sub Mifare_ReadCardPageData(ByVal KeyAB As MifareKeyAB_Enum, ByVal key As String, ByVal Sector As Byte)
        SendToReader(EVRIRO0200Module.Mifare_ReadCardPageData_Command(KeyAB, key, Sector))
    End Sub

    ''' <summary>
    ''' Start and Number go to the builder as given.
    ''' </summary>
    Public Sub Mifare_ReadCardMultiPageData(ByVal KeyAB As MifareKeyAB_Enum, ByVal Start As Byte, ByVal Number As Byte)
        SendToReader(EVRIRO0200Module.Mifare_ReadCardMultiPageData_Command(KeyAB, Start, Number))

    End Sub

    Public Sub Mifare_ReadCardMultiPageData(ByVal KeyAB As MifareKeyAB_Enum, ByVal Key As String, ByVal Start As Byte, ByVal Number As Byte)
        SendToReader(EVRIRO0200Module.Mifare_ReadCardMultiPageData_Command(KeyAB, Key, Start, Number))
    End Sub

#End Region

End Class
End Namespace

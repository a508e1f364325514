' Drives an RFID reader through a small state machine to write a fixed 112-byte image into tag
' blocks or read it back as text. A ProduceWriteData overload turns text, bytes or a fill value
' into eight-hex-character block strings in Writeblock.block. A start method then sets WorkState
' and puts the reader in auto-send mode. The reader's messages must be routed into
' ReadWrite_DataEvent, which binds the job to a tag, issues each request, retries failures,
' advances Index, and finally raises ReadBlockDataRecEvent or WriteBlockDataRecEvent and returns
' to ReadUID. Producing data empties SelectCard, so a chosen tag has to be set after producing and
' before starting.
Namespace ISO15693ReadWriteBlock
Friend Class StringToBlock
    ''' <summary>
    ''' Structures are passed by value, so handlers get a copy of the job as it stood when the event
    ''' was raised.
    ''' </summary>
    Public Event WriteBlockDataRecEvent(Status As Status_Enum, Writeblock As ReadWriteBlock_Type)
    Public Event ReadBlockDataRecEvent(Status As Status_Enum, Readblock As ReadWriteBlock_Type, Data As String)
    Dim Reader As EvmeNia.RFID.EVRIRO
    Enum Status_Enum
        Fail
        Success
    End Enum
    Private Enum RFIDWorkState_Type
        ReadUID
        ReadBlock
        WriteBlock
    End Enum
    ''' <summary>
    ''' ReadUID is the idle state: tag IDs and block replies are ignored until a start method
    ''' selects ReadBlock or WriteBlock.
    ''' </summary>
    Private WorkState As RFIDWorkState_Type = RFIDWorkState_Type.ReadUID


    ''' <summary>
    ''' TagID is the tag the job is bound to (empty until an ID arrives), Index is the next
    ''' position, ReTryCount counts failures since the last success or ID, and block holds
    ''' eight-hex-character strings.
    ''' </summary>
    Structure ReadWriteBlock_Type
        Dim TagID As String
        Dim Index As Integer
        Dim ReTryCount As Integer
        Dim block() As String
    End Structure


    Public Writeblock As ReadWriteBlock_Type
    Public Readblock As ReadWriteBlock_Type
    ''' <summary>
    ''' When not empty, the job binds to this tag instead of the first tag the reader reports.
    ''' </summary>
    Private SelectCardID_ As String = ""
    Private TextEncode_ As System.Text.Encoding = System.Text.Encoding.Default
    Public Sub New(RFID As EvmeNia.RFID.EVRIRO)
        Reader = RFID
    End Sub
    Public Property TextEncode As System.Text.Encoding
        Get
            Return TextEncode_
        End Get
        Set(value As System.Text.Encoding)
            TextEncode_ = value
        End Set
    End Property

    Public Property SelectCard As String
        Get
            Return SelectCardID_
        End Get
        Set(value As String)
            SelectCardID_ = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the image with null characters; the Char and Byte overloads fill it with that value
    ''' instead.
    ''' </summary>
    Public Sub StartClearBlock()
        ProduceWriteData()
        StartWriteData()
    End Sub
    Public Sub StartClearBlock(c As Char)
        ProduceWriteData(c)
        StartWriteData()
    End Sub
    Public Sub StartClearBlock(b As Byte)
        ProduceWriteData(b)
        StartWriteData()
    End Sub


    ''' <summary>
    ''' Emptying TagID lets the next ID message bind the job; SelectCard is left as it was.
    ''' </summary>
    Public Sub StartReadData()
        Readblock.Index = 0
        Readblock.block = Nothing
        Readblock.TagID = ""

        WorkState = RFIDWorkState_Type.ReadBlock
        Reader.AutoSendMode(EvmeNia.RFID.EVRIRO.AutoSendTagSNRModeState.A1_ProtocolMode)
    End Sub
    ''' <summary>
    ''' Reports the running job as failed, then goes idle; from ReadUID no event is raised.
    ''' </summary>
    Public Sub StopReadWriteData()
        Select Case WorkState
            Case RFIDWorkState_Type.ReadBlock
                RaiseEvent ReadBlockDataRecEvent(Status_Enum.Fail, Readblock, "")

            Case RFIDWorkState_Type.WriteBlock
                RaiseEvent WriteBlockDataRecEvent(Status_Enum.Fail, Writeblock)

        End Select
        WorkState = RFIDWorkState_Type.ReadUID
        Reader.AutoSendMode(EvmeNia.RFID.EVRIRO.AutoSendTagSNRModeState.A1_ProtocolMode)
    End Sub
    Public Sub StartWriteData(Data() As Byte)
        ProduceWriteData(Data)
        StartWriteData()
    End Sub
    Public Sub StartWriteData(Data As String)
        ProduceWriteData(Data)
        StartWriteData()
    End Sub
    Public Sub StartWriteData()

        ' Without produced data the method returns and the state is left unchanged.
        If Writeblock.block Is Nothing Then
            Exit Sub
        End If
        WorkState = RFIDWorkState_Type.WriteBlock
        Writeblock.Index = 0
        Writeblock.TagID = ""
        Reader.AutoSendMode(EvmeNia.RFID.EVRIRO.AutoSendTagSNRModeState.A1_ProtocolMode)
    End Sub

    Public Sub ProduceWriteData(WriteData() As Byte)
        ' Padding uses the first byte this encoding produces for a null character.
        Dim NullCharBytes As Byte() = TextEncode_.GetBytes(vbNullChar)

        ' This is a fixed 112-byte image, as in the string overloads, so shorter input is padded
        ' and longer input is cut. 112 bytes give 224 hex chars, which is 28 blocks of 4 bytes.
        Dim Image(111) As Byte
        For i As Integer = 0 To Image.Length - 1
            ' Example: a 5-byte input fills positions 0 to 4 and pads positions 5 to 111.
            If i > WriteData.Length - 1 Then
                Image(i) = NullCharBytes(0)
            Else

                Image(i) = WriteData(i)
            End If
        Next
        Dim tmpdata As String = ArrayDecByteToHexCharString(Image)
        Writeblock.block = Nothing
        ' Mid is 1-based, so i runs 1, 9, 17 and so on, and each eight-character piece becomes one
        ' block.
        For i As Integer = 1 To tmpdata.Length Step 8
            AddDataToWriteBuff(Mid(tmpdata, i, 8))
        Next
        SelectCardID_ = ""
    End Sub
    Public Sub ProduceWriteData(WriteData As String)
        Const MaxDataInputLength As Integer = 112
        Dim tmpHexValue As String = ChrStringToEncodeHex(WriteData, TextEncode_, MaxDataInputLength, vbNullChar)

        ' Clearing block first means a new image replaces the previous one instead of extending
        ' it.
        Writeblock.block = Nothing
        For i As Integer = 1 To tmpHexValue.Length Step 8
            AddDataToWriteBuff(Mid(tmpHexValue, i, 8))
        Next
        SelectCardID_ = ""
    End Sub
    Public Sub GetStringData()
        Dim tmpData As String
        For i As Integer = 0 To Readblock.block.Length - 1
            If i = 0 Then
                tmpData = Readblock.block(i)
            Else
                tmpData = tmpData & Readblock.block(i)
            End If
        Next
        ' Blocks are joined in read order, turned back into bytes and decoded with TextEncode;
        ' nothing trims the padding from the resulting text.
        Dim tmpString As String = TextEncode_.GetChars(StringHexToArrayDec(tmpData))
        RaiseEvent ReadBlockDataRecEvent(Status_Enum.Success, Readblock, tmpString)
    End Sub
    Private Sub ProduceWriteData()
        ' These private overloads always use the system default encoding, not TextEncode.
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        Const MaxDataInputLength As Integer = 112
        Dim tmpHexValue As String = ChrStringToEncodeHex(vbNullChar, encoding, MaxDataInputLength, vbNullChar)
        Writeblock.block = Nothing
        For i As Integer = 1 To tmpHexValue.Length Step 8
            AddDataToWriteBuff(Mid(tmpHexValue, i, 8))
        Next
        SelectCardID_ = ""
    End Sub
    Private Sub ProduceWriteData(c As Char)
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        Const MaxDataInputLength As Integer = 112
        Dim tmpHexValue As String = ChrStringToEncodeHex(c, encoding, MaxDataInputLength, c)
        Writeblock.block = Nothing
        For i As Integer = 1 To tmpHexValue.Length Step 8
            AddDataToWriteBuff(Mid(tmpHexValue, i, 8))
        Next
        SelectCardID_ = ""
    End Sub
    Private Sub ProduceWriteData(b As Byte)
        Dim encoding As System.Text.Encoding = System.Text.Encoding.Default
        Const MaxDataInputLength As Integer = 112
        Dim tmpHexValue As String = ChrStringToEncodeHex(Chr(b), encoding, MaxDataInputLength, Chr(b))
        Writeblock.block = Nothing
        For i As Integer = 1 To tmpHexValue.Length Step 8
            AddDataToWriteBuff(Mid(tmpHexValue, i, 8))
        Next
        SelectCardID_ = ""
    End Sub
    Private Sub AddDataToReadBuff(data As String)


        ' Substring takes eight characters at a time, so the reply length must be a multiple of 8
        ' or the last call throws.
        For i As Integer = 0 To data.Length - 1 Step 8
            If Readblock.block Is Nothing Then
                ReDim Readblock.block(0)
                Readblock.block(0) = data.Substring(i, 8)
            Else

                ' The array grows by one per piece and keeps the earlier entries.
                ReDim Preserve Readblock.block(Readblock.block.Length)
                Readblock.block(Readblock.block.Length - 1) = data.Substring(i, 8)
            End If

        Next

    End Sub
    Private Sub AddDataToWriteBuff(data)


        If Writeblock.block Is Nothing Then
            ReDim Writeblock.block(0)
            Writeblock.block(0) = data
        Else

            ReDim Preserve Writeblock.block(Writeblock.block.Length)
            Writeblock.block(Writeblock.block.Length - 1) = data
        End If


    End Sub
    Private Sub ReadDataFromTagBlock()
        ' Requests go out at Index 0, 8, 16 and 24; the last one passes "03" and the others "07".
        If Readblock.Index >= 24 Then
            Reader.IC_ReadTagBlockData(Readblock.TagID, ItoHb(CByte(Readblock.Index), 2), "03")
        Else
            Reader.IC_ReadTagBlockData(Readblock.TagID, ItoHb(CByte(Readblock.Index), 2), "07")
        End If

    End Sub
    Private Sub WriteDataToTagBlock()

        ' Index is passed as the block address and also selects the data, so entry n of block is
        ' written to tag block n.
        Reader.IC_WriteTagBlockData(Writeblock.TagID, ItoHb(CByte(Writeblock.Index), 2), "00", Writeblock.block(Writeblock.Index))

    End Sub
    ''' <summary>
    ''' Connect and AutoSendMode messages are ignored; only tag IDs and block replies move a job
    ''' forward.
    ''' </summary>
    Public Sub ReadWrite_DataEvent(ByVal Datetime As String, ByVal MsgState As EvmeNia.RFID.EVRIRO.ReadDataMsgEnum, ByVal MsgData As String)
        Select Case MsgState
            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.Connect

            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.AutoSendMode


            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.IC_TagID
                Select Case WorkState
                    Case RFIDWorkState_Type.ReadBlock
                        ' The first ID after a start binds the job, to SelectCard when it is set
                        ' and otherwise to that ID; IDs of other tags are then ignored.
                        If Readblock.TagID = "" Then
                            If SelectCardID_ = "" Then
                                Readblock.TagID = MsgData
                            Else
                                Readblock.TagID = SelectCardID_
                            End If

                        End If
                        If Readblock.TagID = MsgData Then
                            ' Every arrival of the bound tag's ID resets the retries and issues
                            ' the request for the current Index again.
                            Readblock.ReTryCount = 0
                            ReadDataFromTagBlock()
                        End If
                    Case RFIDWorkState_Type.WriteBlock
                        If Writeblock.TagID = "" Then
                            If SelectCardID_ = "" Then
                                Writeblock.TagID = MsgData
                            Else
                                Writeblock.TagID = SelectCardID_
                            End If
                        End If
                        If Writeblock.TagID = MsgData Then
                            Writeblock.ReTryCount = 0
                            WriteDataToTagBlock()
                        End If
                    Case RFIDWorkState_Type.ReadUID

                End Select

            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.IC_ReadBlock
                Select Case MsgData
                    Case "Fail"
                        If WorkState = RFIDWorkState_Type.ReadBlock Then
                            ' After 30 failures Fail is raised but the state stays ReadBlock, so a
                            ' later ID from the same tag restarts at the same Index.
                            If Readblock.ReTryCount >= 30 Then
                                RaiseEvent ReadBlockDataRecEvent(Status_Enum.Fail, Readblock, "")
                            Else
                                Readblock.ReTryCount = Readblock.ReTryCount + 1
                                ReadDataFromTagBlock()
                            End If

                        End If
                    Case Else
                        If WorkState = RFIDWorkState_Type.ReadBlock Then

                            ' Each reply moves Index on by 8, and its first two characters are
                            ' dropped before the rest is split into blocks; the reply taken at 24
                            ' makes Index 32, which ends the read.
                            Readblock.Index = Readblock.Index + 8
                            MsgData = Mid(MsgData, 3)

                            AddDataToReadBuff(MsgData)
                            If Readblock.Index >= 28 Then
                                ' Going idle happens before GetStringData raises Success, so a
                                ' handler that starts a new job is not overwritten.
                                WorkState = RFIDWorkState_Type.ReadUID
                                Reader.AutoSendMode(EvmeNia.RFID.EVRIRO.AutoSendTagSNRModeState.A1_ProtocolMode)
                                GetStringData()
                            Else
                                Readblock.ReTryCount = 0
                                ReadDataFromTagBlock()
                            End If


                        End If
                End Select
            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.IC_WrtieBlock
                Select Case MsgData

                    Case "Fail"
                        If WorkState = RFIDWorkState_Type.WriteBlock Then
                            ' Writes allow 15 retries, and the state stays WriteBlock after Fail,
                            ' as it does for reads.
                            If Writeblock.ReTryCount >= 15 Then
                                RaiseEvent WriteBlockDataRecEvent(Status_Enum.Fail, Writeblock)
                            Else
                                Writeblock.ReTryCount = Writeblock.ReTryCount + 1
                                WriteDataToTagBlock()
                            End If

                        End If
                    Case "Success"
                        If WorkState = RFIDWorkState_Type.WriteBlock Then

                            Writeblock.Index = Writeblock.Index + 1
                            ' Example: with 28 blocks, the 28th Success makes Index 28, which
                            ' equals the length, so the job ends with Success.
                            If Writeblock.Index >= Writeblock.block.Length Then
                                WorkState = RFIDWorkState_Type.ReadUID
                                Reader.AutoSendMode(EvmeNia.RFID.EVRIRO.AutoSendTagSNRModeState.A1_ProtocolMode)
                                RaiseEvent WriteBlockDataRecEvent(Status_Enum.Success, Writeblock)
                            Else
                                WriteDataToTagBlock()
                            End If
                        End If
                End Select
        End Select
    End Sub
End Class
End Namespace

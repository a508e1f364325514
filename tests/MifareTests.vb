Imports EvmeNia.RFID
Imports Xunit
Imports Key = EvmeNia.RFID.EVRIRO.MifareKeyAB_Enum
Imports Msg = EvmeNia.RFID.EVRIRO.ReadDataMsgEnum

''' <summary>
''' EVRIRO's Mifare calls, with SelectModule Mifare, against a stand-in reader started with a
''' Mifare card; each call is used once in its form with a Key argument and once with the login key.
''' </summary>
Public Class MifareTests

    ''' <summary>
    ''' The reader is expected to report this serial from the direct read, from auto-send in
    ''' protocol mode and from ReadData.
    ''' </summary>
    Private Const Serial As String = ReaderStandIn.DefaultMifareSerial
    Private Const CardKey As String = "FFFFFFFFFFFF"
    ''' <summary>
    ''' 32 hex digits make one 16-byte block. Blocks that were never written read back as this value
    ''' in these tests.
    ''' </summary>
    Private Const Zeros As String = "00000000000000000000000000000000"
    ''' <summary>
    ''' Sixteen different bytes, so a block read back out of order or from the wrong place would not
    ''' match.
    ''' </summary>
    Private Const Data As String = "00112233445566778899AABBCCDDEEFF"

    ''' <summary>
    ''' Each test opens its own connection in Using, so writes and stored keys from one test are not
    ''' seen by another.
    ''' </summary>
    Private Shared Function Connect() As ConnectedReader
        Return New ConnectedReader("mifare", EVRIRO.SelectModule_enum.Mifare)
    End Function

    <Fact>
    Public Sub CardSerialIsReadAndReported()
        Using R As ConnectedReader = Connect()
            R.Reader.Mifate_ReadCardSNR()
            Assert.Equal(Serial, R.NextOf(Msg.M1_ReadcardSNR))
            ' Once protocol-mode auto-send is on, the serial arrives as an M1_TagID message, and
            ' ReadData reports it the same way.
            R.Reader.AutoSendMode(EVRIRO.AutoSendTagSNRModeState.A1_ProtocolMode)
            Assert.Equal(Serial, R.NextOf(Msg.M1_TagID))
            R.Reader.ReadData()
            Assert.Equal(Serial, R.NextOf(Msg.M1_TagID))
        End Using
    End Sub

    <Fact>
    Public Sub KeysAreStoredAndLoadedAndAWrongLoginKeyFailsTheRead()
        Using R As ConnectedReader = Connect()
            ' Stores a different key in EEPROM slot 1. Loading that slot then makes it the login
            ' key, so the keyless read of sector 1 answers "Fail".
            R.Reader.Mifate_WriteKeyToEEPROM(Key.KeyB, 1, "A1A2A3A4A5A6")
            Assert.Equal("Success", R.NextOf(Msg.M1_WriteKeyToEEPROM))
            R.Reader.Mifare_LoadKeyFromInternal(Key.KeyB, 1)
            Assert.Equal("Success", R.NextOf(Msg.M1_LoadkeyFromInternal))
            R.Reader.Mifare_ReadCardData(Key.KeyB, 1, 0)
            Assert.Equal("Fail", R.NextOf(Msg.M1_ReadCardData))
            ' The store of another sector still holds the card's key.
            R.Reader.Mifare_LoadKeyFromInternal(Key.KeyB, 2)
            Assert.Equal("Success", R.NextOf(Msg.M1_LoadkeyFromInternal))
            ' The same keyless read now succeeds and returns an unwritten block, which shows that
            ' the login key was replaced by the load from slot 2.
            R.Reader.Mifare_ReadCardData(Key.KeyB, 1, 0)
            Assert.Equal(Zeros, R.NextOf(Msg.M1_ReadCardData))
            R.Reader.Mifare_LoadKeyFromUserKey("000000000000")
            Assert.Equal("Success", R.NextOf(Msg.M1_LoadkeyWithUserDefine))
            ' Loading a user key also replaces the login key. With a key the card does not take,
            ' the keyless read fails again.
            R.Reader.Mifare_ReadCardData(Key.KeyA, 1, 0)
            Assert.Equal("Fail", R.NextOf(Msg.M1_ReadCardData))
            ' A key of 4 hex digits instead of 12 is refused when loaded, with "Fail".
            R.Reader.Mifare_LoadKeyFromUserKey("FFFF")
            Assert.Equal("Fail", R.NextOf(Msg.M1_LoadkeyWithUserDefine))
        End Using
    End Sub

    <Fact>
    Public Sub BlockDataIsWrittenAndReadBack()
        Using R As ConnectedReader = Connect()
            ' The overloads that take a key string log in with that key. The overloads without one
            ' use the login key, which on a fresh connection already opens the card.
            R.Reader.Mifare_WriteCardData(Key.KeyA, CardKey, 2, 1, Data)
            Assert.Equal("", R.NextOf(Msg.M1_WriteCardData))
            R.Reader.Mifare_ReadCardData(Key.KeyA, 2, 1)
            Assert.Equal(Data, R.NextOf(Msg.M1_ReadCardData))
            ' Zeros.Replace gives 32 F digits, a full block that is different from Data.
            R.Reader.Mifare_WriteCardData(Key.KeyB, 2, 2, Zeros.Replace("0", "F"))
            Assert.Equal("", R.NextOf(Msg.M1_WriteCardData))
            R.Reader.Mifare_ReadCardData(Key.KeyB, CardKey, 2, 2)
            Assert.Equal(Zeros.Replace("0", "F"), R.NextOf(Msg.M1_ReadCardData))
            ' The explicit key overrides the login key for this call only, and a key the card does
            ' not take gives "Fail".
            R.Reader.Mifare_ReadCardData(Key.KeyA, "000000000000", 2, 1)
            Assert.Equal("Fail", R.NextOf(Msg.M1_ReadCardData))
        End Using
    End Sub

    <Fact>
    Public Sub ValueBlocksAreWrittenIncrementedAndDecremented()
        Using R As ConnectedReader = Connect()
            R.Reader.Mifare_WriteBlockValue(Key.KeyA, 3, 0, 100)
            ' Values are answered as 8 hex digits: 100 is 0x64.
            Assert.Equal("00000064", R.NextOf(Msg.M1_WrieBlockValue))
            R.Reader.Mifare_ReadBlockVaule(Key.KeyA, CardKey, 3, 0)
            Assert.Equal("00000064", R.NextOf(Msg.M1_ReadBlockValue))
            R.Reader.Mifate_IncrementBlockValue(Key.KeyA, 3, 0, 50)
            ' 100 + 50 = 150 = 0x96.
            Assert.Equal("00000096", R.NextOf(Msg.M1_Increment))
            R.Reader.Mifate_DecrementBlockValue(Key.KeyA, CardKey, 3, 0, 30)
            ' 150 − 30 = 120 = 0x78.
            Assert.Equal("00000078", R.NextOf(Msg.M1_Decrement))
            R.Reader.Mifare_WriteBlockValue(Key.KeyB, CardKey, 3, 1, 7)
            ' Block 1 of sector 3 keeps its own value, so 7 + 1 = 8 and 8 − 3 = 5 leave block 0 at
            ' 0x78, as the last read checks.
            Assert.Equal("00000007", R.NextOf(Msg.M1_WrieBlockValue))
            R.Reader.Mifate_IncrementBlockValue(Key.KeyB, CardKey, 3, 1, 1)
            Assert.Equal("00000008", R.NextOf(Msg.M1_Increment))
            R.Reader.Mifate_DecrementBlockValue(Key.KeyB, 3, 1, 3)
            Assert.Equal("00000005", R.NextOf(Msg.M1_Decrement))
            R.Reader.Mifare_ReadBlockVaule(Key.KeyA, 3, 0)
            Assert.Equal("00000078", R.NextOf(Msg.M1_ReadBlockValue))
        End Using
    End Sub

    <Fact>
    Public Sub PagesGiveTheirSectorsBlocks()
        Using R As ConnectedReader = Connect()
            R.Reader.Mifare_WriteCardData(Key.KeyA, 4, 2, Data)
            ' The write's answer is taken without checking, so that the page read below gets its
            ' own answer.
            R.NextOf(Msg.M1_WriteCardData)
            ' A page is the sector's four blocks in order, and only block 2 was written.
            Dim Page As String = Zeros & Zeros & Data & Zeros
            R.Reader.Mifare_ReadCardPageData(Key.KeyA, 4)
            Assert.Equal(Page, R.NextOf(Msg.M1_ReadCardPageData))
            R.Reader.Mifare_ReadCardPageData(Key.KeyB, CardKey, 4)
            Assert.Equal(Page, R.NextOf(Msg.M1_ReadCardPageData))
            R.Reader.Mifare_ReadCardMultiPageData(Key.KeyA, 3, 2)
            ' Start sector 3 with count 2 returns eight blocks: sector 3's four unwritten blocks,
            ' then sector 4's page.
            Assert.Equal(String.Concat(Enumerable.Repeat(Zeros, 4)) & Page, R.NextOf(Msg.M1_ReadCardMulitPageData))
            R.Reader.Mifare_ReadCardMultiPageData(Key.KeyB, CardKey, 4, 1)
            ' A count of 1 returns the same text as a single-page read.
            Assert.Equal(Page, R.NextOf(Msg.M1_ReadCardMulitPageData))
        End Using
    End Sub
End Class

''' <summary>
''' Builds the text command frames sent to a card reader and decodes a few of its readings. Each
''' command joins a one-letter code with its parameters, converts that through
''' AKSModule_NET.strAsciiTostrHex, appends a checksum from HexBcc (the parameterless
''' AutoSendMode_Command and ReadData_Command use Bcc instead), and wraps the result in a leading
''' "01" and a trailing "0D". Every checksum function here XORs bytes together and then XORs in the
''' shared ChBcc field, so both sides of the link must agree on that field. Separate helpers decode
''' temperature and humidity words and reverse the byte order of tag IDs.
''' </summary>
Module EVRIRO0200Module

    ''' <summary>
    ''' XORed into the result of every checksum function below (Bcc, HexBcc, Rev_BCC and
    ''' Rev_arrBCC), so changing it changes every outgoing frame and every response check at once.
    ''' </summary>
    Public ChBcc As Byte = &H0S

    '切換設定模式, 自動與誰(身分別)
    Public Function AutoSendMode_Command() As String
        ' Unlike the mode overload, this one takes its checksum with Bcc over the raw letter
        ' rather than with HexBcc over the converted hex text.
        Dim DTmp As String, Data As String
        DTmp = "A"
        Data = DTmp
        Return "01" & AKSModule_NET.strAsciiTostrHex(Data) & Bcc(Data) & "0D"  'Ascii to Hex 十六進制
    End Function
    '切換設定模式, 自動與誰(身分別) & 模式:[00]模擬200
    Public Function AutoSendMode_Command(ByVal mode As String) As String
        ' The mode text is appended after A without validation; e.g. mode "00" gives the payload
        ' "A00" before hex conversion.
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "A"
        Data = DTmp & mode
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        ' HexBcc parses its input as hex byte pairs, so the conversion on the previous line must
        ' come first.
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '設定讀取動作類型
    Public Function SetActionType_Command() As String
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "B"
        Data = DTmp
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function
    '設定讀取動作類型 &水溫,點錢
    '開 G1:水溫
    '關 G0
    Public Function SetActionType_Command(ByVal SetActionType As String) As String
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "B"
        ' SetActionType is appended verbatim, so "G1" yields the payload "BG1" and "G0" yields
        ' "BG0".
        Data = DTmp & SetActionType
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function


    '讀取資料
    Public Function ReadData_Command() As String
        Dim DTmp As String, Data As String
        ' Takes the same Bcc-over-raw-text path as the parameterless AutoSendMode_Command.
        DTmp = "C"
        Data = DTmp
        Return "01" & AKSModule_NET.strAsciiTostrHex(Data) & Bcc(Data) & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取讀卡機參數
    Public Function Readerparmeter_Command(ByVal Parameter As String, Optional ByVal Value As String = "") As String
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "R"
        ' Value defaults to empty, so a read request carries only R plus Parameter; a non-empty
        ' Value follows Parameter directly, with no separator.
        Data = DTmp & Parameter & Value
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取序號
    Public Function SerialNamberSN_Command() As String
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "S"
        Data = DTmp
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '設定讀卡機ID
    Public Function NetworkID_Command(Optional ByVal ID As String = "") As String
        Dim DTmp As String, Data As String, Data1 As String
        ' With the default empty ID the payload is just T; any ID is appended exactly as given.
        DTmp = "T"
        Data = DTmp & ID
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取韌體版本
    Public Function ReadFirmwareVersion_Command() As String
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "V"
        Data = DTmp
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取時間
    Public Function GetDateTime_V2Only_Command() As String
        Dim DTmp As String, Data As String, Data1 As String
        ' W is shared with SetDateTime_V2Only_Command, and only the appended DateTime text tells
        ' the two frames apart.
        DTmp = "W"
        Data = DTmp
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '設置日期及時間
    Public Function SetDateTime_V2Only_Command(ByVal DateTime As String) As String
        Dim DTmp As String, Data As String, Data1 As String
        ' DateTime goes in exactly as the caller formats it; nothing here checks its layout or
        ' length.
        DTmp = "W"
        Data = DTmp & DateTime
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Get Log Number(Just for V2 Reader)
    Public Function GetLogNumber_V2Only_Command() As String
        Dim DTmp As String, Data As String, Data1 As String
        ' X alone asks for the log count, while ReadOneLog_V2Only_Command sends X followed by a
        ' log number.
        DTmp = "X"
        Data = DTmp
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Read One Log(Just for V2 Reader)
    Public Function ReadOneLog_V2Only_Command(ByVal No As String) As String
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "X"
        Data = DTmp & No
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Delete All Log(Just for V2 Reader)
    Public Function DeleteAllLog_V2Only_Command(ByVal Check As String) As String
        Dim DTmp As String, Data As String, Data1 As String
        ' Check is appended verbatim after Y.
        DTmp = "Y"
        Data = DTmp & Check
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function



    '讀取ICTag
    Public Function IC_ReadTagSNR_Command() As String
        Dim DTmp As String, Data As String, Data1 As String
        ' Produces exactly the same frame as Mifate_ReadCardSNR_Command, which also sends G alone.
        DTmp = "G"
        Data = DTmp
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取TagBlock資料字串
    Public Function IC_ReadTagBlockData_Command(ByVal UID As String, ByVal first As String, ByVal Block As String) As String
        Dim DTmp As String, Data As String, Data1 As String
        DTmp = "H"
        ' UID, first and Block are concatenated with no separators or padding, so each must
        ' already have the width the reader expects.
        Data = DTmp & UID & first & Block
        Data = AKSModule_NET.strAsciiTostrHex(Data)
        Data1 = HexBcc(Data)
        Return "01" & Data & Data1 & "0D"  'Ascii to Hex 十六進制
    End Function

    '寫入TagBlock資料字串
    Public Function IC_WriteTagBlockData_Command(ByVal UID As String, ByVal first As String, ByVal Block As String, ByVal Data As String) As String
        Dim DTmp As String, data1 As String, data2 As String
        DTmp = "I"
        data1 = DTmp & UID & first & Block & Data
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function


    '讀取Tag資訊
    Public Function IC_ReadTagInformation_Command(ByVal UID As String) As String
        Dim DTmp As String, data1 As String, data2 As String
        DTmp = "J"
        data1 = DTmp & UID
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'AFI寫入
    Public Function IC_AFI_Lock_Command(ByVal UID As String) As String
        Dim DTmp As String, data1 As String, data2 As String
        ' Sends K with the UID only, while IC_AFI_Write_Command sends K with the UID followed by
        ' the AFI value.
        DTmp = "K"
        data1 = DTmp & UID
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'AFI Write(Just for V2 Reader)
    Public Function IC_AFI_Write_Command(ByVal UID As String, ByVal AFI As String) As String
        Dim DTmp As String, data1 As String, data2 As String
        DTmp = "K"
        data1 = DTmp & UID & AFI
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'DSFID寫入
    Public Function IC_DSFID_Lock_Command(ByVal UID As String) As String
        Dim DTmp As String, data1 As String, data2 As String
        ' Sends L with the UID only, while IC_DSFID_Write_Command adds the DSFID value after the
        ' UID.
        DTmp = "L"
        data1 = DTmp & UID
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'DSFID Write(Just for V2 Reader)
    Public Function IC_DSFID_Write_Command(ByVal UID As String, ByVal DSFID As String) As String
        Dim DTmp As String, data1 As String, data2 As String
        DTmp = "L"
        data1 = DTmp & UID & DSFID
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function


    '將KEY寫入EEPROM
    Public Function Mifate_WriteKeyToEEPROM_Command(ByVal KeyAB As Integer, ByVal Sector As Byte, ByVal Key As String) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "D"
        ' KeyAB 0 selects "60"; every other value, including negatives, selects "61".
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' The payload is D, the key type, the key, a two-digit hex sector, then the key text
        ' again; e.g. KeyAB 1 and sector 5 give "D61", the key, "05" and the key once more.
        data1 = DTmp & type & Key & Sector.ToString("X2") & Key
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '從內部EEPROM載入KEY
    Public Function Mifare_LoadKeyFromInternal_Command(ByVal KeyAB As Integer, ByVal Sector As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "E"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' Sector.ToString("X2") pads to two uppercase hex digits, e.g. sector 10 gives "0A".
        data1 = DTmp & type & Sector.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '將KEY載入至卡機內部(Just for V2 Reader)
    Public Function Mifare_LoadKeyFromUserKey_Command(ByVal Key As String) As String
        Dim DTmp As String, data1 As String, data2 As String
        DTmp = "F"
        ' The key text is appended as given after F, with no length check.
        data1 = DTmp & Key
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取CardSNR
    Public Function Mifate_ReadCardSNR_Command() As String
        Dim DTmp As String, data1 As String, data2 As String
        DTmp = "G"
        data1 = DTmp
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取Block資料
    Public Function Mifare_ReadCardData_Command(ByVal KeyAB As Integer, ByVal Block As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "H"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' Block is a Byte, so ToString("X2") always yields exactly two digits, from "00" to "FF".
        data1 = DTmp & type & Block.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Read Card Data From Key Type Door
    Public Function Mifare_ReadCardData_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Block As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "H"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' The key-carrying overloads insert Key between the key type and the block number; the
        ' other overloads leave it out.
        data1 = DTmp & type & Key & Block.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '將資料寫入指定Block
    Public Function Mifare_WriteCardData_Command(ByVal KeyAB As Integer, ByVal Block As Byte, ByVal Data As String) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "I"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' Data follows the two-digit block number unchanged.
        data1 = DTmp & type & Block.ToString("X2") & Data
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Write Card Data From Key Type Door
    Public Function Mifare_WriteCardData_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Block As Byte, ByVal Data As String) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "I"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Key & Block.ToString("X2") & Data
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取Block內的Value
    Public Function Mifare_ReadBlockVaule_Command(ByVal KeyAB As Integer, ByVal Block As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "J"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Block.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Read Value Of Block From Key Type Door
    Public Function Mifare_ReadBlockVaule_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Block As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "J"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Key & Block.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '將Value寫入指定Block
    Public Function Mifare_WriteBlockValue_Command(ByVal KeyAB As Integer, ByVal Block As Byte, ByVal Value As Integer) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "K"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' Value.ToString("X8") writes the 32-bit value as eight hex digits in two's complement,
        ' e.g. 100 gives "00000064" and -1 gives "FFFFFFFF".
        data1 = DTmp & type & Block.ToString("X2") & Value.ToString("X8")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Write Value From Key Type Door
    Public Function Mifare_WriteBlockValue_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Block As Byte, ByVal Value As Integer) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "K"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Key & Block.ToString("X2") & Value.ToString("X8")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '將Block內的Value增加
    Public Function Mifate_IncrementBlockValue_Command(ByVal KeyAB As Integer, ByVal Block As Byte, ByVal Value As Integer) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "L"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' An increment uses the same layout as the value write, only under letter L.
        data1 = DTmp & type & Block.ToString("X2") & Value.ToString("X8")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Increment Value From Key Type Door
    Public Function Mifate_IncrementBlockValue_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Block As Byte, ByVal Value As Integer) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "L"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Key & Block.ToString("X2") & Value.ToString("X8")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '將Block內的Value減少
    Public Function Mifate_DecrementBlockValue_Command(ByVal KeyAB As Integer, ByVal Block As Byte, ByVal Value As Integer) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "M"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' A decrement uses letter M with the same block-and-value layout.
        data1 = DTmp & type & Block.ToString("X2") & Value.ToString("X8")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Decrement Value Of Block From Key Type Door
    Public Function Mifate_DecrementBlockValue_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Block As Byte, ByVal Value As Integer) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "M"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Key & Block.ToString("X2") & Value.ToString("X8")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取卡片Page資料
    Public Function Mifare_ReadCardPageData_Command(ByVal KeyAB As Integer, ByVal Sector As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "N"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' N takes a sector rather than a block number.
        data1 = DTmp & type & Sector.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Read Card Page Data From Key Type Door
    Public Function Mifare_ReadCardPageData_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Sector As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "N"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Key & Sector.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '讀取卡片Multi-Page資料
    Public Function Mifare_ReadCardMultiPageData_Command(ByVal KeyAB As Integer, ByVal Start As Byte, ByVal Number As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "O"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        ' Start and Number each become two hex digits, e.g. start 4 and number 3 give "0403".
        data1 = DTmp & type & Start.ToString("X2") & Number.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    'Read Card Multiple Page Data From Key Type Door
    Public Function Mifare_ReadCardMultiPageData_Command(ByVal KeyAB As Integer, ByVal Key As String, ByVal Start As Byte, ByVal Number As Byte) As String
        Dim DTmp As String, data1 As String, type As String, data2 As String
        DTmp = "O"
        Select Case KeyAB
            Case 0
                type = "60"
            Case Else
                type = "61"
        End Select
        data1 = DTmp & type & Key & Start.ToString("X2") & Number.ToString("X2")
        data1 = AKSModule_NET.strAsciiTostrHex(data1)
        data2 = HexBcc(data1)
        Return "01" & data1 & data2 & "0D"  'Ascii to Hex 十六進制
    End Function

    '計算檢查碼
    Public Function Bcc(ByVal strtmp As String) As String
        ' Starts from 1 and walks strtmp in two-character steps. Asc of a two-character slice
        ' returns the code of its first character, so only characters at odd positions enter the
        ' XOR. For the single letter "A" the loop runs once and gives 1 Xor &H41 = &H40 before
        ' ChBcc is applied.
        Dim i As Integer, BCCValue As Byte
        Dim st As String

        BCCValue = &H1S
        For i = 1 To strtmp.Length Step 2
            BCCValue = BCCValue Xor Asc(Mid(strtmp, i, 2))
        Next i

        BCCValue = BCCValue Xor ChBcc
        ' The byte passes through AKSModule_NET.ItoHb with width 2 and then through
        ' strAsciiTostrHex, the same conversion the payload gets.
        st = AKSModule_NET.strAsciiTostrHex(AKSModule_NET.ItoHb(BCCValue, 2))

        Bcc = st
    End Function

    '計算檢查碼 Hex, newBCC
    Public Function HexBcc(ByVal strtmp As String) As String '計算檢查碼 Hex, newBCC
        ' Reads strtmp as hex byte pairs and XORs each byte into a seed of 1; e.g. "4241" gives 1
        ' Xor &H42 = &H43, then &H43 Xor &H41 = &H02, before ChBcc is applied. An odd-length input
        ' leaves a final single digit, which Val reads as one hex digit.
        Dim i As Integer, BCCValue As Byte
        BCCValue = &H1
        For i = 1 To strtmp.Length Step 2
            BCCValue = BCCValue Xor Val("&H" & Mid(strtmp, i, 2))
        Next i
        BCCValue = BCCValue Xor ChBcc
        Return AKSModule_NET.strAsciiTostrHex(AKSModule_NET.ItoHb(BCCValue, 2))
    End Function

    '計算檢查碼
    Public Function Rev_BCC(ByVal S As String) As String
        ' Uses the same pair-wise XOR as HexBcc but seeds it with 0 instead of 1, so for the same
        ' input the two results differ only in the lowest bit; e.g. "4241" yields &H03 here before
        ' ChBcc is applied.
        Dim i As Integer
        Dim BCC As Byte
        Dim St As String
        BCC = &H0S
        For i = 1 To Len(S) Step 2
            BCC = BCC Xor Val("&H" & Mid(S, i, 2))
        Next i
        BCC = BCC Xor ChBcc
        St = AKSModule_NET.strAsciiTostrHex(AKSModule_NET.ItoHb(BCC, 2))
        Rev_BCC = St
    End Function

    Function Rev_arrBCC(ByVal ByteArr() As Byte) As String '計算檢查碼
        ' XORs the bytes from index 0 up to UBound - 3, leaving the last three bytes out; for a
        ' 10-byte array that is indices 0 through 6. An array with fewer than four bytes skips the
        ' loop and yields only ChBcc.
        Dim i As Integer
        Dim BCC As Byte
        BCC = &H0S
        For i = 0 To UBound(ByteArr) - 3
            BCC = BCC Xor ByteArr(i)
        Next i
        BCC = BCC Xor ChBcc
        Return AKSModule_NET.strAsciiTostrHex(AKSModule_NET.ItoHb(BCC, 2))

    End Function
    '讀取溫度/濕度
    Public Function Temperature_Humidity(ByVal value1 As String, ByVal value2 As String) As String
        Dim i As Integer
        ' Empty inputs are replaced by "0" so that the Val conversions below read zero.
        If value1 = "" Then value1 = "0"
        If value2 = "" Then value2 = "0"
        Dim RaidTemp, RaidHumidity As Single
        ' Masking with &HC000 keeps the top two bits of value1, and the shifted result becomes the
        ' selector i tested below.
        i = Val("&H" & value1) And &HC000
        i = Val("&H" & AKSModule_NET.Shr(Hex(i), 10))
        ' Only the low 14 bits of value1 are kept as the reading itself, stored as hex text.
        value1 = Hex(Val("&H" & value1) And &H3FFF)
        If i = 16 Then
            ' On the linear path, low bits of 6000 (&H1770) give 6000 * 0.01 - 40 = 20. A humidity
            ' word of &H400 (1024) gives 41.472 - 2.936 - 4 = 34.536.
            RaidTemp = (Val("&H" & value1) * 0.01) - 40
            RaidHumidity = (Val("&H" & value2) * 0.0405) - (Val("&H" & value2) * Val("&H" & value2) * 0.0000028) - 4
        End If
        ' When i is neither 16 nor 0, both readings keep their default of 0.
        If i = 0 Then
            RaidTemp = ConverTemp(value1)
            RaidHumidity = ConverTemp(value2)
        End If
        ' Both values are formatted with "##.##" and joined by a semicolon, temperature first.
        Return Format(RaidTemp, "##.##") & ";" & Format(RaidHumidity, "##.##")
    End Function
    Public Function ConverTemp(ByVal value As String)
        Dim STHSTAT As Single
        ' Treats bit &H2000 as the sign of a 14-bit value and divides by 32. "3FE0" (16352) gives
        ' (16352 - 16384) / 32 = -1, while "0320" (800) gives 25.
        If (Val("&H" & value) And &H2000) = &H2000 Then
            STHSTAT = (Val("&H" & value) - &H4000) / &H20
        Else
            STHSTAT = Val("&H" & value) / &H20
        End If
        Return STHSTAT
    End Function
    Function Temperature(ByVal S As String) As String

        Dim Value1 As String
        Dim fValue As Double
        Dim TempValue As Double
        Dim STHSTAT As String

        ' The integer part comes from characters 2-3 of S passed through AKSModule_NET.Shr with 1.
        ' The fraction slice below starts at character 3, so the two slices share that character.
        Value1 = Val("&H" & AKSModule_NET.Shr(Mid(S, 2, 2), 1))
        ' Only the low five bits of that byte carry the fraction.
        TempValue = Val("&H" & Mid(S, 3, 2)) And Val("&H1F")
        fValue = 0
        ' Each bit adds a binary fraction from 1/2 down to 1/32; e.g. &H18 sets &H10 and &H08,
        ' giving 0.75.
        If (TempValue And "&H10") = &H10 Then fValue = fValue + 0.5
        If (TempValue And "&H08") = &H8 Then fValue = fValue + 0.25
        If (TempValue And "&H04") = &H4 Then fValue = fValue + 0.125
        If (TempValue And "&H02") = &H2 Then fValue = fValue + 0.0625
        If (TempValue And "&H01") = &H1 Then fValue = fValue + 0.03125
        STHSTAT = Format(Trim(Str(fValue)), "0.00")
        ' Drops the first character of the formatted fraction and appends the rest to the integer
        ' part.
        Temperature = Value1 & Mid(STHSTAT, 2, (Len(STHSTAT) - 1))

    End Function
    Public Function ReverseTagID(ByVal TagID As String) As String
        Dim k As Integer
        Dim ReverseID As String
        ' Reverses the order of the two-character pairs, e.g. "A1B2C3" becomes "C3B2A1". An empty
        ' TagID skips the loop and returns Nothing, since ReverseID is never assigned.
        For k = 1 To TagID.Length Step 2
            ReverseID = Mid(TagID, k, 2) & ReverseID
        Next k
        Return ReverseID
    End Function

End Module

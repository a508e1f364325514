Imports System.Reflection
Imports EvmeNia.RFID
Imports Xunit
Imports Msg = EvmeNia.RFID.EVRIRO.ReadDataMsgEnum

''' <summary>
''' EVRIRO's reader calls that the form does not offer, through a connected EVRIRO and the
''' stand-in reader, and the frames that EVRIRO0200Module builds for every call.
''' </summary>
Public Class ReaderCallTests

    <Fact>
    Public Sub AutoSendModeIsAskedAndSet()
        Using R As New ConnectedReader("icode")
            ' With no argument, AutoSendMode asks for the mode. AutoReadCard and StopReadCard both
            ' answer under the AutoSendMode message with the mode they set.
            R.Reader.AutoSendMode()
            Assert.Equal("OffAutoSend", R.NextOf(Msg.AutoSendMode))
            R.Reader.AutoReadCard()
            Assert.Equal("KeyboardMode", R.NextOf(Msg.AutoSendMode))
            R.Reader.AutoSendMode()
            Assert.Equal("KeyboardMode", R.NextOf(Msg.AutoSendMode))
            R.Reader.StopReadCard()
            Assert.Equal("OffAutoSend", R.NextOf(Msg.AutoSendMode))
        End Using
    End Sub

    <Fact>
    Public Sub ActionTypeIsAskedAndSet()
        Using R As New ConnectedReader("icode")
            ' With no argument, SetActionType asks for the action type. Setting one answers with
            ' the state name minus its mXX_ prefix, and a later ask returns the last value set.
            R.Reader.SetActionType()
            Assert.Equal("Normal", R.NextOf(Msg.SetActionType))
            R.Reader.SetActionType(EVRIRO.SetActionTypeState.m01_Beep_GreenLED_03Sec)
            Assert.Equal("Beep_GreenLED_03Sec", R.NextOf(Msg.SetActionType))
            R.Reader.SetActionType(EVRIRO.SetActionTypeState.m10_StopReader)
            Assert.Equal("StopReader", R.NextOf(Msg.SetActionType))
            R.Reader.SetActionType()
            Assert.Equal("StopReader", R.NextOf(Msg.SetActionType))
        End Using
    End Sub

    <Fact>
    Public Sub ReaderParametersAreReadAndTheAutoOffTimeSet()
        Using R As New ConnectedReader("icode")
            R.Reader.ReadParameter("01")
            ' Parameter 01 holds the auto-off time in seconds as 4 hex digits: 0x012C is 300, and
            ' 600 is 0x0258.
            Assert.Equal("012C", R.NextOf(Msg.ReaderParameter))
            R.Reader.SetReaderAutoOffTime(600)
            Assert.Equal("0258", R.NextOf(Msg.ReaderParameter))
            R.Reader.SetReaderAutoOffTime(300)
            Assert.Equal("012C", R.NextOf(Msg.ReaderParameter))
            ' Under 10 seconds nothing is sent: the next answer is the read's.
            Assert.Throws(Of Exception)(Sub() R.Reader.SetReaderAutoOffTime(9))
            R.Reader.ReadParameter("01")
            Assert.Equal("012C", R.NextOf(Msg.ReaderParameter))
        End Using
    End Sub

    <Fact>
    Public Sub SerialNumberAndFirmwareVersionAreRead()
        Using R As New ConnectedReader("icode")
            ' Truncated replies that leave no text are dropped, and the worker goes on to the next.
            GetType(EVRIRO).GetMethod("GetPacket", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(R.Reader, {New Byte() {&H2, &H53, &HD, &H2, &H53, &H30, &HD}})
            R.Reader.SerialNamberSN()
            Assert.Equal(ReaderStandIn.SerialNumber, R.NextOf(Msg.SerialNumberSN))
            R.Reader.ReadVersion()
            Assert.Equal(ReaderStandIn.FirmwareVersion, R.NextOf(Msg.FirmwareVersion))
        End Using
    End Sub

    <Fact>
    Public Sub NetworkIdIsSetAndAsked()
        Using R As New ConnectedReader("icode")
            R.Reader.NetworkID("07")
            Assert.Equal("07", R.NextOf(Msg.NetworkID))
            R.Reader.NetworkID()
            Assert.Equal("07", R.NextOf(Msg.NetworkID))
        End Using
    End Sub

    <Fact>
    Public Sub DateTimeIsReadAndSet()
        Using R As New ConnectedReader("icode")
            R.Reader.GetDateTime_V2Only()
            Assert.Matches("^20000101[0-9]{6}$", R.NextOf(Msg.DataTime))
            R.Reader.SetDateTime_V2Only("20261216103000")
            ' The set's answer is taken unchecked so that the following get reads its own answer.
            R.NextOf(Msg.DataTime)
            R.Reader.GetDateTime_V2Only()
            Dim Clock As DateTime = DateTime.ParseExact(R.NextOf(Msg.DataTime), "yyyyMMddHHmmss", Nothing)
            ' The three-second window allows for the clock running between the set and the read.
            Assert.InRange(Clock, New DateTime(2026, 12, 16, 10, 30, 0), New DateTime(2026, 12, 16, 10, 30, 3))
        End Using
    End Sub

    ''' <summary>
    ''' Frames worked out by hand: 01, the payload's ASCII in hex, the hex digits of 01 XOR every
    ''' payload byte (themselves in hex), 0D.
    ''' </summary>
    <Fact>
    Public Sub CommandFramesMatchTheProtocol()
        ' Payload "C" is 0x43. Then 01 XOR 43 = 42, and its digits "4" and "2" go out as ASCII 34
        ' 32.
        Assert.Equal("014334320D", EVRIRO0200Module.ReadData_Command())
        Assert.Equal("014134300D", EVRIRO0200Module.AutoSendMode_Command())
        ' Payload "A1" is 41 31. Then 01 XOR 41 XOR 31 = 71, sent as 37 31.
        Assert.Equal("01413137310D", EVRIRO0200Module.AutoSendMode_Command("1"))
        ' Payload "R01012C": XOR with 01 through every byte ends at 22, sent as 32 32.
        Assert.Equal("015230313031324332320D", EVRIRO0200Module.Readerparmeter_Command("01", "012C"))
        ' The payload starts with "H", carries the key text in ASCII, and ends with block 9 as the
        ' two digits "09".
        Assert.Equal("01483631413041314132413341344135303934360D",
                     EVRIRO0200Module.Mifare_ReadCardData_Command(EVRIRO.MifareKeyAB_Enum.KeyB, "A0A1A2A3A4A5", 9))
        ' The key text appears twice in this payload, on either side of slot 3 written as "03".
        Assert.Equal("01443630464646464646464646464646303346464646464646464646464634300D",
                     EVRIRO0200Module.Mifate_WriteKeyToEEPROM_Command(EVRIRO.MifareKeyAB_Enum.KeyA, 3, "FFFFFFFFFFFF"))
        ' The hex string is reversed by byte, two digits at a time, not by single digit.
        Assert.Equal("E0075F4E3D2C1B0A", EVRIRO0200Module.ReverseTagID("0A1B2C3D4E5F07E0"))
    End Sub
End Class

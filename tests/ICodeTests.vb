Imports ISO15693ReadWriteBlock
Imports Xunit
Imports Msg = EvmeNia.RFID.EVRIRO.ReadDataMsgEnum

''' <summary>
''' EVRIRO's ICode calls, and StringToBlock on a connected EVRIRO fed by its ReadDataEvent, against
''' the stand-in's ICode tag.
''' </summary>
Public Class ICodeTests

    Private Const Uid As String = ReaderStandIn.DefaultICodeUid
    Private Const UidTurned As String = "E0075F4E3D2C1B0A"

    <Fact>
    Public Sub InventoryGivesTheTagOrFail()
        Using R As New ConnectedReader("icode")
            R.Reader.IC_Inventory()
            Assert.Equal("00;00;" & Uid, R.NextOf(Msg.IC_Inventory))
        End Using
        Using R As New ConnectedReader("none")
            R.Reader.IC_Inventory()
            Assert.Equal("Fail", R.NextOf(Msg.IC_Inventory))
        End Using
    End Sub

    <Fact>
    Public Sub BlocksWrittenAreReadBackOnTheReportedUid()
        Using R As New ConnectedReader("icode")
            R.Reader.IC_WriteTagBlockData(UidTurned, "02", "01", "0102030405060708")
            Assert.Equal("Success", R.NextOf(Msg.IC_WrtieBlock))
            R.Reader.IC_ReadTagBlockData(UidTurned, "01", "02")
            Assert.Equal("00" & "00000000" & "01020304" & "05060708", R.NextOf(Msg.IC_ReadBlock))
            R.Reader.IC_ReadTagBlockData("E0FFFFFFFFFFFF01", "00", "00")
            Assert.Equal("Fail", R.NextOf(Msg.IC_ReadBlock))
        End Using
    End Sub

    <Fact>
    Public Sub TagInformationHasItsFiveFields()
        Using R As New ConnectedReader("icode")
            R.Reader.IC_ReadTagInformation(Uid)
            Assert.Equal("00;00;" & Uid & ";03;1B", R.NextOf(Msg.IC_ReadTagInformation))
        End Using
    End Sub

    <Fact>
    Public Sub AfiAndDsfidAreWrittenThenLocked()
        Using R As New ConnectedReader("icode")
            R.Reader.IC_AFI_Wirte(Uid, "12")
            Assert.Equal("Success", R.NextOf(Msg.IC_WriteLockAFI))
            R.Reader.IC_DSFID_Write(Uid, "34")
            Assert.Equal("Success", R.NextOf(Msg.IC_WriteLockDSFID))
            R.Reader.IC_AFI_Lock(Uid)
            Assert.Equal("Success", R.NextOf(Msg.IC_WriteLockAFI))
            R.Reader.IC_DSFID_Lock(Uid)
            Assert.Equal("Success", R.NextOf(Msg.IC_WriteLockDSFID))
            ' Once locked, both writes fail, so the inventory still shows 12 and 34.
            R.Reader.IC_AFI_Wirte(Uid, "56")
            Assert.Equal("Fail", R.NextOf(Msg.IC_WriteLockAFI))
            R.Reader.IC_DSFID_Write(Uid, "78")
            Assert.Equal("Fail", R.NextOf(Msg.IC_WriteLockDSFID))
            R.Reader.IC_Inventory()
            Assert.Equal("12;34;" & Uid, R.NextOf(Msg.IC_Inventory))
        End Using
    End Sub

    ''' <summary>StringToBlock on a connected EVRIRO, as its caller joins it.</summary>
    Private NotInheritable Class Blocks
        Public ReadOnly Tool As StringToBlock
        ''' <summary>
        ''' StringToBlock's events are queued here and NextEvent waits on the queue, so the test
        ''' thread takes them in order whichever thread raises them.
        ''' </summary>
        Private ReadOnly Got As New Concurrent.BlockingCollection(Of String)

        Public Sub New(reader As ConnectedReader)
            Tool = New StringToBlock(reader.Reader)
            AddHandler reader.Reader.ReadDataEvent, AddressOf Tool.ReadWrite_DataEvent
            AddHandler Tool.WriteBlockDataRecEvent, Sub(status, block) Got.Add("Write " & status.ToString() & " " & block.Index)
            AddHandler Tool.ReadBlockDataRecEvent, Sub(status, block, data) Got.Add("Read " & status.ToString() & " " & data)
        End Sub

        ''' <summary>The next event as text, or Nothing when none comes in time.</summary>
        Public Function NextEvent(Optional timeout As Integer = 10000) As String
            Dim Text As String = Nothing
            ' TryTake leaves Text as Nothing when the timeout passes first.
            Got.TryTake(Text, timeout)
            Return Text
        End Function
    End Class

    ' Each operation brings a tag report when it starts and another when it ends, by setting mode 1.
    Private Shared Sub LetTheClosingReportArrive(reader As ConnectedReader)
        reader.NextOf(Msg.IC_TagID)
        reader.NextOf(Msg.IC_TagID)
    End Sub

    <Fact>
    Public Sub TextIsStoredAndReadBack()
        Using R As New ConnectedReader("icode")
            Dim B As New Blocks(R)
            B.Tool.StartWriteData("Stored in the tag")
            ' The tag holds 28 blocks of 4 bytes, so a read returns 112 characters: the 17 of the
            ' text and 95 NULs. The write event reports index 28.
            Assert.Equal("Write Success 28", B.NextEvent())
            LetTheClosingReportArrive(R)
            B.Tool.StartReadData()
            Assert.Equal("Read Success " & "Stored in the tag".PadRight(112, vbNullChar), B.NextEvent())
        End Using
    End Sub

    <Fact>
    Public Sub ByteImageIsWrittenAndClearBlockWritesZeros()
        Using R As New ConnectedReader("icode")
            Dim B As New Blocks(R)
            ' The image is 120 bytes cycling A to Z, 8 more than the tag's 112, so only the first
            ' 112 come back.
            Dim Image As Byte() = Enumerable.Range(0, 120).Select(Function(i) CByte(65 + i Mod 26)).ToArray()
            B.Tool.StartWriteData(Image)
            Assert.Equal("Write Success 28", B.NextEvent())
            LetTheClosingReportArrive(R)
            B.Tool.StartReadData()
            Assert.Equal("Read Success " & Text.Encoding.ASCII.GetString(Image, 0, 112), B.NextEvent())
            LetTheClosingReportArrive(R)
            ' Clearing writes zeros over all 28 blocks, so the next read gives 112 NULs.
            B.Tool.StartClearBlock()
            Assert.Equal("Write Success 28", B.NextEvent())
            LetTheClosingReportArrive(R)
            B.Tool.StartReadData()
            Assert.Equal("Read Success " & New String(vbNullChar, 112), B.NextEvent())
        End Using
    End Sub

    <Fact>
    Public Sub StopDuringAReadFailsItAndLeavesItIdle()
        Using R As New ConnectedReader("none")
            Dim B As New Blocks(R)
            B.Tool.StartReadData()
            ' With no tag the read is still waiting when stopped, and the stop ends it with a Fail
            ' and empty data. A second stop with nothing running raises no event within 300 ms.
            B.Tool.StopReadWriteData()
            Assert.Equal("Read Fail ", B.NextEvent())
            B.Tool.StopReadWriteData()
            Assert.Null(B.NextEvent(300))
        End Using
    End Sub
End Class

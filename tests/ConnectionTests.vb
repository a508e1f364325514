Imports System.Reflection
Imports EvmeNia.RFID
Imports Xunit

Public Class ConnectionTests

    <Fact>
    Public Sub ConnectAndCloseReportTheirState()
        Dim Reader As ConnectedReader = New ConnectedReader("icode")
        Reader.Dispose()
        Assert.Equal("Disconnected", Reader.NextOf(EVRIRO.ReadDataMsgEnum.Connect))
    End Sub

    <Fact>
    Public Sub ConnectWithNoReaderRaisesErrorWithTheMessage()
        Dim Expected As String = ""
        Try
            Using Port As New IO.Ports.SerialPort("COM22")
                Port.Open()
            End Using
        Catch ex As Exception
            Expected = ex.Message
        End Try
        Dim Messages As New List(Of String)
        Dim Reader As New EVRIRO With {.Setting = "115200,n,8,1", .Port = 22}
        AddHandler Reader.ReadDataEvent, Sub(d, state, data) Messages.Add(state.ToString() & " " & data)
        Reader.Connect()
        Assert.NotEqual("", Expected)
        Assert.Equal({"Error " & Expected}, Messages)
        ' The failed Connect keeps nothing, so once a reader is there the next one connects.
        Using StandIn As New ReaderStandIn("COM22", "icode")
            Reader.Connect()
            Reader.Close()
        End Using
        Assert.Equal({"Error " & Expected, "Connect Connected", "Connect Disconnected"}, Messages)
    End Sub

    ''' <summary>
    ''' The packet worker is a background thread, and the one of a closed connection ends even when
    ''' a reply's handler closes and connects again before the worker looks at its flag.
    ''' </summary>
    <Fact>
    Public Sub EachConnectionHasOneBackgroundWorker()
        Using R As New ConnectedReader("icode")
            Dim Worker As FieldInfo = GetType(EVRIRO).GetField("_CheckPacke_Th", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim First As Threading.Thread = Worker.GetValue(R.Reader)
            Assert.True(First.IsBackground)
            AddHandler R.Reader.ReadDataEvent,
                Sub(d, state, data)
                    If state = EVRIRO.ReadDataMsgEnum.SerialNumberSN Then
                        R.Reader.Close()
                        R.Reader.Connect()
                    End If
                End Sub
            R.Reader.SerialNamberSN()
            Assert.Equal("Disconnected", R.NextOf(EVRIRO.ReadDataMsgEnum.Connect))
            Assert.Equal("Connected", R.NextOf(EVRIRO.ReadDataMsgEnum.Connect))
            Assert.True(First.Join(2000))
            R.Reader.ReadVersion()
            Assert.Equal(ReaderStandIn.FirmwareVersion, R.NextOf(EVRIRO.ReadDataMsgEnum.FirmwareVersion))
        End Using
    End Sub
End Class

Imports System.Reflection
Imports EvmeNia.RFID
Imports Xunit

Public Class ConnectionTests

    <Fact>
    Public Sub ConnectAndCloseReportTheirState()
        Dim Reader As ConnectedReader = New ConnectedReader("icode")
        ' The packet worker is a background thread, so a program that ends without Close ends.
        Dim Worker As Threading.Thread = GetType(EVRIRO).GetField("_CheckPacke_Th", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Reader.Reader)
        Assert.True(Worker.IsBackground)
        Reader.Dispose()
        ' Dispose closes the reader first, so NextOf finds its Disconnected event still kept in
        ' the list.
        Assert.Equal("Disconnected", Reader.NextOf(EVRIRO.ReadDataMsgEnum.Connect))
    End Sub

    <Fact>
    Public Sub ConnectWithNoReaderRaisesErrorWithTheMessage()
        Dim Expected As String = ""
        Try
            ' Opening COM22 directly yields the exception message that EVRIRO's failed Connect
            ' must report word for word.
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
    End Sub
End Class

Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The main window's buttons, through Form1 itself: its Load connects to COM9, where a stand-in
''' reader serves, buttons are pressed with PerformClick and messages pumped until the list shows
''' the reply.
''' </summary>
Public Class Form1Tests

    Private Const TagId As String = ReaderStandIn.DefaultICodeUid
    Private Const TagIdTurned As String = "E0075F4E3D2C1B0A"

    Private NotInheritable Class Window
        Implements IDisposable

        Public ReadOnly Form As Form1
        Private ReadOnly StandIn As ReaderStandIn
        Private Taken As Integer

        ''' <summary>Card as the stand-in takes it, or Nothing for no reader on COM9.</summary>
        Public Sub New(card As String)
            IO.File.Delete("COM9")
            If card IsNot Nothing Then StandIn = New ReaderStandIn("COM9", card)
            Form = New Form1
            Form.Show()
        End Sub

        ''' <summary>
        ''' Pumps messages until a line after those taken starts with prefix; returns its rest.
        ''' </summary>
        Public Function NextLine(prefix As String) As String
            Dim Deadline As DateTime = DateTime.Now.AddSeconds(5)
            ' Each pass pumps messages so the form can add lines, then searches only past the last
            ' match, so unmatched lines before a match are skipped for good. The prefix includes
            ' the two spaces the list puts after the kind.
            Do
                Application.DoEvents()
                For i As Integer = Taken To Form.ListBox1.Items.Count - 1
                    Dim Line As String = Form.ListBox1.Items(i).ToString()
                    If Line.StartsWith(prefix) Then
                        Taken = i + 1
                        Return Line.Substring(prefix.Length)
                    End If
                Next
                If DateTime.Now > Deadline Then
                    Throw New Xunit.Sdk.XunitException("No line """ & prefix & """ in: " &
                        String.Join(" | ", Form.ListBox1.Items.Cast(Of Object)()))
                End If
                Threading.Thread.Sleep(5)
            Loop
        End Function

        Public Function Click(button As Button, prefix As String) As String
            button.PerformClick()
            Return NextLine(prefix)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Form.IsDisposed Then Form.Close()
            If StandIn IsNot Nothing Then StandIn.Dispose()
        End Sub
    End Class

    <Fact>
    Public Sub StartConnectsOnCom9()
        Using W As New Window("icode")
            Assert.Equal("Connected", W.NextLine("Connect  "))
        End Using
    End Sub

    <Fact>
    Public Sub StartWithNoReaderListsTheErrorAndStaysUsable()
        Using W As New Window(Nothing)
            Assert.NotEqual("", W.NextLine("Error  "))
            ' With no connection every button must do nothing visible: after 300 ms of pumping,
            ' the form is still shown and the list still holds only the error line.
            For Each B As Button In {W.Form.Button1, W.Form.Button2, W.Form.Button3, W.Form.Button4, W.Form.Button5, W.Form.Button6, W.Form.Button7}
                B.PerformClick()
            Next
            Dim Until As DateTime = DateTime.Now.AddMilliseconds(300)
            While DateTime.Now < Until
                Application.DoEvents()
            End While
            Assert.True(W.Form.Visible)
            Assert.Equal(1, W.Form.ListBox1.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub StartAndStopRead()
        Using W As New Window("icode")
            Assert.Equal("ProtocolMode", W.Click(W.Form.Button1, "AutoSendMode  "))
            Assert.Equal(TagIdTurned, W.NextLine("IC_TagID  "))
            Assert.Equal("OffAutoSend", W.Click(W.Form.Button2, "AutoSendMode  "))
        End Using
    End Sub

    <Fact>
    Public Sub ReadDataGivesTheTagOrNoCard()
        Using W As New Window("icode")
            Assert.Equal(TagId, W.Click(W.Form.Button7, "ReadData  "))
        End Using
        Using W As New Window("none")
            Assert.Equal("No Card", W.Click(W.Form.Button7, "ReadData  "))
        End Using
    End Sub

    <Fact>
    Public Sub SetDateTimeSetsTheReaderClock()
        Using W As New Window("icode")
            Dim Clock As DateTime = DateTime.ParseExact(W.Click(W.Form.Button5, "DataTime  "), "yyyyMMddHHmmss", Nothing)
            Assert.InRange((DateTime.Now - Clock).TotalSeconds, -2, 2)
        End Using
    End Sub

    <Fact>
    Public Sub GetLogNumberShowsTheCount()
        Using W As New Window("icode")
            W.Click(W.Form.Button1, "IC_TagID  ")
            W.Click(W.Form.Button7, "ReadData  ")
            W.Click(W.Form.Button3, "GetLogNumber  ")
            Assert.Equal("000002", W.Form.txt_LogNumber.Text)
        End Using
    End Sub

    <Fact>
    Public Sub GetLogDataShowsTheRecordAndListsAMissingOne()
        Using W As New Window("icode")
            ' The card report makes one record, and GetLogNumber puts 000001 in txt_LogNumber,
            ' which Button4 then asks for. The clock was never set, so the record's time is
            ' seconds after 2000-01-01 00:00.
            W.Click(W.Form.Button1, "IC_TagID  ")
            W.Click(W.Form.Button3, "GetLogNumber  ")
            W.Click(W.Form.Button4, "GetLogData  ")
            Dim Fields As String() = {W.Form.txt_LogNo.Text, W.Form.txt_LogNum.Text, W.Form.txt_LogDateTime.Text, W.Form.txt_logTagID.Text}
            Assert.Equal({"000001", "000001", TagId}, {Fields(0), Fields(1), Fields(3)})
            Assert.Matches("^200001010000[0-9]{2}$", Fields(2))

            W.Form.txt_LogNumber.Text = "000007"
            Assert.Equal("NoData000007000001", W.Click(W.Form.Button4, "GetLogData  "))
            Assert.Equal(Fields, {W.Form.txt_LogNo.Text, W.Form.txt_LogNum.Text, W.Form.txt_LogDateTime.Text, W.Form.txt_logTagID.Text})
            Assert.Equal("000001", W.Click(W.Form.Button3, "GetLogNumber  "))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteAllLogEmptiesTheLog()
        Using W As New Window("icode")
            W.Click(W.Form.Button1, "IC_TagID  ")
            Assert.Equal("Success", W.Click(W.Form.Button6, "DeleteLog  "))
            Assert.Equal("000000", W.Click(W.Form.Button3, "GetLogNumber  "))
        End Using
    End Sub

    <Fact>
    Public Sub DoubleClickClearsTheList()
        Using W As New Window("icode")
            W.NextLine("Connect  ")
            ' OnMouseDoubleClick is protected, so reflection raises the ListBox's MouseDoubleClick
            ' as a real double click would. Waiting for the Connect line first makes sure the list
            ' is not empty.
            GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(W.Form.ListBox1, {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
            Assert.Equal(0, W.Form.ListBox1.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ClosingDisconnectsAndEndsTheReaderThreads()
        Using W As New Window("icode")
            W.NextLine("Connect  ")
            ' The reader, its port and its packet thread are taken from private fields before
            ' closing. FormClosed copies the list because closing the shown form disposes it.
            Dim Reader As Object = GetType(Form1).GetField("_bt", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(W.Form)
            Dim ReaderType As Type = GetType(EvmeNia.RFID.EVRIRO)
            Dim Port As EvmeNia.MultipleCommunication.Unifier.USerialPort = ReaderType.GetField("__uSP", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Reader)
            Dim PacketThread As Threading.Thread = ReaderType.GetField("_CheckPacke_Th", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Reader)
            Dim Lines As New List(Of String)
            AddHandler W.Form.FormClosed, Sub() Lines.AddRange(W.Form.ListBox1.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
            W.Form.Close()
            Assert.Equal("Connect  Disconnected", Lines.Last())
            Assert.Equal(0, Port.State)
            Assert.True(PacketThread.Join(2000))
        End Using
    End Sub
End Class

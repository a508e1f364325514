Imports EvmeNia.RFID
Imports Xunit

' One stand-in reader at a time: Form1 always connects to COM9, and its windows share one display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: a stand-in reader on a port of its own and an EVRIRO connected to it as Form1
''' connects, with every ReadDataEvent kept in the order it came.
''' </summary>
Public NotInheritable Class ConnectedReader
    Implements IDisposable

    Public ReadOnly Reader As New EVRIRO
    Private ReadOnly StandIn As ReaderStandIn
    Private ReadOnly Events As New List(Of KeyValuePair(Of EVRIRO.ReadDataMsgEnum, String))
    Private Taken As Integer

    Public Sub New(card As String, Optional selectModule As EVRIRO.SelectModule_enum = EVRIRO.SelectModule_enum.ICode)
        StandIn = New ReaderStandIn("COM21", card)
        AddHandler Reader.ReadDataEvent, AddressOf Keep
        Reader.Setting = "115200,n,8,1"
        Reader.Port = 21
        Reader.SelectModule = selectModule
        Reader.Connect()
        Assert.Equal("Connected", NextOf(EVRIRO.ReadDataMsgEnum.Connect))
    End Sub

    Private Sub Keep(datetime As String, state As EVRIRO.ReadDataMsgEnum, data As String)
        SyncLock Events
            Events.Add(New KeyValuePair(Of EVRIRO.ReadDataMsgEnum, String)(state, data))
        End SyncLock
    End Sub

    ''' <summary>
    ''' The data of the next event of that kind after those already taken; fails after 5 seconds.
    ''' </summary>
    Public Function NextOf(state As EVRIRO.ReadDataMsgEnum) As String
        Dim Deadline As DateTime = DateTime.Now.AddSeconds(5)
        Do
            SyncLock Events
                For i As Integer = Taken To Events.Count - 1
                    If Events(i).Key = state Then
                        Taken = i + 1
                        Return Events(i).Value
                    End If
                Next
                If DateTime.Now > Deadline Then
                    Throw New Xunit.Sdk.XunitException("No " & state.ToString() & " event; got: " &
                        String.Join(", ", Events.Skip(Taken).Select(Function(e) e.Key.ToString() & " " & e.Value)))
                End If
            End SyncLock
            Threading.Thread.Sleep(5)
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Reader.Close()
        StandIn.Dispose()
    End Sub
End Class

' Drives an RFID reader over a serial port from a WinForms window. Load creates and connects the
' EVRIRO object, and FormClosing closes it. Buttons send commands for auto-send reading, log
' count, reading one log, setting the clock, clearing logs and a plain read. Replies arrive
' through ReadDataEvent and are moved onto the UI thread. There they fill the log text boxes and
' are appended to the list box.
Imports System.Windows.Forms

Public Class Form1

#Region "Property"
    Private WithEvents bt As EvmeNia.RFID.EVRIRO
#End Region

#Region "Form Method"
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closes the reader connection when the window closes, even if Connect failed during Load.
        bt.Close()
    End Sub
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bt = New EvmeNia.RFID.EVRIRO()
        With bt
            '請將連接埠號，設為 COM Port Number 限制為：int
            '請依不同的The device serial port baud rate 來設定連線參數
            '不同的模組連線速度不同，請務必確認連線速度在設定
            .Setting = "115200,n,8,1"
            ' The Setting string follows the usual serial format: baud rate, parity, data bits and
            ' stop bits.
            .Port = 9
            Try
                .Connect()
            Catch ex As Exception
                ' A failed connection is only reported, and the form stays open with an
                ' unconnected reader.
                MsgBox(ex.Message)
            End Try
        End With
    End Sub
#End Region

#Region "Function List"
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        bt.AutoSendMode(EvmeNia.RFID.EVRIRO.AutoSendTagSNRModeState.A1_ProtocolMode) '開始   Read
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        bt.AutoSendMode(EvmeNia.RFID.EVRIRO.AutoSendTagSNRModeState.A0_OffAutoSend) '停止   Read
    End Sub

    Private Sub bt_ReadDataEvent(ByVal Datetime As String, ByVal MsgState As EvmeNia.RFID.EVRIRO.ReadDataMsgEnum, ByVal MsgData As String) Handles bt.ReadDataEvent
        ' Invoke runs ReadDataEvent on the form's thread and blocks until it finishes, so the
        ' controls are only touched from the thread that owns them.
        Me.Invoke(New ReadDataEvent_Delegate(AddressOf ReadDataEvent), New Object() {Datetime, MsgState, MsgData})
    End Sub

    Delegate Sub ReadDataEvent_Delegate(ByVal Datetime As String, ByVal MsgState As EvmeNia.RFID.EVRIRO.ReadDataMsgEnum, ByVal MsgData As String)
    Sub ReadDataEvent(ByVal Datetime As String, ByVal MsgState As EvmeNia.RFID.EVRIRO.ReadDataMsgEnum, ByVal MsgData As String)
        'Response Data
        Select Case MsgState
            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.Connect
            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.GetLogNumber
                txt_LogNumber.Text = MsgData
            Case EvmeNia.RFID.EVRIRO.ReadDataMsgEnum.GetLogData
                Dim items() As String
                '名稱；LogNo，筆數；LogNum，時間；Datetime，結果；ID(Barcode，TagId，C-Box，RFID card)
                items = MsgData.Split(";"c)
                If items.Length < 4 Then Exit Select ' "NoData…" (no such record) is only listed
                txt_LogNo.Text = items(0)
                txt_LogNum.Text = items(1)
                txt_LogDateTime.Text = items(2)
                txt_logTagID.Text = items(3)
        End Select
        ' Every message is listed here, whichever case matched above.
        ListBox1.Items.Add(MsgState.ToString & "  " & MsgData)
    End Sub

    Private Sub ListBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick
        ' A double-click empties the message history.
        ListBox1.Items.Clear()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        bt.GetLogNumber_V2Only() '讀取資料筆數
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ' Sends the box's text unchecked, so the value from the last log-count reply is used
        ' unless it is edited.
        bt.ReadOneLog_V2Only(txt_LogNumber.Text) '讀取歷史資料
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        ' Sends local time as 14 digits, year through seconds, with no separators.
        bt.SetDateTime_V2Only(Format(Now, "yyyyMMddHHmmss")) '設定日期時間
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        bt.DeleteAllLog_V2Only("5A") '清除資料
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        bt.ReadData()
    End Sub
#End Region

End Class

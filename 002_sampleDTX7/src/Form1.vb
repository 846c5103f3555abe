' Reads barcodes through the OBRead library and prints each scan on a Bluetooth printer over a
' serial port. Loading configures and opens the scanner, then starts a thread that blocks on the
' scanner event and marshals each event to ReadBarcode on the UI thread. ReadBarcode shows the
' text and, when data arrived, calls WriteBarCodeData, which opens the port with PortOpen, sends
' print data with PortWrite and closes it with PortClose. iptHWND is shared state: closing zeroes
' it before the thread is stopped.
Imports Calib
Public Class Form1

    Private iptHWND As IntPtr
    Private thread As System.Threading.Thread

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Form1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        OBReadLibNet.Api.OBRClose()
        SystemLibNet.Api.SysTerminateWaitEvent()
        ' A zero handle makes ReadBarcode do nothing, so a read queued during closing prints
        ' nothing.
        iptHWND = IntPtr.Zero
        txtTextBox.Text = ""
        ' thread is Nothing when Load returned early on an open error, because the thread is
        ' created only after a successful OBROpen.
        If IsNothing(thread) = False Then
            thread.Abort()
        End If
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim result As Int32
        ' This handle is passed to OBROpen, and ReadBarcode treats a nonzero value as the scanner
        ' being open.
        iptHWND = GetForegroundWindow()
        ' These setup calls run before OBROpen; their results are stored but not checked, so only
        ' OBROpen's return code decides whether reading starts.
        result = OBReadLibNet.Api.OBRLoadConfigFile()
        result = OBReadLibNet.Api.OBRSetDefaultSymbology()
        result = OBReadLibNet.Api.OBRSetScanningKey(259)
        result = OBReadLibNet.Api.OBRSetScanningCode(131071)
        result = OBReadLibNet.Api.OBRSetBuffType(0)
        result = OBReadLibNet.Api.OBRSetScanningNotification(2, System.IntPtr.Zero)
        result = OBReadLibNet.Api.OBROpen(iptHWND, 0)
        ' Each failure shows its message and returns before the buffer is cleared and the thread
        ' started, leaving the form open but not reading.
        If result = -63727 Then
            MessageBox.Show("他のレーザーアプリケーションを終了させてください。", Me.Text)
            Return
        ElseIf result = -63739 Then
            MessageBox.Show("トリガキーが使用されています。" + vbCrLf + "トリガキーを使用しているプログラムを終了してください。", Me.Text)
            Return
        ElseIf result <> 0 Then
            MessageBox.Show("スキャナの接続に失敗しました。", Me.Text)
            Return
        End If

        result = OBReadLibNet.Api.OBRClearBuff()

        '読み込みスレッド開始
        thread = New System.Threading.Thread(AddressOf ReadThread)
        thread.Start()

    End Sub
    ''' <summary>
    ''' Parameterless delegate that lets ReadThread hand ReadBarcode to Invoke.
    ''' </summary>
    Public Delegate Sub ReadBarcodeData()
    ''' <summary>バーコードのデータを読み込んだときに呼び出される処理</summary>
    Private Sub ReadBarcode()
        Dim cBuffer(1024) As Byte
        Dim bFetchCount As Integer
        'バーコードの割り込みかチェック
        Dim Length As Int32
        Dim scanning As Byte
        Dim read As Byte
        If iptHWND <> System.IntPtr.Zero Then
            ' OBRGetStatus reports the length of waiting data; zero means the event carried no
            ' barcode.
            OBReadLibNet.Api.OBRGetStatus(Length, scanning)
            If Length <> 0 Then
                'バーコードデータが入っている場合	
                '成功
                'バーコードデータセット
                OBReadLibNet.Api.OBRGets(cBuffer, bFetchCount, read)
                ' Only the first read bytes of cBuffer are decoded as ASCII and replace the text
                ' box contents; WriteBarCodeData later takes the barcode back from this text box.
                txtTextBox.Text = System.Text.Encoding.ASCII.GetString(cBuffer, 0, read)
            End If
            ' When Length is 0, nothing was read, so nothing is printed.
            OBReadLibNet.Api.OBRClearBuff()
            'Bluetoothプリンタにデータを書き込む
            If Length <> 0 Then WriteBarCodeData()
        End If
    End Sub


    ''' <summary>バーコードの読み込み用スレッド</summary>
    Private Sub ReadThread()
        While (True)
            ' Blocks until the scanner signals the named event; the loop has no exit condition, so
            ' Closed aborts the thread.
            SystemLibNet.Api.SysWaitForEvent(System.IntPtr.Zero, "OBRScanningEvent", -1)
            ' ReadBarcode writes to the text boxes, so it must run on the UI thread. Invoke also
            ' blocks this thread until printing ends, so scans are handled one at a time.
            Me.Invoke(New ReadBarcodeData(AddressOf ReadBarcode))
        End While
    End Sub

    ''' <summary>
    ''' Opens a serial port by name and applies the given timeouts and line settings; the handle is
    ''' returned even when opening failed, so callers compare it with INVALID_HANDLE_VALUE.
    ''' </summary>
    Private Function PortOpen(ByVal PortName As String, ByVal baudrate As Integer, _
                              ByVal Data As Byte, ByVal Parity As Byte, ByVal StopBit As Byte, _
                              ByVal SendTime As Integer, ByVal RecvTime As Integer) As IntPtr
        Dim hPort As IntPtr
        Dim dcb As New DCB
        Dim CommTimeout As New COMMTIMEOUTS
        '赤外線のCOMポートオープン
        hPort = CreateFile(PortName, GENERIC_READ Or GENERIC_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, IntPtr.Zero)
        If hPort.ToInt32 <> INVALID_HANDLE_VALUE Then
            '赤外線のCOMポートオープンに成功した場合
            'ポート状態取得
            GetCommTimeouts(hPort, CommTimeout)
            '通信タイムアウト設定
            CommTimeout.ReadIntervalTimeout = 0 '通信割り込み間の最大時間を０に設定
            CommTimeout.ReadTotalTimeoutMultiplier = 0 '１バイトあたりの時間
            ' Reads time out RecvTime milliseconds after the call regardless of length; with
            ' WriteBarCodeData's values, reads wait 1000 ms and writes 3000 ms.
            CommTimeout.ReadTotalTimeoutConstant = RecvTime '定数
            CommTimeout.WriteTotalTimeoutMultiplier = 0 '１バイトあたりの時間に対するマルチプライヤー設定
            CommTimeout.WriteTotalTimeoutConstant = SendTime '定数
            SetCommTimeouts(hPort, CommTimeout)

            ' The current state is read first so fields not set here keep the port's existing
            ' values.
            GetCommState(hPort, dcb)
            dcb.BaudRate = baudrate ' ボーレート
            dcb.Parity = Parity
            dcb.ByteSize = Data '１バイトのデータビット数
            dcb.StopBits = StopBit '1ストップビット
            SetCommState(hPort, dcb)
        End If
        Return hPort
    End Function

    ''' <summary>
    ''' Returns the byte count WriteFile reports, or -1 when WriteFile fails, which callers test
    ''' for.
    ''' </summary>
    Private Function PortWrite(ByVal buffer() As Byte, ByVal noBytes As Integer, ByVal hPort As IntPtr) As Integer
        Dim nobyteswritten As Integer
        If WriteFile(hPort, buffer, noBytes, nobyteswritten, IntPtr.Zero) = False Then
            nobyteswritten = -1
        End If
        Return nobyteswritten
    End Function
    Private Sub PortClose(ByVal hPort As IntPtr)
        ' Skips the close for an invalid handle, so calling it after a failed PortOpen closes
        ' nothing.
        If hPort.ToInt32 <> INVALID_HANDLE_VALUE Then
            CloseHandle(hPort)
        End If
    End Sub

    ''' <summary>
    ''' Prints the current text box contents; each step updates txtStatus, and a failure in
    ''' Bluetooth init, passkey or port open ends the method early, the last two after
    ''' BTDeInitialize.
    ''' </summary>
    Private Sub WriteBarCodeData()
        Dim Status As Integer
        Dim hPort As IntPtr = IntPtr.Zero
        Dim cSendString As String
        Dim i As Integer

        '　Bluetoothモジュールを初期化
        txtStatus.Text = "initialize bluetooth modul..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim iRetValue As Integer = BluetoothLibNet.Api.BTInitialize()
        System.Windows.Forms.Cursor.Current = Cursors.Default

        ' A nonzero result from either Bluetooth call is treated as failure.
        If iRetValue <> 0 Then
            txtStatus.Text = ""
            MessageBox.Show("BT Init Error", "Error")
            Return
        End If
        txtStatus.Text = "set passkey..."
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        iRetValue = BluetoothLibNet.Api.BTSetPassKey("1000")
        System.Windows.Forms.Cursor.Current = Cursors.Default
        If iRetValue <> 0 Then
            'パスキーセットに失敗したのでエラーメッセージを表示する関数を呼び出す
            txtStatus.Text = ""
            MessageBox.Show("PassKey Error", "Error")
            BluetoothLibNet.Api.BTDeInitialize()
            Return
        End If

        '印刷用のデータの作成
        cSendString = ""
        Dim barcode() As Char = txtTextBox.Text.ToCharArray
        '送信用文字列を作成する
        For i = 0 To barcode.Length - 1
            If Char.IsLetterOrDigit(barcode(i)) = True Then
                cSendString &= barcode(i)
            ElseIf barcode(i) = " "c Or barcode(i) = "$"c _
                   Or barcode(i) = "%"c Or barcode(i) = "+"c _
                   Or barcode(i) = "-"c Or barcode(i) = "."c _
                   Or barcode(i) = "/"c Then
                cSendString &= barcode(i)
            End If
        Next
        'プリンタ印字をするにはデータを一度送信する必要がある
        Dim ascii As System.Text.Encoding = System.Text.Encoding.ASCII
        Dim str As String = vbLf
        Dim bytes As Byte() = ascii.GetBytes(str)

        txtStatus.Text = "try to connect to printer..."
        'ポートオープン
        hPort = PortOpen("COM6:", 38400, 8, 0, 1, 3000, 1000)
        If hPort.ToInt32 = INVALID_HANDLE_VALUE Then
            'ポートオープン失敗
            txtStatus.Text = ""
            MessageBox.Show("BT Open Error", "Error")
            BluetoothLibNet.Api.BTDeInitialize()
            Return
        End If
        txtStatus.Text = "write dummy data..."
        PortWrite(bytes, 1, hPort)

        'ウエイトループ
        For i = 0 To 75
            txtStatus.Text = "wait for answer..." + i.ToString
            GetCommModemStatus(hPort, Status)
            If (Status And 192) <> 0 Then
                Exit For
            End If
        Next
        '印字処理開始
        txtStatus.Text = "sending datas..."
        'プリンタ初期化
        str = Chr(28) & Chr(38) & "プリンタ印字サンプル" & Chr(28) & Chr(46) & Chr(0) & vbLf
        ' Code page 932 is used here because the title contains Japanese characters that ASCII
        ' cannot encode; the other writes use ASCII.
        bytes = System.Text.Encoding.GetEncoding(932).GetBytes(str)
        ' A failed write only shows a message; later writes, the close and deinit still run.
        If PortWrite(bytes, bytes.Length, hPort) = -1 Then
            txtStatus.Text = ""
            MessageBox.Show("BT Write Error1", "Error")
        End If
        '文字列送信
        str = "BLUEFIELD TRADING   " & vbLf & Now.ToString & vbLf
        bytes = ascii.GetBytes(str)
        ' The length passed is Len(str), the character count, which equals bytes.Length because
        ' ASCII encoding yields one byte per character.
        If PortWrite(bytes, Len(str), hPort) = -1 Then
            txtStatus.Text = ""
            MessageBox.Show("BT Write Error2", "Error")
        End If
        'バーコード出力
        str = Chr(29) & "k" & Chr(4) & cSendString & Chr(0) & vbLf
        bytes = ascii.GetBytes(str)
        If PortWrite(bytes, Len(str), hPort) = -1 Then
            txtStatus.Text = ""
            MessageBox.Show("BT Write Error3", "Error")
        End If
        'バーコードを文字列に変換
        str = "*" & cSendString & "*" & vbLf & vbLf & vbLf & vbLf
        bytes = ascii.GetBytes(str)
        If PortWrite(bytes, Len(str), hPort) = -1 Then
            txtStatus.Text = ""
            MessageBox.Show("BT Write Error4", "Error")
        End If
        ' This modal box blocks the UI thread, and with it ReadThread's Invoke, until dismissed.
        MessageBox.Show("BT Printing", "OK")
        txtStatus.Text = "disconnect printer..."
        ' The port is closed before BTDeInitialize, the reverse of the setup order.
        PortClose(hPort)

        '終了処理
        BluetoothLibNet.Api.BTDeInitialize()
        txtStatus.Text = ""
    End Sub

End Class

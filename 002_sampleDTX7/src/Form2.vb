Imports Calib
''' <summary>
''' Reads cards with the laser scanner on a background thread and shows each read's data.
''' </summary>
Public Class Form2

    ''' <summary>
    ''' Captured on load and passed to OBROpen; Closed resets it to Zero, after which ReadCard skips
    ''' every scanner call.
    ''' </summary>
    Private iptHWND As IntPtr
    ''' <summary>
    ''' Created only after OBROpen succeeds, so it stays Nothing when opening fails, which Closed
    ''' checks before aborting it.
    ''' </summary>
    Private thread As System.Threading.Thread

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The scanner is closed and the handle cleared before the thread is stopped, so a ReadCard
    ''' already queued on the UI thread finds Zero and does nothing.
    ''' </summary>
    Private Sub Form2_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        OBReadLibNet.Api.OBRClose()
        SystemLibNet.Api.SysTerminateWaitEvent()
        iptHWND = IntPtr.Zero
        txtTextBox.Text = ""
        If IsNothing(thread) = False Then
            thread.Abort()
        End If
    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim result As Int32
        iptHWND = GetForegroundWindow()
        ' Only OBROpen's result is checked; the configuration calls' results are overwritten
        ' unread.
        result = OBReadLibNet.Api.OBRLoadConfigFile()
        result = OBReadLibNet.Api.OBRSetDefaultSymbology()
        result = OBReadLibNet.Api.OBRSetScanningKey(259)
        result = OBReadLibNet.Api.OBRSetScanningCode(131071)
        result = OBReadLibNet.Api.OBRSetBuffType(0)
        result = OBReadLibNet.Api.OBRSetScanningNotification(2, System.IntPtr.Zero)
        result = OBReadLibNet.Api.OBROpen(iptHWND, 0)
        ' A failing open returns early, leaving the form shown with no reader thread; the first
        ' two codes get messages asking to end another laser application or the program holding
        ' the trigger key.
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

        ' Leftover data is cleared so it is not shown as the first read.
        result = OBReadLibNet.Api.OBRClearBuff()

        '読み込みスレッド開始
        thread = New System.Threading.Thread(AddressOf ReadThread)
        thread.Start()

    End Sub
    ''' <summary>
    ''' ReadThread marshals ReadCard onto the UI thread through this delegate.
    ''' </summary>
    Public Delegate Sub ReadCardData()
    ''' <summary>カードのデータを読み込んだときに呼び出される処理</summary>
    Private Sub ReadCard()
        ' Holds 1025 bytes; only the first `read` bytes are decoded as ASCII.
        Dim cBuffer(1024) As Byte
        Dim bFetchCount As Integer
        Dim Length As Int32
        Dim scanning As Byte
        Dim read As Byte
        If iptHWND <> System.IntPtr.Zero Then
            OBReadLibNet.Api.OBRGetStatus(Length, scanning)
            ' A zero length means the event fired with nothing to fetch, so only the buffer is
            ' cleared.
            If Length <> 0 Then
                OBReadLibNet.Api.OBRGets(cBuffer, bFetchCount, read)
                txtTextBox.Text = System.Text.Encoding.ASCII.GetString(cBuffer, 0, read)
            End If
            ' Cleared after each event so the next event shows only the next read.
            OBReadLibNet.Api.OBRClearBuff()
        End If
    End Sub

    ''' <summary>カードの読み込み用スレッド</summary>
    Private Sub ReadThread()
        ' Invoke blocks until ReadCard returns on the UI thread, so the text box is updated on its
        ' owning thread and the next wait starts only afterwards; the loop ends only through Abort
        ' in Closed.
        While (True)
            SystemLibNet.Api.SysWaitForEvent(System.IntPtr.Zero, "OBRScanningEvent", -1)
            Me.Invoke(New ReadCardData(AddressOf ReadCard))
        End While
    End Sub

End Class

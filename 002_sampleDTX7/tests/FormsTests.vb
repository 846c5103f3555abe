Imports System.IO
Imports System.Threading

''' <summary>Drives the menu as a user does: the forms run on their own thread with its message loop,
''' reads are lines appended to OBR_SCAN_FILE and the printer is the file at COM6.</summary>
Public Class FormsTests

    ''' <summary>
    ''' Assigned on the UI thread inside WithMenu; OnUi and Press marshal through it.
    ''' </summary>
    Private menu As Form0
    Private ReadOnly scanFile As String = Path.GetTempFileName()
    Private ReadOnly portFile As String = Path.GetTempFileName()

    ''' <summary>
    ''' Set per instance before any form is created, so the scanner reads from scanFile and the
    ''' printer writes to portFile.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("OBR_SCAN_FILE", scanFile)
        Environment.SetEnvironmentVariable("COM6", portFile)
    End Sub

    ''' <summary>Shows the menu on an STA thread, runs the script against it and ends the loop.</summary>
    Private Sub WithMenu(ByVal script As Action)
        ' The script runs on the test thread; its exception is kept and rethrown before the menu
        ' is closed.
        Dim failure As Exception = Nothing
        Dim ready As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 menu = New Form0()
                                 ' ready is set on Shown so the script starts only once the menu
                                 ' is visible; WaitOne returns after 30 seconds either way.
                                 AddHandler menu.Shown, Sub() ready.Set()
                                 Application.Run(menu)
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ready.WaitOne(30000)
        Try
            script()
        Catch ex As Exception
            failure = ex
        End Try
        If failure IsNot Nothing Then Throw failure
        ' Button3 is expected to end Application.Run, and the Join checks the UI thread exits
        ' within 30 seconds.
        Press(menu.Button3)
        Assert.True(ui.Join(30000), "the menu did not close")
    End Sub

    ''' <summary>
    ''' Runs f on the menu's thread and blocks for its result, since form properties are read on
    ''' their owning thread.
    ''' </summary>
    Private Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        Return CType(menu.Invoke(f), T)
    End Function

    ''' <summary>
    ''' Polls up to 100 times at 100 ms, about 10 seconds; the timeout message lists each open
    ''' form's type, visibility and caption.
    ''' </summary>
    Private Function WaitFor(Of T As Class)(ByVal find As Func(Of T), ByVal what As String) As T
        For i As Integer = 1 To 100
            Dim found As T = find()
            If found IsNot Nothing Then Return found
            Thread.Sleep(100)
        Next
        Throw New TimeoutException(what & String.Join(",", OnUi(Function() Application.OpenForms.Cast(Of Form)().Select(Function(f) f.GetType().Name & f.Visible & f.Text).ToArray())))
    End Function

    Private Function WaitForForm(ByVal caption As String, Optional ByVal type As Type = Nothing) As Form
        ' LastOrDefault takes the newest matching form; the type filter tells Form1 from Form2,
        ' which share the caption "DT-X7 for MP-E2".
        Return WaitFor(Function() OnUi(Function() Application.OpenForms.Cast(Of Form)().LastOrDefault( _
            Function(f) f.Visible AndAlso f.Text = caption AndAlso (type Is Nothing OrElse type.IsInstanceOfType(f)))), caption)
    End Function

    ''' <summary>Closes a form on its thread, as its 終了 button or the message box's OK does.</summary>
    Private Sub Dismiss(ByVal f As Form)
        ' BeginInvoke keeps the test thread from blocking; the form counts as closed once it is
        ' neither visible nor modal.
        f.BeginInvoke(New Action(AddressOf f.Close))
        WaitFor(Function() If(OnUi(Function() f.Visible OrElse f.Modal), Nothing, f), "closing " & f.Text)
    End Sub

    Private Sub Scan(ByVal barcode As String)
        File.AppendAllText(scanFile, barcode & vbLf)
    End Sub

    ''' <summary>Clicks a button once the modal form before it has given the menu back.</summary>
    Private Sub Press(ByVal button As Button)
        ' CanSelect is false while a modal form disables the menu; BeginInvoke is used because the
        ' click opens a modal form that would block Invoke.
        WaitFor(Function() If(OnUi(Function() button.CanSelect), button, Nothing), button.Text)
        menu.BeginInvoke(New Action(AddressOf button.PerformClick))
    End Sub

    Private Function Click(Of T As Form)(ByVal button As Button) As T
        Press(button)
        Return CType(WaitForForm("DT-X7 for MP-E2", GetType(T)), T)
    End Function

    <Fact>
    Public Sub PrintOutPrintsEachScannedBarcode()
        WithMenu(Sub()
                     Dim printOut As Form1 = Click(Of Form1)(menu.Button1)
                     Scan("AB-12 3?x")
                     Dim box As Form = WaitForForm("OK")
                     Dim sent As Byte() = File.ReadAllBytes(portFile)
                     ' Port bytes are decoded as code page 932 so the Japanese title compares as
                     ' text.
                     Dim text As String = System.Text.Encoding.GetEncoding(932).GetString(sent)
                     Dim expected As String = vbLf & Chr(28) & "&プリンタ印字サンプル" & Chr(28) & "." & Chr(0) & vbLf & _
                         "BLUEFIELD TRADING   " & vbLf
                     Assert.StartsWith(expected, text)
                     ' Split at the first line feed only: rest(0) is the printed date line,
                     ' rest(1) the barcode part.
                     Dim rest As String() = text.Substring(expected.Length).Split(New Char() {Chr(10)}, 2)
                     Assert.True(DateTime.TryParse(rest(0), New DateTime()), rest(0))
                     ' "AB-12 3?x" prints as "AB-12 3x" with the "?" dropped, while the text box
                     ' keeps the read unchanged.
                     Assert.Equal(Chr(29) & "k" & Chr(4) & "AB-12 3x" & Chr(0) & vbLf & "*AB-12 3x*" & vbLf & vbLf & vbLf & vbLf, rest(1))
                     Assert.Equal("AB-12 3?x", OnUi(Function() printOut.txtTextBox.Text))
                     Dismiss(box)
                     Dismiss(printOut)
                     ' Opened again in the same run, the screen still scans.
                     printOut = Click(Of Form1)(menu.Button1)
                     Scan("SECOND")
                     Dismiss(WaitForForm("OK"))
                     Assert.EndsWith("*SECOND*" & vbLf & vbLf & vbLf & vbLf, File.ReadAllText(portFile))
                     Dismiss(printOut)
                 End Sub)
    End Sub

    <Fact>
    Public Sub PrintOutWithoutPortShowsOpenErrorAndGoesOnScanning()
        ' With COM6 unset the port open fails, so each scan yields an "Error" box yet the text box
        ' still shows the read.
        Environment.SetEnvironmentVariable("COM6", Nothing)
        WithMenu(Sub()
                     Dim printOut As Form1 = Click(Of Form1)(menu.Button1)
                     For Each barcode As String In New String() {"ONE", "TWO"}
                         Scan(barcode)
                         Dismiss(WaitForForm("Error"))
                         Assert.Equal(barcode, OnUi(Function() printOut.txtTextBox.Text))
                     Next
                     Dismiss(printOut)
                 End Sub)
    End Sub

    <Fact>
    Public Sub PrintOutTellsWhenAnotherProgramHoldsTheScanner()
        ' flock holds OBReadLib.lock for 10 seconds so the scanner looks taken; the 500 ms sleep
        ' lets it acquire the lock first.
        Dim holder As Process = Process.Start("flock", "-o " & Path.Combine(Path.GetTempPath(), "OBReadLib.lock") & " sleep 10")
        Try
            Thread.Sleep(500)
            WithMenu(Sub()
                         Dim printOut As Form1 = Click(Of Form1)(menu.Button1)
                         ' The message box carries the print-out form's caption, so it is found as
                         ' any other visible form with that text.
                         Dim box As Form = WaitFor(Function() OnUi(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault( _
                             Function(f) f.Visible AndAlso f.Text = printOut.Text AndAlso f IsNot printOut AndAlso f IsNot menu)), "message")
                         Scan("IGNORED")
                         Dismiss(box)
                         Dismiss(printOut)
                         ' The scan made while the scanner was held never reaches the text box.
                         Assert.Equal("", OnUi(Function() printOut.txtTextBox.Text))
                     End Sub)
        Finally
            holder.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ReadCardsShowsEachReadAndPrintsNothing()
        WithMenu(Sub()
                     Dim readCards As Form2 = Click(Of Form2)(menu.Button2)
                     For Each card As String In New String() {"CARD-1", "CARD-2"}
                         Scan(card)
                         WaitFor(Function() If(OnUi(Function() readCards.txtTextBox.Text) = card, card, Nothing), card)
                     Next
                     Dismiss(readCards)
                     ' Reading cards writes nothing to the printer port, so portFile stays at zero
                     ' length.
                     Assert.Equal(0, New FileInfo(portFile).Length)
                 End Sub)
    End Sub

End Class

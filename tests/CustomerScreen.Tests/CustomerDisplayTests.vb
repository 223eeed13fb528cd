Imports System.Drawing
Imports System.Globalization
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports CustomerScreen

''' <summary>
''' The customer display as the till drives it: each message is a new *.json file (Windows-1252)
''' that the display's own file watcher picks up. The watcher starts on the program folder (here the
''' test host's) and is then pointed at a folder of the test's own.
''' </summary>
Public Class CustomerDisplayTests
    Implements IDisposable

    Private Const RegKey As String = "Software\ZalveLio\CashPro\8.0\CustomerScreen"
    ''' <summary>
    ''' A separate message folder per test instance, removed in Dispose.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "CustomerScreenTests_" & Guid.NewGuid().ToString("N"))
    Private f As Customer_Display
    Private w As DialogWatcher

    Private Function Start() As Customer_Display
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        w = New DialogWatcher()
        f = New Customer_Display()
        f.Show()
        ' Before it is pointed elsewhere, the watcher must sit on the exe's folder, path ending in
        ' a separator.
        Assert.Equal(Path.GetDirectoryName(Application.ExecutablePath) & Path.DirectorySeparatorChar, f.FileSystemWatcher.Path)
        Directory.CreateDirectory(dir)
        f.FileSystemWatcher.Path = dir
        Return f
    End Function

    Private Sub Send(json As String, Optional until As Func(Of Boolean) = Nothing)
        ' A unique name makes each message a new file; the 1252 encoding carries umlauts such as
        ' in Käse as single bytes.
        File.WriteAllText(Path.Combine(dir, Guid.NewGuid().ToString("N") & ".json"), json, Encoding.GetEncoding(1252))
        ' generous for a loaded CI machine; without a condition, a fixed wait for a message that changes nothing
        Dim t = DateTime.Now.AddSeconds(If(until Is Nothing, 5, 30))
        Do
            Application.DoEvents()
            Thread.Sleep(20)
        Loop Until (until IsNot Nothing AndAlso until()) OrElse DateTime.Now > t
        ' let any further event of the same write through
        For i = 1 To 10
            Application.DoEvents()
            Thread.Sleep(20)
        Next
    End Sub

    Private Function Row(i As Integer) As String
        ' The cell values of one grid row joined with |, for comparing a whole row at once.
        Return String.Join("|", f.DGView.Rows(i).Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value)))
    End Function

    Private Sub AddTwoLines()
        ' 2.5 × 3.99 and 2.36 give the line sums 9.98 and 2.36, so the total is 12.34.
        Send("{""code"":1,""quantity"":2.500,""title"":""Käse Gouda"",""ep"":3.99,""sum"":9.98,""rowid"":1}", Function() f.DGView.RowCount = 1)
        Send("{""code"":1,""quantity"":1.000,""title"":""Brötchen"",""ep"":2.36,""sum"":2.36,""rowid"":2}", Function() f.DGView.RowCount = 2)
    End Sub

    Private Sub Pay()
        ' Paying 20.00 on 12.34 leaves change of 7.66; the condition waits for the payment child
        ' window.
        Send("{""code"":5,""total"":12.34,""paymenttype"":""Bar"",""get"":20.00,""qrcode"":""""}", Function() f.ActiveMdiChild IsNot Nothing)
    End Sub

    <Fact>
    Public Sub Code1_AddsLines_TotalIsTheirSum_QuantityWithoutTrailingZeros()
        Start()
        AddTwoLines()
        ' The quantity 2.500 shows as 2,5 in the German culture, with its trailing zeros dropped.
        Assert.Equal("2,5|Käse Gouda|3,99|9,98", Row(0))
        Assert.Equal("1|Brötchen|2,36|2,36", Row(1))
        Assert.Equal("12,34", f.TxtTotal.Text)
        ' No dialog may appear for valid messages.
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub Code1_AFurtherChangedEventOfTheSameFile_AddsNoSecondLine()
        Start()
        Send("{""code"":1,""quantity"":1,""title"":""Kaffee"",""ep"":2.5,""sum"":2.5,""rowid"":1}", Function() f.DGView.RowCount = 1)
        ' the file's time is set once more, as a write does with its further Changed event
        File.SetLastWriteTime(Directory.GetFiles(dir, "*.json").Single(), DateTime.Now.AddSeconds(2))
        ' A further message gives the watcher time to raise the second Changed event before the
        ' row count is checked.
        Send("{""code"":7,""total"":0,""paymenttype"":,get:0,qrcode:}")
        Assert.Equal(1, f.DGView.RowCount)
        Assert.Equal("2,50", f.TxtTotal.Text)
    End Sub

    <Fact>
    Public Sub Code2_ChangesTheRowOfRowid()
        Start()
        AddTwoLines()
        ' Changing row 2 to 3 × 2.36 = 7.08 makes the total 9.98 + 7.08 = 17.06.
        Send("{""code"":2,""quantity"":3,""title"":""Brötchen"",""ep"":2.36,""sum"":7.08,""rowid"":2}", Function() f.TxtTotal.Text = "17,06")
        Assert.Equal("3|Brötchen|2,36|7,08", Row(1))
        Assert.Equal(2, f.DGView.RowCount)
        Assert.Equal("17,06", f.TxtTotal.Text)
    End Sub

    <Fact>
    Public Sub Code2_RowidBeyondTheBasket_ShowsAnErrorAndAddsNoRow()
        Start()
        AddTwoLines()
        ' Rowid 5 lies beyond the two rows, so the display must show one error and leave the
        ' basket and total unchanged.
        Send("{""code"":2,""quantity"":3,""title"":""Milch"",""ep"":1,""sum"":3,""rowid"":5}", Function() w.Texts.Count > 0)
        Assert.Single(w.Texts)
        Assert.Equal(2, f.DGView.RowCount)
        Assert.Equal("12,34", f.TxtTotal.Text)
    End Sub

    <Fact>
    Public Sub Code3_DeletesTheRowOfRowid()
        Start()
        AddTwoLines()
        ' Deleting rowid 1 leaves only the second line, so the total drops to 2.36.
        Send("{""code"":3,""rowid"":1}", Function() f.DGView.RowCount = 1)
        Assert.Equal("1|Brötchen|2,36|2,36", Row(0))
        Assert.Equal("2,36", f.TxtTotal.Text)
    End Sub

    <Fact>
    Public Sub Code4_ClearsTheBasketClosesThePaymentAndGreetsAgain()
        Start()
        AddTwoLines()
        Pay()
        Send("{""code"":4,""rowid"":0}", Function() f.ActiveMdiChild Is Nothing)
        Assert.Equal(0, f.DGView.RowCount)
        Assert.Equal("0,00", f.TxtTotal.Text)
        Assert.Null(f.ActiveMdiChild)
        Assert.True(f.PanelMain.Visible)
        Assert.True(f.TxtTotal.Visible)
        Assert.Equal("Herzlich Willkommen", f.LblGreeting.Text)
    End Sub

    <Fact>
    Public Sub Code5_ShowsThePaymentWithTheChange()
        Start()
        AddTwoLines()
        Pay()
        Dim p = Assert.IsType(Of Refund_QRURL)(f.ActiveMdiChild)
        Assert.Equal("12,34 €", p.TxtTotal.Text)
        Assert.Equal("Bar", p.LblZahlungsart.Text)
        Assert.Equal("20,00 €", p.TxtGet.Text)
        Assert.Equal("7,66 €", p.TxtRefund.Text)
        Assert.Equal("Vielen Dank", f.LblGreeting.Text)
        Assert.False(f.PanelMain.Visible)
        Assert.False(f.TxtTotal.Visible)
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub Code6_ShowsTheQrCodeInThePayment_AndNothingWithoutOne()
        Start()
        ' A QR code with no payment open must not open any window.
        Send("{""code"":6,""total"":0,""paymenttype"":"""",""get"":0,""qrcode"":""ohne Zahlung""}")
        Assert.Null(f.ActiveMdiChild)
        Pay()
        Dim p = CType(f.ActiveMdiChild, Refund_QRURL)
        Send("{""code"":6,""total"":0,""paymenttype"":"""",""get"":0,""qrcode"":""https://beleg.example/?id=4711""}", Function() p.QRURL.Image IsNot Nothing)
        Assert.True(p.QRURL.Visible)
        Dim qr = CType(p.QRURL.Image, Bitmap)
        ' 4 pixels a module after a quiet zone of 4 modules: the finder pattern's dark ring at 16-19
        Assert.Equal(0, qr.Width Mod 4)
        ' Pixel (18, 18) lies inside the dark ring, so it must be dark.
        Assert.True(qr.GetPixel(18, 18).GetBrightness() < 0.5)
        Assert.Empty(w.Texts)
    End Sub

    <Fact>
    Public Sub Code7_CancelsThePayment()
        Start()
        AddTwoLines()
        Pay()
        Send("{""code"":7,""total"":0,""paymenttype"":"""",""get"":0,""qrcode"":""""}", Function() f.ActiveMdiChild Is Nothing)
        Assert.Null(f.ActiveMdiChild)
        Assert.True(f.DGView.Visible)
        Assert.True(f.TxtTotal.Visible)
        Assert.Equal(2, f.DGView.RowCount)
        Assert.Equal("Herzlich Willkommen", f.LblGreeting.Text)
    End Sub

    <Fact>
    Public Sub MissingKey_DropsTheMessageWithTheErrorAndGoesOn()
        Start()
        ' Without ep and sum, the message is dropped and its error names InputParsen.
        Send("{""code"":1,""quantity"":1,""title"":""ohne Preis"",""rowid"":1}", Function() w.Texts.Count > 0)
        Assert.Contains("InputParsen", Assert.Single(w.Texts))
        Assert.Equal(0, f.DGView.RowCount)
        ' This payment message lacks qrcode, so it must be dropped too, with a second error and no
        ' window.
        Send("{""code"":5,""total"":1,""paymenttype"":""Bar"",""get"":1}", Function() w.Texts.Count > 1)
        Assert.Equal(2, w.Texts.Count)
        Assert.Null(f.ActiveMdiChild)
        ' After two bad messages the display must still add lines normally.
        AddTwoLines()
        Assert.Equal("12,34", f.TxtTotal.Text)
    End Sub

    <Fact>
    Public Sub Registry_LogosShown_BackgroundUntilTheFirstLine_ModusNotANumberIsAnError()
        Directory.CreateDirectory(dir)
        Dim head = Path.Combine(dir, "kopf.png"), back = Path.Combine(dir, "hintergrund.png")
        ' A small bitmap saved twice gives the two image files the display loads from the
        ' registry.
        Using b As New Bitmap(20, 10)
            b.Save(head)
            b.Save(back)
        End Using
        Dim k = Registry.CurrentUser.CreateSubKey(RegKey)
        Try
            k.SetValue("HeaderLogo", head)
            k.SetValue("ScreenLogo", back)
            ' A Modus that is not a number must cause exactly one error dialog at start.
            k.SetValue("Modus", "x")
            Start()
            Assert.NotNull(f.PicLogo.Image)
            Assert.True(f.PicScreenBack.Visible)
            Assert.False(f.PanelMain.Visible)
            Assert.Single(w.Texts)
            Send("{""code"":1,""quantity"":1,""title"":""Kaffee"",""ep"":2.5,""sum"":2.5,""rowid"":1}", Function() f.DGView.RowCount = 1)
            Assert.False(f.PicScreenBack.Visible)
            Assert.True(f.PanelMain.Visible)
            ' Clearing the basket brings back the background and hides the head and main panels.
            Send("{""code"":4,""rowid"":0}", Function() f.DGView.RowCount = 0)
            Assert.True(f.PicScreenBack.Visible)
            Assert.False(f.PanelHead.Visible)
            Assert.False(f.PanelMain.Visible)
        Finally
            ' The key is deleted even when an assertion fails, so the values cannot reach other
            ' tests.
            Registry.CurrentUser.DeleteSubKey(RegKey, False)
            k.Close()
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If f IsNot Nothing Then
            ' Events are stopped before the folder is deleted, so no message is read from a folder
            ' that is going away.
            f.FileSystemWatcher.EnableRaisingEvents = False
            f.FileSystemWatcher.Dispose()
            f.Dispose()
        End If
        If w IsNot Nothing Then w.Dispose()
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
    End Sub
End Class

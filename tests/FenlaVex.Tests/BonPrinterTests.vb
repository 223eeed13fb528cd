Imports System.Text
Imports FenlaVex

''' <summary>
''' The receipt printer jobs of BonPrinter: the bytes that reach the printer device (a plain file
''' named as the printer) and the card terminal program it waits for.
''' </summary>
Public Class BonPrinterTests

    ''' <summary>
    ''' xUnit makes a new class instance for each test, so every test prints into its own new folder
    ''' and device files from other tests cannot mix in.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "FenlaVexBon_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The ä makes the comparison check the text encoding: decoded as ISO-8859-1, it matches only
    ''' if the printer file holds ä as its single Latin-1 byte.
    ''' </summary>
    Private Const Bon As String = "Summe EUR 2,50 ä" & vbCrLf
    Private Shared ReadOnly Esc As String = Chr(27)

    ''' <summary>
    ''' Runs one print job into a plain file and returns the bytes as a string, one character per
    ''' byte, so that Chr(n) in an expected value means byte n. Any dialog raised during the job
    ''' fails the test.
    ''' </summary>
    Private Function Print(mode As Byte, Optional qr As String = "") As String
        Directory.CreateDirectory(dir)
        Dim device = Path.Combine(dir, "bondrucker" & mode)
        Using w As New DialogWatcher()
            ' The 5 and 50 come back as the last two bytes of the cash drawer command in mode 2.
            Call New BonPrinter().USBPosPrint(mode, device, Bon, 2, qr, 5, 50)
            Assert.Empty(w.Texts)
        End Using
        Return Encoding.GetEncoding("iso-8859-1").GetString(File.ReadAllBytes(device))
    End Function

    <Fact>
    Public Sub Mode0_PrintsTheReceiptFeedsAndCuts()
        Assert.Equal(Esc & "t" & Chr(16) & Bon & " " & vbLf & vbCr & " " & vbLf & vbCr & Esc & "i" & vbCr, Print(0))
    End Sub

    <Fact>
    Public Sub Mode1_PrintsTheReceiptThenTheQrCodeCentredAndCuts()
        Dim data = Print(1, "V0;Kasse1;Kassenbeleg-V1;Beleg^2.50_0.00^2.50:Bar")
        Dim receipt = Esc & "t" & Chr(16) & Bon
        ' In mode 1, the code table command is sent again after the receipt. ESC a 1 then centres
        ' the image, and ESC 3 24 sets the line spacing to 24 dots, the height of one image band,
        ' before the first band header.
        Assert.StartsWith(receipt & Esc & "t" & Chr(16) & Esc & "a" & Chr(1) & Esc & "3" & Chr(24) & Esc & "*" & Chr(33), data)
        ' After the image, ESC 2 and ESC a 0 undo the spacing and the centring. Then come the same
        ' two feeds and the cut as in mode 0.
        Assert.EndsWith(Esc & "2" & Esc & "a" & Chr(0) & " " & vbLf & vbCr & " " & vbLf & vbCr & Esc & "i" & vbCr, data)
        ' the image is sent in bands of 24 dots: ESC * 33 width, 3 bytes per column, line feed
        Dim bands = data.Split({Esc & "*" & Chr(33)}, StringSplitOptions.None).Skip(1).ToList()
        ' The width is two bytes, low byte first: bytes 84 and 0 give 84, and bytes 44 and 1 give
        ' 300.
        Dim width = AscW(bands(0)(0)) + 256 * AscW(bands(0)(1))
        Assert.True(width >= 84)
        ' The last band is left out because the closing commands are attached to it. With a width
        ' of 84, every other band has 2 + 252 + 1 = 255 characters.
        Assert.All(bands.Take(bands.Count - 1), Sub(b) Assert.Equal(2 + 3 * width + 1, b.Length))
        ' Byte 255 is a column of eight black dots, so the second band must hold some fully dark
        ' area of the code.
        Assert.Contains(CStr(ChrW(255)), bands(1))   ' black modules
    End Sub

    <Fact>
    Public Sub Mode1_WithoutQrCodeStillFeedsAndCuts()
        Dim data = Print(1)
        Assert.Equal(Esc & "t" & Chr(16) & Bon & Esc & "t" & Chr(16) & " " & vbLf & vbCr & " " & vbLf & vbCr & Esc & "i" & vbCr, data)
    End Sub

    <Fact>
    Public Sub Mode2_OpensTheCashDrawer()
        ' Mode 2 sends no receipt text, only the code table and ESC p 0 followed by the two values
        ' passed in.
        Assert.Equal(Esc & "t" & Chr(16) & Esc & "p" & Chr(0) & Chr(5) & Chr(50), Print(2))
    End Sub

    <Fact>
    Public Sub StartEasyZVT_WaitsForTheProgram()
        Directory.CreateDirectory(dir)
        Dim zvt = Path.Combine(dir, "EasyZVT.sh")
        ' The script writes its file only after sleeping for one second, so the check after the
        ' call passes only if StartEasyZVT waited for the process to end.
        File.WriteAllText(zvt, "#!/bin/sh" & vbLf & "sleep 1" & vbLf & "echo bezahlt > """ & dir & "/zvt.txt""" & vbLf)
        ' The script is started directly, so it needs the execute bit.
        Process.Start("chmod", "+x " & zvt).WaitForExit()
        Using w As New DialogWatcher()
            Call New BonPrinter().StartEasyZVT(zvt)
            Assert.Empty(w.Texts)
        End Using
        Assert.True(File.Exists(Path.Combine(dir, "zvt.txt")))
    End Sub

End Class

' Sends receipt text, a QR-code receipt and a cash-drawer pulse to a named raw printer by building
' ESC/POS bytes in an EscPosPrinter buffer and writing each job as one raw print document.
' USBPosPrint picks the job by mode. Before it does, it stores the QR text in StrQRCode, which
' PrintQRCode later reads when passed in as a delegate. Every print job method creates its own
' EscPosPrinter, sets code page 1252, takes the buffer and writes it through RawPrinter. Failures
' in every public and print method are caught and shown in a message box instead of being
' rethrown.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Imaging
Imports FenlaVex.BonPrinterUtilities
Imports System.Text


''' <summary>
''' The ComClass attribute exposes this class to COM under the three GUIDs below, so changing them
''' breaks clients that registered against the current values.
''' </summary>
<ComClass(BonPrinter.ClassId, BonPrinter.InterfaceId, BonPrinter.EventsId)> _
Public Class BonPrinter
#Region "COM GUIDs"
    Public Const ClassId As String = "72FB1377-C391-4209-AC51-04AEF52FD857"
    Public Const InterfaceId As String = "079B2F38-E397-44BC-B2B0-B338B26B257C"
    Public Const EventsId As String = "1AC58573-6E5A-49DC-A965-2722FF75DA56"
#End Region

    Public Shadows Event SysDateCheck_Cancel(ByVal iCancel As Integer)

    ''' <summary>
    ''' Zum Start des EasyZVT Programms in einen vorgegeben Ordner
    ''' </summary>
    ''' <param name="sProgPath">Pfadname zum Start des EasyZVT inkl. Exe-Namen</param>
    Public Sub StartEasyZVT(ByVal sProgPath As String)

        Try
            ' Blocks the calling thread until the started program exits.
            Dim p As Process = Process.Start(sProgPath)

            p.WaitForExit()
        Catch ex As Exception
            ' The sub returns normally after the message box, so the caller gets no signal that
            ' the start failed.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - StartEasyZVT")
        End Try

    End Sub

    ''' <summary>
    ''' Führt den USBDruck aus 
    ''' </summary>
    Public Overloads Sub USBPosPrint(ByVal bPrintMode As Byte, ByVal sDrucker As String, ByVal sPrintText As String,
                                     ByVal iPaperFeed As Integer, ByVal sQRCode As String, Optional ByVal bCashTime1 As Byte = 20,
                                     Optional ByVal bCashTime2 As Byte = 30)

        'Arguments

        'bPrintMode   0 = PrintBon, 1 = Print Bon und QRCodeBon, 2 = Cashdrawer öffnen
        'bCashTime1   Ablaufzeit in Sekunden vom Anstoß nis Start, 0....255 (ca. 1-5 s), ab 20 gut
        'bCashTime2   Ablaufzeit in Sekunden vom Start bis zum Abschaltende, 0....255 (ca. 5-20 s), ab 20 gut
        'sQRCode        Printing QRCode

        Try
            ' Stored in an instance field before dispatch because the delegate to PrintQRCode runs
            ' inside a shared method and can only reach the text through this instance; modes 0
            ' and 2 overwrite it too.
            StrQRCode = sQRCode

            ' Any mode other than 0, 1 or 2 matches no case and sends nothing to the printer.
            Select Case bPrintMode
                Case 0 : PrintBon(sDrucker, sPrintText, iPaperFeed, True)
                Case 1
                    ' The text is printed without feed or cut here because the separate QR
                    ' document that follows appends the feed and the cut, so mode 1 produces two
                    ' documents, BonDruck then QRDruck.
                    PrintBon(sDrucker, sPrintText, iPaperFeed, False)
                    ' AddressOf Me binds the delegate to this instance, which is what gives the
                    ' shared QRCodePrint access to StrQRCode.
                    QRCodePrint(AddressOf Me.PrintQRCode, sDrucker, sPrintText, iPaperFeed)
                Case 2 : CashDrawerOpen(sDrucker, bCashTime1, bCashTime2)
            End Select

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - USBPosPrint")
        End Try

    End Sub

    ''' <summary>
    ''' Holds the QR text shared between USBPosPrint, which sets it, and PrintQRCode, which reads
    ''' it; Nothing means no code is printed.
    ''' </summary>
    Private StrQRCode As String = Nothing

    ''' <summary>
    ''' in der DLL wird einmal ein Bonausdruck
    ''' erstellt
    ''' </summary>
    Private Shared Sub PrintBon(ByVal sBonPrinterName As String, ByVal sPrintText As String, ByVal iPaperFeed As Integer, ByVal bBonCut As Boolean)

        Try
            Dim p As New EscPosPrinter
            Dim rawData As Byte()

            p.SetCodepage(EscPosPrinter.PrinterCodepage.Cp1252)

            ' When bBonCut is False, iPaperFeed is ignored and the text goes out with no feed or
            ' cut. For example, iPaperFeed = 3 appends three space-LF-CR lines followed by ESC i
            ' and CR. A value of zero or less appends only the cut sequence.
            If bBonCut = True Then
                For ifeed As Integer = 1 To iPaperFeed Step 1
                    sPrintText += " " & vbLf & vbCr
                Next
                Threading.Thread.Sleep(200)
                sPrintText += Chr(27) & "i" & vbCr
            End If

            ' The whole text, including the appended control characters, is encoded in one Write
            ' call, so feed and cut bytes travel with the receipt in the same buffer.
            p.Write(sPrintText, Encoders.iso8859_1)
            rawData = p.GetCurrentBuffer

            ' Each call opens the printer by name and writes the complete buffer as a single
            ' document named BonDruck.
            Using printer = New RawPrinter(sBonPrinterName)
                Using data As RawPrinter.RawDocumentStream = printer.CreateDocument("BonDruck")
                    data.Write(rawData, 0, rawData.Length)
                End Using
            End Using

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - PrintBon")
        End Try

    End Sub


    ''' <summary>
    ''' In der DLL wird der QRCode-Ausdruck erstellt
    ''' </summary>
    Private Shared Sub QRCodePrint(ByVal method As Action(Of EscPosPrinter), ByVal sBonPrinterName As String,
                                    ByVal sPrintText As String, ByVal iPaperFeed As Integer)

        Try
            Dim p As New EscPosPrinter
            Dim rawData As Byte()

            Dim sFeedAndCut As String = Nothing

            p.SetCodepage(EscPosPrinter.PrinterCodepage.Cp1252)

            ' The callback writes the QR image into the buffer first. If it exits early because
            ' there is no QR text, the document holds only the feed and the cut.
            method(p)

            ' Works the same way as the feed loop in PrintBon, but here it builds a separate
            ' string because the buffer already contains the image.
            For ifeed = 1 To iPaperFeed
                sFeedAndCut += " " & vbLf & vbCr
            Next
            Threading.Thread.Sleep(200)
            sFeedAndCut += Chr(27) & "i" & vbCr

            ' sFeedAndCut starts as Nothing; VB string concatenation treats it as empty, so the loop
            ' needs no initial value.
            p.Write(sFeedAndCut, Encoders.iso8859_1)
            rawData = p.GetCurrentBuffer

            Using printer = New RawPrinter(sBonPrinterName)
                Using data As RawPrinter.RawDocumentStream = printer.CreateDocument("QRDruck")
                    data.Write(rawData, 0, rawData.Length)
                End Using
            End Using

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - QRCodePrint")
        End Try

    End Sub

    ''' <summary>
    ''' QrCode nach Druck, Bon schneiden
    ''' </summary>
    Private Shared Sub PrintWithQRCode(ByVal method As Action(Of EscPosPrinter), ByVal sDrucker As String, ByVal sPrintText As String, ByVal IPaperFeed As Integer)

        Try
            Dim p As New EscPosPrinter
            Dim rawData As Byte()

            p.SetCodepage(EscPosPrinter.PrinterCodepage.Cp1252)
            ' Unlike PrintBon, feed and cut here use the printer object's WriteLine and CutPaper
            ' calls rather than literal control characters.
            method(p)

            For ifeed As Integer = 1 To IPaperFeed
                p.WriteLine()
            Next
            p.CutPaper(True)
            rawData = p.GetCurrentBuffer

            Using printer = New RawPrinter(sDrucker)
                Using data As RawPrinter.RawDocumentStream = printer.CreateDocument("BonDruck")
                    data.Write(rawData, 0, rawData.Length)
                End Using
            End Using

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - PrintWithQRCode")
        End Try

    End Sub

    ''' <summary>
    ''' Normaler Bon, Bon schneiden
    ''' </summary>
    Private Shared Sub PrintWithoutQRCode(ByVal sDrucker As String, ByVal sPrintText As String, ByVal IPaperFeed As Integer)

        Try
            Dim p As New EscPosPrinter
            Dim rawData As Byte()

            p.SetCodepage(EscPosPrinter.PrinterCodepage.Cp1252)
            ' Prints the text, then iPaperFeed empty lines, then the cut, all in one document.
            p.Write(sPrintText, Encoders.iso8859_1)

            For ifeed As Integer = 1 To IPaperFeed
                p.WriteLine()
            Next
            p.CutPaper(True)

            rawData = p.GetCurrentBuffer

            Using printer = New RawPrinter(sDrucker)
                Using data As RawPrinter.RawDocumentStream = printer.CreateDocument("BonDruck")
                    data.Write(rawData, 0, rawData.Length)
                End Using
            End Using

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - PrintWithoutQRCode")
        End Try

    End Sub

    ''' <summary>
    ''' Öffnen der Kassenlade
    ''' </summary>
    Private Shared Sub CashDrawerOpen(ByVal SDrucker As String, ByVal BCashTime1 As Byte, ByVal BCashTime2 As Byte)

        Try
            Dim p As New EscPosPrinter
            Dim rawData As Byte()

            ' Builds ESC p followed by a pin byte of 0 and the two timing bytes exactly as passed
            ' in. The Byte parameters keep each value within 0 to 255, so Chr always yields one
            ' character.
            Dim sText = Chr(27) & "p" & Chr(0) & Chr(BCashTime1) & Chr(BCashTime2)

            p.SetCodepage(EscPosPrinter.PrinterCodepage.Cp1252)
            p.Write(sText, Encoders.iso8859_1)

            rawData = p.GetCurrentBuffer

            Using printer = New RawPrinter(SDrucker)
                Using data As RawPrinter.RawDocumentStream = printer.CreateDocument("Kassenlade")
                    data.Write(rawData, 0, rawData.Length)
                End Using
            End Using

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "CashDrawerOpen")
        End Try
    End Sub

    ''' <summary>
    ''' Reads and writes the same field that USBPosPrint assigns directly.
    ''' </summary>
    Private Property QRCodeString As String
        Get
            Return StrQRCode
        End Get
        Set(value As String)
            StrQRCode = value
        End Set
    End Property

    Private Sub PrintQRCode(ByVal p As EscPosPrinter)

        Try
            ' VB string comparison treats Nothing and the empty string as equal, so both cases
            ' skip the QR code and leave the buffer unchanged.
            If StrQRCode = Nothing Then Exit Sub
            Dim msg As String = StrQRCode

            'Setup the QRCode encoder
            'Codierung der Zeichen UTF-8, Version automatisch,
            'Error Correction L-7%, M-15%, Q-25%, H-30%
            Dim qrCodeEncoder As New MessagingToolkit.QRCode.Codec.QRCodeEncoder() With {
                .CharacterSet = "UTF-8",
                .QRCodeEncodeMode = MessagingToolkit.QRCode.Codec.QRCodeEncoder.ENCODE_MODE.BYTE,
                .QRCodeVersion = 0,
                .QRCodeErrorCorrect = MessagingToolkit.QRCode.Codec.QRCodeEncoder.ERROR_CORRECTION.M
            }
            'add to 24 so that it is divisible by 24
            Using qrCodeImage = qrCodeEncoder.Encode(msg)
                ' Keeps the width and rounds the height up to the next multiple of 24. For
                ' example, a height of 100 gives (100 + 23) \ 24 = 5, and 5 × 24 = 120 rows.
                Using qrCodeBW As New Bitmap(qrCodeImage.Width, ((qrCodeImage.Height + 23) \ 24) * 24, Imaging.PixelFormat.Format24bppRgb)

                    ' manually convert to black/white
                    Using gfx = Graphics.FromImage(qrCodeBW)
                        ' Clearing to white first makes the padding rows below the code print
                        ' blank, and drawing at the origin keeps the code at the top of the padded
                        ' bitmap.
                        gfx.Clear(Color.White)
                        gfx.DrawImage(qrCodeImage, New Point(0, 0))
                    End Using

                    'Print centered barcode
                    p.SetAlignment(EscPosPrinter.Alignment.Center)
                    ' Centered alignment applies only to this image; the reset to left below runs
                    ' only if PrintImage succeeds.
                    p.PrintImage(qrCodeBW)

                End Using
            End Using
            'Reset Aligment
            p.SetAlignment(EscPosPrinter.Alignment.Left)

        Catch ex As Exception
            ' After a failure here, QRCodePrint still appends the feed and cut and sends the
            ' document.
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - PrintQRCode")
        End Try

    End Sub


End Class

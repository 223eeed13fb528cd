Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

'----------------------------------------------------------------
' Hilfsklassen für den Bondruck: ESC/POS-Befehle aufbauen und als
' Rohdaten an den Bondrucker senden
'----------------------------------------------------------------
Namespace BonPrinterUtilities

    ''' <summary>
    ''' Sammelt Text und ESC/POS-Befehle in einem Puffer
    ''' </summary>
    Public Class EscPosPrinter

        ''' <summary>
        ''' Every command and every piece of text is appended here in call order. This class holds
        ''' no printer, so the bytes leave only through GetCurrentBuffer.
        ''' </summary>
        Private ReadOnly buffer As New MemoryStream

        'Nummer der Zeichentabelle für ESC t n
        Public Enum PrinterCodepage As Byte
            Cp1252 = 16
        End Enum

        'Wert für ESC a n
        Public Enum Alignment As Byte
            Left = 0
            Center = 1
        End Enum

        ''' <summary>
        ''' ParamArray lets each command pass its bytes inline; for example, Send(27, AscW("a"), 1)
        ''' appends ESC a 1.
        ''' </summary>
        Private Sub Send(ParamArray data As Byte())
            buffer.Write(data, 0, data.Length)
        End Sub

        ''' <summary>
        ''' ESC t n, with the enum value sent as n.
        ''' </summary>
        Public Sub SetCodepage(ByVal codepage As PrinterCodepage)
            Send(27, AscW("t"), codepage)
        End Sub

        Public Sub SetAlignment(ByVal align As Alignment)
            Send(27, AscW("a"), align)
        End Sub

        ''' <summary>
        ''' In VB a string compared with Nothing is treated like the empty string, so both Nothing
        ''' and "" write no bytes.
        ''' </summary>
        Public Sub Write(ByVal text As String, ByVal encoding As Encoding)
            If text <> Nothing Then Send(encoding.GetBytes(text))
        End Sub

        Public Sub WriteLine()
            Send(10)
        End Sub

        ''' <summary>
        ''' GS V: Schnitt, Teilschnitt (True) oder Vollschnitt (False)
        ''' </summary>
        Public Sub CutPaper(ByVal partialCut As Boolean)
            ' GS V followed by 1 for a partial cut or 0 for a full cut.
            Send(29, AscW("V"), If(partialCut, CByte(1), CByte(0)))
        End Sub

        ''' <summary>
        ''' Druckt das Bild in Streifen von 24 Punkten (ESC * 33, doppelte Dichte);
        ''' dunkle Pixel werden schwarz gedruckt
        ''' </summary>
        Public Sub PrintImage(ByVal image As Bitmap)
            ' A line spacing of 24 dots equals the stripe height, so consecutive stripes print
            ' without gaps.
            Send(27, AscW("3"), 24) 'Zeilenabstand 24 Punkte
            For y As Integer = 0 To image.Height - 1 Step 24
                ' ESC * 33 is followed by the width as low byte and high byte: width 384 gives 128
                ' and 1. CByte throws for widths of 65536 or more.
                Send(27, AscW("*"), 33, CByte(image.Width Mod 256), CByte(image.Width \ 256))
                For x As Integer = 0 To image.Width - 1
                    ' Each column of a stripe takes three bytes; byte k covers rows y+8k to
                    ' y+8k+7.
                    For k As Integer = 0 To 2
                        Dim b As Byte = 0
                        ' The topmost pixel of each group goes into the highest bit: bit 0 sets
                        ' 128 and bit 7 sets 1.
                        For bit As Integer = 0 To 7
                            Dim py As Integer = y + k * 8 + bit
                            ' In the last stripe, rows below the image stay 0, which prints as
                            ' white. Pixels with a brightness below 0.5 get a dot.
                            If py < image.Height AndAlso image.GetPixel(x, py).GetBrightness() < 0.5 Then
                                b = b Or CByte(128 >> bit)
                            End If
                        Next
                        Send(b)
                    Next
                Next
                ' LF ends the stripe and feeds the paper by the 24 dots set above.
                Send(10)
            Next
            ' ESC 2 restores the default spacing so that text after the image does not keep the
            ' 24-dot spacing.
            Send(27, AscW("2")) 'Standard-Zeilenabstand
        End Sub

        ''' <summary>
        ''' Returns a copy of the collected bytes; later calls keep appending to the buffer.
        ''' </summary>
        Public Function GetCurrentBuffer() As Byte()
            Return buffer.ToArray()
        End Function

    End Class

    Public NotInheritable Class Encoders
        ''' <summary>
        ''' Created once and shared by all callers.
        ''' </summary>
        Public Shared ReadOnly iso8859_1 As Encoding = Encoding.GetEncoding("iso-8859-1")
    End Class

    ''' <summary>
    ''' Sendet Dokumente als Rohdaten an einen Drucker: unter Windows über den
    ''' Spooler (Datentyp RAW), sonst an die Gerätedatei mit dem Namen des Druckers
    ''' (z.B. /dev/usb/lp0)
    ''' </summary>
    Public Class RawPrinter
        Implements IDisposable

        Private ReadOnly printerName As String

        Public Sub New(ByVal printerName As String)
            Me.printerName = printerName
        End Sub

        ''' <summary>
        ''' Each document is its own stream, and its bytes are sent only when it is disposed.
        ''' </summary>
        Public Function CreateDocument(ByVal docName As String) As RawDocumentStream
            Return New RawDocumentStream(printerName, docName)
        End Function

        ''' <summary>
        ''' Nothing to release here: the printer handle is opened and closed per document inside
        ''' SendToSpooler.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' Sammelt die Bytes eines Druckauftrags und sendet sie beim Schließen
        ''' </summary>
        Public Class RawDocumentStream
            Inherits MemoryStream

            Private ReadOnly printerName As String
            Private ReadOnly docName As String
            ''' <summary>
            ''' Set on the first disposal, so the data is sent only once even if Dispose runs again.
            ''' </summary>
            Private sent As Boolean

            Friend Sub New(ByVal printerName As String, ByVal docName As String)
                Me.printerName = printerName
                Me.docName = docName
            End Sub

            Protected Overrides Sub Dispose(disposing As Boolean)
                If disposing AndAlso Not sent Then
                    sent = True
                    ' On Windows the data goes through the spooler; on any other platform it is
                    ' written to the path given as the printer name.
                    If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                        SendToSpooler(printerName, docName, ToArray())
                    Else
                        ' Append mode adds to whatever the device or file already holds. GetBuffer
                        ' can be longer than the data, so only Length bytes are written.
                        Using device As New FileStream(printerName, FileMode.Append, FileAccess.Write)
                            device.Write(GetBuffer(), 0, CInt(Length))
                        End Using
                    End If
                End If
                MyBase.Dispose(disposing)
            End Sub
        End Class

        ''' <summary>
        ''' Three Unicode strings in this order form level-1 document info, the level that
        ''' StartDocPrinter is given below.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Private Class DOCINFO
            Public pDocName As String
            Public pOutputFile As String
            Public pDataType As String
        End Class

        Private Declare Unicode Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterW" (ByVal pPrinterName As String, ByRef hPrinter As IntPtr, ByVal pDefault As IntPtr) As Boolean
        Private Declare Unicode Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterW" (ByVal hPrinter As IntPtr, ByVal level As Integer, <[In]> ByVal di As DOCINFO) As Integer
        Private Declare Function WritePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr, ByVal pBytes As Byte(), ByVal dwCount As Integer, ByRef dwWritten As Integer) As Boolean
        Private Declare Function EndDocPrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
        Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean

        Private Shared Sub SendToSpooler(ByVal printerName As String, ByVal docName As String, ByVal data As Byte())
            Dim hPrinter As IntPtr
            If Not OpenPrinter(printerName, hPrinter, IntPtr.Zero) Then
                Throw New IOException("Drucker " & printerName & " nicht gefunden")
            End If
            Try
                ' Data type RAW hands the bytes to the printer as they are; pOutputFile stays
                ' Nothing.
                If StartDocPrinter(hPrinter, 1, New DOCINFO With {.pDocName = docName, .pDataType = "RAW"}) = 0 Then
                    Throw New IOException("Druckauftrag " & docName & " nicht gestartet")
                End If
                WritePrinter(hPrinter, data, data.Length, 0)
                EndDocPrinter(hPrinter)
            Finally
                ' Placed in Finally so the handle is also closed when starting the job throws.
                ClosePrinter(hPrinter)
            End Try
        End Sub

    End Class

End Namespace

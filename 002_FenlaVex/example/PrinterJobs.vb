Imports System.Text
Imports FenlaVex

''' <summary>
''' The receipt printer jobs as the front end calls them: receipt (mode 0), receipt and QR code
''' (mode 1), cash drawer (mode 2), and the card terminal program (StartEasyZVT). The printer is a
''' device: here a plain file named as the printer receives the bytes.
''' </summary>
Module PrinterJobs

    Public Sub Run(baseDir As String)
        Console.WriteLine("== BonPrinter")
        Dim printer As New BonPrinter
        Dim bonText As String = "CashPro Testkasse" & vbCrLf & "1 x Kaffee          2,50" & vbCrLf & "Summe EUR           2,50" & vbCrLf

        For mode As Byte = 0 To 2
            Dim device As String = Path.Combine(baseDir, "bondrucker" & mode)
            printer.USBPosPrint(mode, device, bonText, 3, If(mode = 1, "V0;Kasse1;Kassenbeleg-V1;Beleg^2.50_0.00_0.00_0.00_0.00^2.50:Bar", ""))
            Dim data As Byte() = File.ReadAllBytes(device)
            Dim text As String = Encoding.GetEncoding("iso-8859-1").GetString(data)
            Console.WriteLine($"USBPosPrint Modus {mode}: {data.Length} Bytes an {Path.GetFileName(device)}, Anfang {Hex(data, 0, 8)}, Ende {Hex(data, data.Length - 8, 8)}")
            Console.WriteLine($"  Text enthalten: {text.Contains("Summe EUR")}, Schnitt ESC i: {text.Contains(Chr(27) & "i")}, Bild ESC *: {text.Contains(Chr(27) & "*")}, Schublade ESC p: {text.Contains(Chr(27) & "p")}")
        Next

        ' Das Kartenterminal-Programm ist ein Host: hier ein Skript, das eine Sekunde arbeitet und eine Datei schreibt
        Dim zvt As String = Path.Combine(baseDir, "EasyZVT.sh")
        File.WriteAllText(zvt, "#!/bin/sh" & vbLf & "sleep 1" & vbLf & "echo bezahlt > ""$(dirname ""$0"")/zvt.txt""" & vbLf)
        Process.Start("chmod", "+x """ & zvt & """").WaitForExit()
        Dim started As DateTime = Now
        printer.StartEasyZVT(zvt)
        Console.WriteLine($"StartEasyZVT: nach {(Now - started).TotalSeconds:0.0} s zurück, zvt.txt: {File.Exists(Path.Combine(baseDir, "zvt.txt"))}")
    End Sub

    Private Function Hex(data As Byte(), start As Integer, count As Integer) As String
        Return BitConverter.ToString(data, Math.Max(start, 0), Math.Min(count, data.Length))
    End Function

End Module

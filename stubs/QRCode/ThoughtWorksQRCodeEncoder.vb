' Stand-in for ThoughtWorks.QRCode.Codec.QRCodeEncoder (the QR code library that 003_CustomerScreen
' calls; not served on NuGet): only the members the caller uses, the encoding done by QRCoder.
Namespace ThoughtWorks.QRCode.Codec

    Public Class QRCodeEncoder

        ''' <summary>Pixels per module.</summary>
        Public Property QRCodeScale As Integer = 4

        ''' <summary>Symbol version 1-40; 0 picks the smallest that holds the text.</summary>
        Public Property QRCodeVersion As Integer = 0

        Public Function Encode(content As String) As Bitmap
            Dim version As Integer = If(QRCodeVersion > 0, QRCodeVersion, -1)
            Using generator As New QRCoder.QRCodeGenerator()
                Using data = generator.CreateQrCode(content, QRCoder.QRCodeGenerator.ECCLevel.M, False, False,
                                                   QRCoder.QRCodeGenerator.EciMode.Default, version)
                    Using qr As New QRCoder.QRCode(data)
                        Return qr.GetGraphic(QRCodeScale)
                    End Using
                End Using
            End Using
        End Function

    End Class

End Namespace

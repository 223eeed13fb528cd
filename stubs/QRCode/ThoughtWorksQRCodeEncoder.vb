' Stand-in for ThoughtWorks.QRCode.Codec.QRCodeEncoder (the QR code library that 003_CustomerScreen
' calls; not served on NuGet): only the members the caller uses, the encoding done by QRCoder.
Namespace ThoughtWorks.QRCode.Codec

    Public Class QRCodeEncoder

        ''' <summary>Pixels per module.</summary>
        Public Property QRCodeScale As Integer = 4

        ''' <summary>Symbol version 1-40; 0 picks the smallest that holds the text.</summary>
        Public Property QRCodeVersion As Integer = 0

        Public Function Encode(content As String) As Bitmap
            Return Draw(content, QRCoder.QRCodeGenerator.ECCLevel.M, False, QRCodeVersion, QRCodeScale)
        End Function

        ''' <summary>The code drawn by QRCoder (also for MessagingToolkit's encoder stand-in).</summary>
        Friend Shared Function Draw(content As String, ecc As QRCoder.QRCodeGenerator.ECCLevel, utf8 As Boolean, version As Integer, scale As Integer) As Bitmap
            Using generator As New QRCoder.QRCodeGenerator()
                Using data = generator.CreateQrCode(content, ecc, utf8, False,
                                                   QRCoder.QRCodeGenerator.EciMode.Default, If(version > 0, version, -1))
                    Using qr As New QRCoder.QRCode(data)
                        Return qr.GetGraphic(scale)
                    End Using
                End Using
            End Using
        End Function

    End Class

End Namespace

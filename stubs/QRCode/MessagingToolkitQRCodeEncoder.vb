' Stand-in for MessagingToolkit.QRCode.Codec.QRCodeEncoder (the QR code library that 002_FenlaVex's
' BonPrinter calls; not served on NuGet): only the members the caller uses, the encoding done by QRCoder.
Namespace MessagingToolkit.QRCode.Codec

    Public Class QRCodeEncoder

        Public Enum ENCODE_MODE
            [BYTE]
        End Enum

        Public Enum ERROR_CORRECTION
            M
        End Enum

        ''' <summary>Character set of the text in byte mode, e.g. "UTF-8".</summary>
        Public Property CharacterSet As String = "ISO-8859-1"

        Public Property QRCodeEncodeMode As ENCODE_MODE = ENCODE_MODE.BYTE

        ''' <summary>Symbol version 1-40; 0 picks the smallest that holds the text.</summary>
        Public Property QRCodeVersion As Integer = 0

        Public Property QRCodeErrorCorrect As ERROR_CORRECTION = ERROR_CORRECTION.M

        ''' <summary>The code drawn with 4 pixels per module (as ThoughtWorks' encoder draws it).</summary>
        Public Function Encode(content As String) As Bitmap
            Dim utf8 As Boolean = String.Equals(CharacterSet, "UTF-8", StringComparison.OrdinalIgnoreCase)
            Dim ecc = CType([Enum].Parse(GetType(QRCoder.QRCodeGenerator.ECCLevel), QRCodeErrorCorrect.ToString()), QRCoder.QRCodeGenerator.ECCLevel)
            Return Global.ThoughtWorks.QRCode.Codec.QRCodeEncoder.Draw(content, ecc, utf8, QRCodeVersion, 4)
        End Function

    End Class

End Namespace

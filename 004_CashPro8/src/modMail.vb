' Builds an Outlook mail through late-bound COM automation, so no Outlook reference is needed at
' compile time, then either shows it or sends it. Empty attachment paths are skipped, and any
' error is passed to Fehlerbehandlung instead of being rethrown.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO

Module modMail

    Public Sub SendMailOutlook(ByVal mailTo As String, ByVal mailCC As String, ByVal mailBCC As String, ByVal mailBetreff As String, ByVal mailNachricht As String, ByVal mailAttach As String, ByVal mailAttach1 As String, ByVal Anzeigen As Boolean)
        'M$-Outlook Email versenden
        Try
            Dim outlookApp As Object
            Dim olMail As Object
            outlookApp = CreateObject("Outlook.Application")
            olMail = outlookApp.CreateItem(0) '0 = CreateMailItem
            olMail.To = mailTo
            olMail.CC = mailCC
            olMail.BCC = mailBCC
            olMail.Subject = mailBetreff
            olMail.Body = mailNachricht

            If mailAttach <> "" Then
                olMail.Attachments.Add(mailAttach)

            End If
            If mailAttach1 <> "" Then
                olMail.Attachments.Add(mailAttach1)

            End If
            ' With Anzeigen True the mail is only shown for the user to edit and send; otherwise
            ' it goes out at once.
            If Anzeigen = True Then
                olMail.Display
            Else
                olMail.Send
            End If
            olMail = Nothing

            ' Only the first attachment file is removed afterwards, to the recycle bin; the second
            ' stays on disk.
            If File.Exists(mailAttach) Then
                My.Computer.FileSystem.DeleteFile(mailAttach, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin)
            End If

        Catch ex As Exception
            Fehlerbehandlung(Now, ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

End Module

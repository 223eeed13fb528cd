' Mirrors a cash register on a customer-facing screen, driven entirely by JSON files dropped into
' the folder returned by modAllgemein.GetPath. The FileSystemWatcher passes each changed file to
' InputParsen, which reads it, skips an exact repeat of the previous file and text, and dispatches
' on its numeric "code" field. Codes 1 to 4 add, edit, delete or clear grid rows. Codes 5 to 7
' open the Refund_QRURL MDI child, draw a QR code into it, or close it. Every grid change ends in
' RefreshTotalSum. When a screen image is configured, either that image or the three panels are
' visible, never both.
Imports System.IO
Imports System.Text
Imports System.Web.Script.Serialization
Imports Microsoft.Win32

Partial Public Class Customer_Display

    Private Const userRoot As String = "HKEY_CURRENT_USER"
    Private Const subkey As String = "Software"
    ''' <summary>
    ''' Full registry path under HKEY_CURRENT_USER, in the form Registry.GetValue expects; it holds
    ''' the Modus, HeaderLogo and ScreenLogo values.
    ''' </summary>
    Private Const keyName As String = userRoot & "\" & subkey & "\ZalveLio\CashPro\8.0\CustomerScreen"
    ''' <summary>
    ''' Path and full text of the last file that InputParsen accepted; they are compared against
    ''' each new event to drop duplicates.
    ''' </summary>
    Private sLastFile As String, sLastJson As String
    ''' <summary>
    ''' Selects the greeting label text in FGreetingText: 1 is the welcome text and 2 is the
    ''' after-purchase text.
    ''' </summary>
    Public Enum WelcomeText
        Begruessung = 1
        NachKauf = 2
    End Enum

    Public Sub New()
        Try
            InitializeComponent()
            ' The filter goes first: Mono's running watcher keeps the filter it had when the path was set.
            Me.FileSystemWatcher.Filter = "*.json"
            Me.FileSystemWatcher.Path = modAllgemein.GetPath

            ' The greeting is set before any file arrives, so the screen is never blank at start.
            FGreetingText(WelcomeText.Begruessung)
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' The watcher has SynchronizingObject set to the form, so this handler runs on the UI thread.
    ''' One write can raise several Changed events; InputParsen takes the same file with the same text only once.
    ''' </summary>
    Private Sub FileSystemWatcher_Changed(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs) Handles FileSystemWatcher.Changed
        Try
            InputParsen(e.FullPath)
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Alle einstellungen die zum Start geladen werden müssen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks> 
    Private Sub Customer_Display_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            MDIBGColor()

            LoadGraficFiles()

            ' Mode 1 forces a fixed window on the current screen; any other value, including 0
            ' when the value is absent, tries for a second monitor.
            If CustomerScreen_Registry() = 1 Then
                Me.WindowState = FormWindowState.Normal
                Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Else
                Dim myScreen As Screen = Nothing
                ' At least two screens are needed. The form moves to the first screen in
                ' AllScreens that is not the primary screen.
                If Screen.AllScreens.GetUpperBound(0) > 0 Then
                    myScreen = Screen.AllScreens.FirstOrDefault(Function(s) Not s.Primary)
                End If

                If myScreen IsNot Nothing Then
                    Me.Location = myScreen.Bounds.Location
                    Me.WindowState = FormWindowState.Maximized
                Else
                    Me.WindowState = FormWindowState.Normal
                    Me.FormBorderStyle = FormBorderStyle.FixedDialog
                End If
            End If

            ' Runs after the window state is set, and before the image is sized to Me.Width and
            ' Me.Height, so the image covers the final form size.
            Me.GridView_Design()

            ' With a screen image, the idle view shows only the picture; the first added row (code
            ' 1) swaps the panels back in through BackgroundImage_Show.
            If Me.PicScreenBack.Image IsNot Nothing Then
                Me.PicScreenBack.Visible = True
                Me.PicScreenBack.Left = 0
                Me.PicScreenBack.Top = 0
                Me.PicScreenBack.Width = Me.Width
                Me.PicScreenBack.Height = Me.Height

                Me.PanelHead.Visible = False
                Me.PanelFoot.Visible = False
                Me.PanelMain.Visible = False
            Else
                Me.PicScreenBack.Visible = False
            End If

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    Private Function CustomerScreen_Registry() As Int16
        Dim iModus As Int16 = 0
        Try
            ' GetValue returns Nothing when the key is missing; in VB, Nothing compares equal to
            ' "", so the mode stays 0 in that case.
            Dim sValue As String = Registry.GetValue(keyName, "Modus", "")
            If sValue <> "" Then
                ' A non-numeric value throws here; the catch reports it and mode 0 is returned.
                iModus = Convert.ToInt16(sValue)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
        Return iModus
    End Function

    Private Sub LoadGraficFiles()
        Try
            ' Each image path is loaded only if it is set and the file exists, so a missing file
            ' leaves that picture empty rather than failing.
            Dim sLogo As String = Registry.GetValue(keyName, "HeaderLogo", "")
            If sLogo <> "" Then
                If File.Exists(sLogo) Then
                    Me.PicLogo.Image = Image.FromFile(sLogo)
                End If
            End If

            sLogo = Registry.GetValue(keyName, "ScreenLogo", "")
            If sLogo <> "" Then
                If File.Exists(sLogo) Then
                    Me.PicScreenBack.Image = Image.FromFile(sLogo)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing without a screen image, so the panels stay visible permanently in that setup;
    ''' the Visible checks make repeated calls harmless.
    ''' </summary>
    Private Sub BackgroundImage_Show(ByVal bVisible As Boolean)
        Try
            If Me.PicScreenBack.Image Is Nothing Then
                Exit Sub
            End If

            If bVisible Then
                If Me.PicScreenBack.Visible = False Then
                    Me.PicScreenBack.Visible = True
                    Me.PanelHead.Visible = False
                    Me.PanelFoot.Visible = False
                    Me.PanelMain.Visible = False
                End If
            Else
                If Me.PicScreenBack.Visible Then
                    Me.PicScreenBack.Visible = False
                    Me.PanelHead.Visible = True
                    Me.PanelFoot.Visible = True
                    Me.PanelMain.Visible = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Assumes the designer defined at least four columns: quantity, title, unit price, and line
    ''' total. Columns 2 and 3 are right-aligned for amounts, and the fixed widths add up to 940
    ''' pixels.
    ''' </summary>
    Private Sub GridView_Design()
        Try
            With Me.DGView
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .ColumnHeadersHeight = 35
                .EnableHeadersVisualStyles = False
                .RowHeadersVisible = False
                .Columns(0).Width = 100
                .Columns(1).Width = 510
                .Columns(2).Width = 150
                .Columns(2).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(3).Width = 180
                .Columns(3).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
                .Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                ' The grid background, header cells and (in CellFormatting) every cell copy
                ' PanelMain's color, so the grid blends into the panel.
                .BackgroundColor = Color.FromArgb(Me.PanelMain.BackColor.A, Me.PanelMain.BackColor.R,
                                                  Me.PanelMain.BackColor.G, Me.PanelMain.BackColor.B)
                .BorderStyle = BorderStyle.None

                .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
                .CellBorderStyle = DataGridViewCellBorderStyle.None
                ' With scroll bars hidden, DataGridRow_Add scrolls to the newest row itself.
                .ScrollBars = ScrollBars.None

                Dim ch As DataGridViewCellStyle = .ColumnHeadersDefaultCellStyle
                ch.BackColor = Color.FromArgb(Me.PanelMain.BackColor.A, Me.PanelMain.BackColor.R,
                                              Me.PanelMain.BackColor.G, Me.PanelMain.BackColor.B)
                ch.ForeColor = Color.DimGray
                ch.Font = New Font("Segoe UI", 12, FontStyle.Regular)
                ch = Nothing

                Dim rC As DataGridViewCellStyle = .RowsDefaultCellStyle
                rC.Font = New Font("Segoe UI", 14, FontStyle.Regular)
                rC = Nothing

                ' Starts with an empty grid, so row indexes from the register begin at 0.
                .Rows.Clear()
            End With

            Me.TxtTotal.BackColor = Color.FromArgb(Me.PanelFoot.BackColor.A, Me.PanelFoot.BackColor.R,
                                                   Me.PanelFoot.BackColor.G, Me.PanelFoot.BackColor.B)
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Farbe der Errow überschreiben
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">A <see cref="DataGridViewCellFormattingEventArgs"></see> that 
    ''' contains the event data.</param>
    ''' <remarks></remarks>
    Private Sub DGView_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DGView.CellFormatting

        ' Applied on every format pass, so every cell draws with the panel color and black text.
        e.CellStyle.BackColor = Color.FromArgb(Me.PanelMain.BackColor.A, Me.PanelMain.BackColor.R,
                                               Me.PanelMain.BackColor.G, Me.PanelMain.BackColor.B)
        e.CellStyle.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' nRow is not used; the row is always appended at the end. newRow is the row count before
    ''' Rows.Add, which becomes the new row's index.
    ''' </summary>
    Private Sub DataGridRow_Add(nRow As Integer, Menge As String, Title As String, EP As String, Total As String)
        Try
            Dim newRow As Integer
            With Me.DGView
                newRow = .RowCount
                .Rows.Add()
                .Rows(newRow).Cells(0).Value = Menge
                .Rows(newRow).Cells(1).Value = Title
                .Rows(newRow).Cells(2).Value = EP
                .Rows(newRow).Cells(3).Value = Total

                ' Scrolls so the last row is visible, since the user cannot scroll.
                .FirstDisplayedCell = .Rows(.RowCount - 1).Cells(0)
                'Alle Marierungen löschen
                .ClearSelection()
            End With
            RefreshTotalSum()
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    Private Sub DataGridRow_Edit(nRow As Integer, Menge As String, Title As String, EP As String, Total As String)
        Try
            With Me.DGView
                .Rows(nRow).Cells(0).Value = Menge
                .Rows(nRow).Cells(1).Value = Title
                .Rows(nRow).Cells(2).Value = EP
                .Rows(nRow).Cells(3).Value = Total
            End With

            RefreshTotalSum()
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' An out-of-range nRow throws in RemoveAt; the catch shows the stack trace, and the total is
    ''' not recomputed in that case.
    ''' </summary>
    Private Sub DataGridRow_Delete(nRow As Integer)
        Try
            If Me.DGView.RowCount > 0 Then
                Me.DGView.Rows.RemoveAt(nRow)
                Me.DGView.ClearSelection()
            End If

            RefreshTotalSum()

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Resets to the welcome state after a sale: empty grid, total 0.00, panel, grid and footer
    ''' visible again, any child form closed, and the welcome greeting restored.
    ''' </summary>
    Private Sub DataGrid_Clear()
        Try
            Me.DGView.Rows.Clear()
            RefreshTotalSum()
            Me.PanelMain.Visible = True
            Me.DGView.Visible = True
            FooterLabel_Visible(True)
            If Me.ActiveMdiChild Is Nothing = False Then
                Me.ActiveMdiChild.Close()
            End If

            FGreetingText(WelcomeText.Begruessung)
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Only acts while a child form is open; with no child, nothing changes, including the
    ''' greeting.
    ''' </summary>
    Private Sub Cash_Cancel()
        Try
            If Me.ActiveMdiChild Is Nothing = False Then
                Me.ActiveMdiChild.Close()
                Me.PanelMain.Visible = True
                Me.DGView.Visible = True
                FooterLabel_Visible(True)
                FGreetingText(WelcomeText.Begruessung)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Opens Refund_QRURL as an MDI child laid over PanelMain and shows the payment summary. The
    ''' child's top is raised by PanelHead's height so it starts where the header begins.
    ''' </summary>
    Private Sub CashRefund(cTotal As Decimal, sPaymenttype As String, cGetMoney As Decimal)
        Try
            Dim sImageFile As String = Nothing
            Dim newMDIChild As New Refund_QRURL
            newMDIChild.MdiParent = Me
            newMDIChild.StartPosition = FormStartPosition.Manual
            newMDIChild.Location = New Point(Me.PanelMain.Location.X, Me.PanelMain.Location.Y - Me.PanelHead.Height)
            newMDIChild.Width = Me.PanelMain.Width
            newMDIChild.Height = Me.PanelMain.Height

            ' green_logo.png is looked up in the same folder the watcher observes; without it, the
            ' QRURL picture keeps its designer image.
            sImageFile = GetPath() & "green_logo.png"
            If File.Exists(sImageFile) Then
                newMDIChild.QRURL.ImageLocation = sImageFile
            End If
            newMDIChild.Show()
            newMDIChild.Activate()

            newMDIChild.TxtTotal.Text = Format(cTotal, "C2")
            newMDIChild.LblZahlungsart.Text = sPaymenttype
            newMDIChild.TxtGet.Text = Format(cGetMoney, "C2")

            ' The amounts are read back from the C2-formatted text, so the change shown is
            ' computed from the displayed values. For example, total 12.30 and given 20.00 give a
            ' refund of 7.70.
            Dim cMoney As Decimal = newMDIChild.TxtGet.Text
            Dim cTotalShown As Decimal = newMDIChild.TxtTotal.Text

            newMDIChild.TxtRefund.Text = Format(cMoney - cTotalShown, "C2")
            Me.DGView.Visible = False

            Me.PanelMain.Visible = False
            Me.FooterLabel_Visible(False)
            ' The grid and footer are hidden while the child is shown; DataGrid_Clear or
            ' Cash_Cancel restores them.
            FGreetingText(WelcomeText.NachKauf)
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    Private Sub RefreshTotalSum()
        Try
            Dim nRow As Integer = 0
            Dim cTotalSum As Decimal = 0

            ' nRow walks in step with the For Each, so it addresses the same row as dr. Column 3
            ' holds N2 strings, which are converted implicitly to Decimal.
            For Each dr As DataGridViewRow In Me.DGView.Rows
                cTotalSum += Me.DGView.Rows(nRow).Cells(3).Value
                nRow += 1
            Next
            ' Example: line totals "1.50" and "2.25" give "3.75"; an empty grid gives "0.00".
            Me.TxtTotal.Text = Format(cTotalSum, "N2")
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Needs an open child that has a PanelEKaBS control holding a QRURL PictureBox, such as the
    ''' one CashRefund opens. With no child open, nothing happens.
    ''' </summary>
    Private Sub CreateQRCode(sQRCode As String)
        Try
            Dim encoder As ThoughtWorks.QRCode.Codec.QRCodeEncoder = New ThoughtWorks.QRCode.Codec.QRCodeEncoder()
            Dim cImage As Image
            Dim cBitmap As Bitmap

            Dim myMDI As Form = Me.ActiveMdiChild
            If (myMDI IsNot Nothing) Then
                ' A missing control name leaves PicBox as Nothing, and the assignments below then
                ' throw into the catch.
                Dim PicBox As PictureBox = myMDI.Controls("PanelEKaBS").Controls("QRURL")
                encoder.QRCodeScale = 4    ' Größe
                encoder.QRCodeVersion = 0  ' Length
                cImage = encoder.Encode(sQRCode)
                cBitmap = New Bitmap(cImage)
                ' The image is written to the working directory and both bitmaps are disposed
                ' before the PictureBox loads the file by path.
                cBitmap.Save("qrimage.jpg")
                cBitmap.Dispose()
                cImage.Dispose()

                PicBox.ImageLocation = "qrimage.jpg"

                PicBox.Visible = True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub


    Private Sub InputParsen(sFilename As String)
        Try
            Dim cAmount As Decimal = Nothing
            Dim sTitle As String = Nothing
            Dim sEP As String = "0"
            Dim sTotal As String = "0"
            Dim nRow As Integer = 0
            Dim sAmount As String
            Dim iDecimals As Int16 = 3
            Dim sPaymenttype As String = Nothing
            Dim cGet As Decimal = Nothing
            Dim cTotal As Decimal = Nothing
            Dim sQRCode As String = Nothing

            If File.Exists(sFilename) = False Then
                Exit Sub
            End If

            ' The file is read whole as code page 1252 and closed before parsing. The register
            ' writes the next update to the same path.
            Dim rJSON As New StreamReader(sFilename, System.Text.Encoding.GetEncoding(1252))
            Dim sJsonString As String = rJSON.ReadToEnd
            rJSON.Close()
            ' Identical content at the same path is ignored. A different file, or changed text, is
            ' processed even if it repeats an earlier one.
            If sFilename = sLastFile AndAlso sJsonString = sLastJson Then
                Exit Sub
            End If
            ' The cache is updated before parsing, so a file that fails to parse is not retried
            ' unless its text changes.
            sLastFile = sFilename
            sLastJson = sJsonString

            ' A JSON object comes back as a string-keyed dictionary; a missing key throws and is
            ' reported by the catch.
            Dim oJson = New JavaScriptSerializer().Deserialize(Of Object)(sJsonString)
            Dim iCode As Integer = oJson("code")

            ' Codes 1 and 2 carry a full line; rowid is 1-based and converted to a 0-based grid
            ' index.
            If iCode <= 2 Then
                cAmount = oJson("quantity")
                sTitle = oJson("title")
                sEP = Format(oJson("ep"), "N2")
                sTotal = Format(oJson("sum"), "N2")
                nRow = oJson("rowid") - 1
            End If

            ' Delete and clear send rowid too; a rowid of 0 is kept as 0 instead of becoming -1.
            If iCode > 2 And iCode < 5 Then
                nRow = oJson("rowid")
                If nRow > 0 Then
                    nRow = nRow - 1
                End If
            End If

            ' Codes 5 and above read all four payment keys, so code 6 and 7 files must also
            ' contain total, paymenttype, get and qrcode.
            If iCode >= 5 Then
                cTotal = oJson("total")
                sPaymenttype = oJson("paymenttype")
                cGet = oJson("get")
                sQRCode = oJson("qrcode")
            End If

            ' Trims up to three trailing zeros from the quantity. For 2.5, "2.500" becomes "2.50"
            ' and then "2.5", so it is shown with N1. For 3, all three zeros go, and it is shown
            ' with N0 as "3". Codes above 2 leave cAmount at 0, which gives "0".
            If cAmount <> 0 Then
                sAmount = Format(cAmount, "N3")
                For n = 1 To 3
                    If Microsoft.VisualBasic.Strings.Right(sAmount, 1) = 0 Then
                        sAmount = Microsoft.VisualBasic.Strings.Left(sAmount, Len(sAmount) - 1)
                        iDecimals -= 1
                    End If
                Next
                sAmount = Format(cAmount, "N" & iDecimals)
            Else
                sAmount = "0"
            End If

            ' Codes outside 1 to 7 pass parsing but match no case, so nothing on screen changes.
            Select Case iCode
                Case 1
                    BackgroundImage_Show(False)
                    DataGridRow_Add(0, sAmount, sTitle, sEP, sTotal)
                Case 2
                    DataGridRow_Edit(nRow, sAmount, sTitle, sEP, sTotal)
                Case 3
                    DataGridRow_Delete(nRow)
                Case 4
                    DataGrid_Clear()
                    ' After clearing, the idle image returns only if one was configured.
                    BackgroundImage_Show(True)
                Case 5
                    CashRefund(cTotal, sPaymenttype, cGet)
                Case 6
                    CreateQRCode(sQRCode)
                Case 7
                    Cash_Cancel()
            End Select


        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the total label and its value together.
    ''' </summary>
    Private Sub FooterLabel_Visible(bolVisible As Boolean)
        Try
            Me.LblSum.Visible = bolVisible
            Me.TxtTotal.Visible = bolVisible
        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Hintergrundfarbe im MDIChild überschreiben, da diese automatisch Weiss ist.
    ''' Aus irgenwelchen Gründen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MDIBGColor()
        Dim ctrl As Control
        For Each ctrl In Me.Controls
            Try
                Dim mdiCL As MdiClient = ctrl
                mdiCL.BackColor = Me.PanelMain.BackColor
            Catch exc As InvalidCastException
                ' Catch and ignore the error if casting failed.
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Values other than the two WelcomeText members leave the label unchanged.
    ''' </summary>
    Private Sub FGreetingText(iID As Int16)

        Try
            Select Case iID
                Case WelcomeText.Begruessung
                    Me.LblGreeting.Text = "Herzlich Willkommen"
                Case WelcomeText.NachKauf
                    Me.LblGreeting.Text = "Vielen Dank"
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.StackTrace)
        End Try
    End Sub


    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click

        ' Opens the refund child with zero amounts and the payment type text "test".
        Me.CashRefund(0, "test", 0)
    End Sub
End Class

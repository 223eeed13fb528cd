Imports System.Data.OleDb

Public Class frmKassenwechsel

    ''' <summary>
    ''' Set only in btnUebernehmen_Click, so after a close with Cancel it stays 0 and
    ''' strPCNameChange stays Nothing.
    ''' </summary>
    Private iKassenIDNr As Integer = 0
    Private strPCNameChange As String = Nothing

    ''' <summary>
    ''' KassenNr der gewählten bisherigen Kasse; 0, wenn eine neue Kasse eingerichtet wird
    ''' </summary>
    Public ReadOnly Property KassenIDNr() As Integer
        Get
            Return iKassenIDNr
        End Get
    End Property

    ''' <summary>
    ''' PC-Kennung (PCID) der gewählten bisherigen Kasse
    ''' </summary>
    Public ReadOnly Property PCNameChange() As String
        Get
            Return strPCNameChange
        End Get
    End Property

    Private Sub frmKassenwechsel_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim dbReader As OleDbDataReader

        Try
            ' If the backend cannot be opened the list stays empty and no row can be selected.
            If DatDatenCon_Open(frmProgStart.FirstDBSave) = False Then Exit Sub
            ' Each row becomes one item with the columns KassenNr, PCID, KassenID in that order;
            ' btnUebernehmen_Click reads the item text and SubItems(1) by that position.
            Dim cmdKassen As New OleDbCommand("SELECT tblOptionen_User.KassenNr, tblOptionen_User.PCID, tblOptionen_User.KassenID FROM tblOptionen_User ORDER BY tblOptionen_User.KassenNr;", conDatDaten)
            dbReader = cmdKassen.ExecuteReader
            While dbReader.Read
                Dim lvKasse As New ListViewItem(dbReader("KassenNr").ToString)
                lvKasse.SubItems.Add(dbReader("PCID").ToString)
                lvKasse.SubItems.Add(dbReader("KassenID").ToString)
                lvKassen.Items.Add(lvKasse)
            End While
            dbReader.Close()

        Catch ex As Exception
            Call Fehlerbehandlung(Now, ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub lvKassen_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvKassen.SelectedIndexChanged
        ' Taking over is possible only while a row is selected.
        btnUebernehmen.Enabled = lvKassen.SelectedItems.Count > 0
    End Sub

    ' Bisherige Kasse auf diesen PC übernehmen
    Private Sub btnUebernehmen_Click(sender As Object, e As EventArgs) Handles btnUebernehmen.Click
        If lvKassen.SelectedItems.Count = 0 Then Exit Sub
        ' Val reads the leading number of the KassenNr text, so "12" gives 12, while an empty or
        ' non-numeric text gives 0, the same value that marks a new register.
        iKassenIDNr = CInt(Val(lvKassen.SelectedItems(0).Text))
        strPCNameChange = lvKassen.SelectedItems(0).SubItems(1).Text
        ' OK tells the caller to read KassenIDNr and PCNameChange; btnNeueKasse_Click answers
        ' Cancel instead.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ' Neue Kasse auf diesem PC einrichten
    Private Sub btnNeueKasse_Click(sender As Object, e As EventArgs) Handles btnNeueKasse.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class

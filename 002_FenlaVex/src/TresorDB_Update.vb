Imports System.Data.OleDb
Imports System.IO
''' <summary>
''' ComClass exposes the class and its public members to COM, using the three GUID constants below
''' as the class, interface and events identifiers. The public fields, properties and methods
''' therefore form the COM-visible surface.
''' </summary>
<ComClass(TresorDB_Update.ClassId, TresorDB_Update.InterfaceId, TresorDB_Update.EventsId)>
Public Class TresorDB_Update

#Region "COM-GUIDs"
    ''' <summary>
    ''' These are fixed COM identifiers. Changing any of them registers a different COM class or
    ''' interface, so clients bound to the old identifiers no longer resolve to this class.
    ''' </summary>
    Public Const ClassId As String = "3954EC2A-C940-41E0-986C-811AA12CBFAF"
    Public Const InterfaceId As String = "384D1437-CB2B-4E0F-A971-D34508F7778A"
    Public Const EventsId As String = "47C0B856-00B0-45EC-B9E0-C88A22BA5B02"
#End Region

#Region "Klassendeklaration"
    ''' <summary>
    ''' Keyed collection of InitUpdateClass items that Update_UserIDKorrektur consumes.
    ''' ColUpdate_New replaces it with an empty collection and ColUpdate_Fill appends to it.
    ''' </summary>
    Public colUpdate As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Working list that is filled and read inside Tresor_Update2022, Tresor_Update2023 and
    ''' Tresor_Update2024. Items are keyed by a running counter rendered as text, so the keys start
    ''' at "1". Tresor_Update2023 and Tresor_Update2024 replace it with a new collection first.
    ''' Tresor_Update2022 does not, so it expects the list to be empty on entry.
    ''' </summary>
    Private colTresorAbgleich As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Keyed collection of PC index and KassenID pairs, built by ColKassenID_Fill.
    ''' Tresor_Update2032 applies it to tblTageabschluss rows, matching on PCID.
    ''' </summary>
    Public colKassenID As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Keyed collection of InitColTaxCheck items, built by ColTaxCheck_Fill from the current
    ''' KassenID, TaxTresorID and UmsatzID values.
    ''' </summary>
    Public colTaxCheck As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection

    ''' <summary>
    ''' Staging fields set through the write-only properties at the end of the class. The Fill
    ''' methods copy their current values into a new item, so each value must be set before the Fill
    ''' call it belongs to. A value also stays in place for later calls until it is overwritten.
    ''' </summary>
    Private UmsatzIDValue As String
    Private UserIDValue As Integer
    Private KassenIDValue As String
    Private PCIndexValue As String
    ''' <summary>
    ''' Starts at 0, so a ColTaxCheck_Fill call made before TaxTresorID is ever set stores 0.
    ''' </summary>
    Private TaxTresorIDValue As Integer = 0

    ''' <summary>
    ''' Discards all queued user corrections by replacing colUpdate with an empty collection. Call
    ''' it before a new batch, so that Update_UserIDKorrektur does not reapply earlier items and
    ''' ColUpdate_Fill does not collide with keys used earlier.
    ''' </summary>
    Public Sub ColUpdate_New()
        colUpdate = New Microsoft.VisualBasic.Collection
    End Sub
    ''' <summary>
    ''' Copies the current UmsatzID and UserID into a new InitUpdateClass item and queues it in
    ''' colUpdate under sID. Because the values are copied at this moment, a caller sets both
    ''' properties, calls this method, and repeats for the next sale.
    ''' </summary>
    Public Sub ColUpdate_Fill(sID As String)
        Try
            Dim iUpdate As New InitUpdateClass
            With iUpdate
                .iUmsatzID = UmsatzIDValue
                .iUserID = UserIDValue
            End With
            ' Collection.Add raises an error when sID is already used as a key. The Catch then
            ' shows the message and this item is not queued, while the items queued earlier
            ' remain.
            colUpdate.Add(iUpdate, sID)
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colUpdate_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the current PCIndex and KassenID into colKassenID under key sID. Tresor_Update2032
    ''' later writes each KassenID into the closings whose PCID equals the paired PC index. A
    ''' duplicate sID makes the Add fail, and the failure is reported in a message box.
    ''' </summary>
    Public Sub ColKassenID_Fill(sID As String)
        Try
            Dim iKassenID As New InitColKassenID
            With iKassenID
                .iPCIndex = PCIndexValue
                .iKassenID = KassenIDValue
            End With
            colKassenID.Add(iKassenID, sID)
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colKassenID_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the current KassenID, TaxTresorID and UmsatzID into colTaxCheck under key sID. As in
    ''' the other Fill methods, a duplicate key is reported and the item is skipped.
    ''' </summary>
    Public Sub ColTaxCheck_Fill(sID As String)
        Try
            Dim iTaxCheck As New InitColTaxCheck
            With iTaxCheck
                .iKassenID = KassenIDValue
                .iTaxTresorID = TaxTresorIDValue
                .iUmsatzID = UmsatzIDValue
            End With
            colTaxCheck.Add(iTaxCheck, sID)
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - ColTaxCheck_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Writes each queued UserID onto the tblUmsatz row with the matching Umsatz_ID in the backend
    ''' at sBackendDB. One command object is reused: for every item its text is reset and its
    ''' parameters are rebuilt. The batch therefore runs as a series of single-row updates on one
    ''' open connection.
    ''' </summary>
    Public Sub Update_UserIDKorrektur(sBackendDB As String)
        Dim MyConnT As New OleDbConnection
        Dim MySqlT As String

        Try
            Dim cmdUpdate As New System.Data.OleDb.OleDbCommand

            ' The backend is opened through the ACE OLE DB provider, using the database password
            ' from application settings. The same connection-string shape is repeated in every
            ' method that touches the backend.
            MyConnT = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendDB & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            MyConnT.Open()
            cmdUpdate.Connection = MyConnT

            ' With an empty colUpdate the loop is skipped, and the method only opens and closes
            ' the connection.
            If colUpdate.Count > 0 Then
                For Each iUpdate As InitUpdateClass In colUpdate
                    MySqlT = "UPDATE tblUmsatz SET tblUmsatz.UserID = @UserID WHERE tblUmsatz.Umsatz_ID = @UmsatzID"
                    cmdUpdate.CommandText = MySqlT
                    ' OLE DB parameters are bound by position, not by name. @UserID must therefore
                    ' be added before @UmsatzID, matching the order of the placeholders in the SQL
                    ' text.
                    cmdUpdate.Parameters.Add(New OleDbParameter("@UserID", iUpdate.iUserID))
                    cmdUpdate.Parameters.Add(New OleDbParameter("@UmsatzID", iUpdate.iUmsatzID))
                    cmdUpdate.ExecuteNonQuery()
                    ' Clearing is required because the same command is reused. Without it, the
                    ' next item would carry four parameters and bind the first two, which hold
                    ' this item's values.
                    cmdUpdate.Parameters.Clear()
                Next
            End If
            MyConnT.Close()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Update_UserIDKorrektur")
        End Try

    End Sub
    ''' <summary>
    ''' Creates the receipt-number table tblBelegNr and the error log table tblUmsatzErrorLog in the
    ''' backend, then seeds tblBelegNr from the counters kept in DatDaten_be.mdb. The counters are
    ''' read first on a separate Jet connection and held in memory; only then does the backend
    ''' connection create the tables. A failing CREATE statement, for example because a table
    ''' already exists, therefore leaves no seed rows written.
    ''' </summary>
    Public Function Tresor_Update2013(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MyPath, mySql As String
        Dim myDSExp As New DataSet
        Dim myDSImp As New DataSet
        Dim myCB As OleDbCommandBuilder
        Dim myDataTable As DataTable
        Dim myNewRow As DataRow
        Dim myOleDBReader As OleDbDataReader
        Dim lAktReNr As Integer
        Dim myCmd As OleDbCommand
        Dim myDa As OleDbDataAdapter
        Dim colRow As DataRow
        Dim Ergebnis As Boolean = False

        Try
            ' DatDaten_be.mdb is expected in the same directory as the backend. GetDirectoryName
            ' drops the file name, and the sibling name is appended after a backslash.
            MyPath = IO.Path.GetDirectoryName(sBackendPath)
            MyPath += "\DatDaten_be.mdb"

            ' The older .mdb file is opened through the Jet 4.0 provider without a password.
            myConn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MyPath & "")

            ' Collects the per-user counters. Each row with AktBonNr greater than zero becomes one
            ' seed row in tblBelegNr further down.
            mySql = "SELECT tblOptionen_User.KassenID, tblOptionen_User.AktBonNr, tblOptionen_User.KassenNr " &
                    "FROM tblOptionen_User WHERE (((tblOptionen_User.AktBonNr)>0));"
            myCmd = New OleDbCommand(mySql, myConn)
            myDa = New OleDbDataAdapter(myCmd)
            myConn.Open()
            ' Fill leaves an already open connection open. The reader that follows can therefore
            ' use the same connection without reopening it.
            myDa.Fill(myDSImp, "tblOptionen_User")

            ' The same command object is reused for the second query; only its text changes.
            mySql = "SELECT tblOptionen.AktReNr FROM tblOptionen WHERE (((tblOptionen.AktReNr)>0));"
            myCmd.CommandText = mySql
            myOleDBReader = myCmd.ExecuteReader
            ' Each row read overwrites lAktReNr, so after the loop it holds the AktReNr of the
            ' last row returned. With no rows it keeps its default of 0, and no extra seed row is
            ' written later.
            Do While myOleDBReader.Read
                If myOleDBReader.HasRows Then
                    lAktReNr = myOleDBReader("AktReNr")
                Else
                    lAktReNr = 0
                End If
            Loop
            ' Both the reader and the connection are closed before the command is moved to the
            ' backend connection below.
            myOleDBReader.Close()
            myConn.Close()

            ' The command is moved to a new backend connection, because the DatDaten_be connection
            ' is already closed.
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myCmd.Connection = myConn
            myConn.Open()
            ' Status defaults to a fixed text and LfdID is an autonumber primary key, so rows
            ' inserted without these values still get a status and a unique number. The Demo
            ' default of 0 means False.
            myCmd.CommandText = "CREATE TABLE tblBelegNr" &
                                " (BelegID Int Default 0, " &
                                "BelegNr Text(30), " &
                                "BelegSelect Byte Default 0, " &
                                "Status Text(50) Default " & Chr(34) & "Beleg-Nummer nicht verarbeitet!" & Chr(34) & ", " &
                                "KassenNr Int Default 0, " &
                                "KassenID Text(50), " &
                                "ErstellDatum Date, " &
                                "Demo YesNo Default 0, " &
                                "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"
            myCmd.ExecuteNonQuery()
            ' Creates separate indexes on BelegID, BelegNr and KassenID. Each CREATE INDEX fails
            ' if an index of that name already exists on the table, and that failure aborts the
            ' rest of the method.
            myCmd.CommandText = "CREATE INDEX BelegID ON tblBelegNr (BelegID);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX BelegNr ON tblBelegNr (BelegNr);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX KassenID ON tblBelegNr (KassenID);"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "CREATE TABLE tblUmsatzErrorLog" &
                                " (BelegNr Text(30), " &
                                "ErrorDescription Memo, " &
                                "ErrorTime Date, " &
                                "ErrorTable Text(50), " &
                                "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"
            ' Error log table keyed by an autonumber. A failure while creating it also stops the
            ' seeding below.
            myCmd.ExecuteNonQuery()

            myDSExp = New DataSet
            ' LfdID is an autonumber that starts above 0 in a fresh table, so this query returns
            ' no rows. It serves only to give the DataTable the table's columns and to let the
            ' command builder derive the INSERT for the rows added below.
            myDa = New OleDbDataAdapter("SELECT * FROM tblBelegNr where LfdID = 0",
                                                myConn)
            ' The command builder generates the INSERT that myDa.Update uses, based on the SELECT
            ' statement. It must exist before Update is called.
            myCB = New OleDbCommandBuilder(myDa)
            myDa.Fill(myDSExp, "DT_Beleg")
            myDataTable = myDSExp.Tables("DT_Beleg")

            ' myDSImp holds only the table filled earlier, so the name test selects that table.
            For Each curDataTable In myDSImp.Tables
                If curDataTable.ToString = "tblOptionen_User" Then
                    For Each myDSRow As DataRow In curDataTable.Rows
                        myNewRow = myDataTable.NewRow
                        ' For each source row, AktBonNr is mapped to BelegID while KassenID and
                        ' KassenNr keep their names, and the fixed values are set on the new row.
                        ' Example: a source row with AktBonNr 120 and KassenNr 2 becomes a
                        ' tblBelegNr row with BelegID 120, KassenNr 2, BelegSelect 0 and Demo
                        ' False.
                        For Each myCol As DataColumn In curDataTable.Columns
                            If myCol.ColumnName = "AktBonNr" Then myNewRow.Item("BelegID") = myDSRow.Item(myCol)
                            If myCol.ColumnName = "KassenID" Then myNewRow.Item("KassenID") = myDSRow.Item(myCol)
                            If myCol.ColumnName = "KassenNr" Then myNewRow.Item("KassenNr") = myDSRow.Item(myCol)
                            myNewRow.Item("Status") = "Datenübernahme zum " & Date.Now.ToShortDateString
                            myNewRow.Item("ErstellDatum") = Date.Now
                            myNewRow.Item("BelegSelect") = 0
                            myNewRow.Item("Demo") = False
                        Next
                        ' Adding the row marks it as Added, which is what makes myDa.Update send
                        ' an INSERT for it.
                        myDataTable.Rows.Add(myNewRow)
                    Next
                End If
            Next
            ' Sends every added row to tblBelegNr in one Update call.
            myDa.Update(myDSExp, "DT_Beleg")

            'AktReNr
            If lAktReNr > 0 Then
                ' When an invoice counter is present, it is stored as one extra row with KassenID
                ' and KassenNr 0 and BelegSelect 1. The BelegSelect value of 1 distinguishes it
                ' from the per-user receipt rows, which carry 0.
                myDSExp = New DataSet
                myDa = New OleDbDataAdapter("SELECT * FROM tblBelegNr where LfdID = 0",
                                                    myConn)
                myCB = New OleDbCommandBuilder(myDa)
                myDa.Fill(myDSExp, "DT_ReNr")
                myDataTable = myDSExp.Tables("DT_ReNr")

                myNewRow = myDataTable.NewRow
                ' BelegID holds the AktReNr of the last tblOptionen row read earlier.
                myNewRow.Item("BelegID") = lAktReNr
                myNewRow.Item("KassenID") = 0
                myNewRow.Item("KassenNr") = 0
                myNewRow.Item("Status") = "Datenübernahme zum " & Date.Now.ToShortDateString
                myNewRow.Item("ErstellDatum") = Date.Now
                myNewRow.Item("BelegSelect") = 1
                myNewRow.Item("Demo") = False
                myDataTable.Rows.Add(myNewRow)
                myDa.Update(myDSExp, "DT_ReNr")

            End If

            myConn.Close()
            ' This line is reached only when every statement above succeeded. The Finally then
            ' closes the backend connection again, which does no harm on a connection that is
            ' already closed.
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2013")
        Finally
            myConn.Close()
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Adds the YesNo column AutoRoundBu to tblUmsatz_Detail. Any failure, including the column
    ''' already existing, leaves the result False.
    ''' </summary>
    Public Function Tresor_Update2014(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSExp As New DataSet
        Dim myDSImp As New DataSet
        Dim Ergebnis As Boolean = False

        Try
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            MySql = "ALTER TABLE tblUmsatz_Detail ADD COLUMN AutoRoundBu YesNo"
            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)


            ' The connection is opened inside the Try, so a missing file or a wrong password also
            ' ends in the message box and a False result.
            myConn.Open()
            'added 4. Februar 2016
            myCmd.ExecuteNonQuery()
            'ended 4.  Februar 2016
            myConn.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2014")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Copies the log table tblDtsProtokoll from DatDaten_be.mdb into DatLog.accdb, then creates
    ''' the daily-closing table tblTageabschluss with its indexes in the backend.
    ''' </summary>
    Public Function Tresor_Update2016(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim MyLogDB As String = Nothing
        Dim Ergebnis As Boolean = False

        Try
            MyLogDB = IO.Path.GetDirectoryName(sBackendPath)
            ' CopyDBTable reports its own failures and its return value is ignored here. A failed
            ' copy, for example because DatLog already has the table, therefore does not stop the
            ' table creation below.
            CopyDBTable(MyLogDB & "\DatDaten_be.mdb", "tblDtsProtokoll", MyLogDB & "\DatLog.accdb", "tblDtsProtokoll")

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            ' Muenze1 to Muenze8 and Schein1 to Schein7 hold integer counts, one per coin or note
            ' slot. The Currency columns hold amounts that default to 0, and TAIndex is the
            ' autonumber primary key.
            MySql = "CREATE TABLE tblTageabschluss" &
                        " (TANr Integer Default 0, " &
                        "PCID Text(50), " &
                        "KBestandAlt Currency Default 0, " &
                        "KBestandNeu Currency Default 0, " &
                        "Tagesdatum Date, " &
                        "Erledigt Byte Default 0, " &
                        "Barverkauf Currency Default 0, " &
                        "BezahlteRechnung Currency Default 0, " &
                        "SonstBareinnahmen Currency Default 0, " &
                        "Barentnahme Currency Default 0, " &
                        "Kassenentnahme Currency Default 0, " &
                        "Sollbestand Currency Default 0, " &
                        "IstBestand Currency Default 0, " &
                        "Kassendifferenz Currency Default 0, " &
                        "EntnahmeBank Currency Default 0, " &
                        "UserID Integer Default 0, " &
                        "Muenze1 Integer Default 0, " &
                        "Muenze2 Integer Default 0, " &
                        "Muenze3 Integer Default 0, " &
                        "Muenze4 Integer Default 0, " &
                        "Muenze5 Integer Default 0, " &
                        "Muenze6 Integer Default 0, " &
                        "Muenze7 Integer Default 0, " &
                        "Muenze8 Integer Default 0, " &
                        "Schein1 Integer Default 0, " &
                        "Schein2 Integer Default 0, " &
                        "Schein3 Integer Default 0, " &
                        "Schein4 Integer Default 0, " &
                        "Schein5 Integer Default 0, " &
                        "Schein6 Integer Default 0, " &
                        "Schein7 Integer Default 0, " &
                        "Kartenzahlungen Currency Default 0, " &
                        "TAHash Text(255), " &
                        "TID Text(25), " &
                        "TAIndex Counter CONSTRAINT PrimaryKey PRIMARY KEY);"

            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)

            myConn.Open()
            myCmd.ExecuteNonQuery()
            ' Non-unique indexes for lookups by PCID, TANr and UserID.
            myCmd.CommandText = "CREATE INDEX PCID ON tblTageabschluss (PCID);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX TANr ON tblTageabschluss (TANr);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX UserID ON tblTageabschluss (UserID);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE UNIQUE INDEX TID ON tblTageabschluss (TID);"
            myConn.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2016")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Adds UmsatzID to tblBelegNr, stamps every existing receipt row with a fixed prefix plus the
    ''' current time, indexes tblTageabschluss.TID and adds the Verified and ErstellArt columns.
    ''' </summary>
    Public Function Tresor_Update2017(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim Ergebnis As Boolean = False

        Try

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            ' New rows get the default text Fehler in UmsatzID. Existing rows are overwritten by
            ' the UPDATE below.
            MySql = "ALTER TABLE tblBelegNr ADD COLUMN UmsatzID Text(50) Default " & Chr(34) & "Fehler" & Chr(34)
            ' Built from Date.Now using the current culture's date format, so the stored text
            ' depends on regional settings. The Belegt prefix is later recognised by the
            ' six-character test in Tresor_Update2033.
            Dim strFill As String = "Belegt ab " & Date.Now
            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)
            myConn.Open()
            myCmd.ExecuteNonQuery()

            ' There is no WHERE clause, so every row in tblBelegNr receives the same text.
            myCmd.CommandText = "UPDATE tblBelegNr SET tblBelegNr.UmsatzID = @UmsatzID;"
            myCmd.Parameters.Add(New OleDbParameter("@UmsatzID", strFill))
            myCmd.ExecuteNonQuery()
            myCmd.Parameters.Clear()

            ' Non-unique index named TID on the TID column. It fails if an index with that name
            ' already exists on tblTageabschluss.
            myCmd.CommandText = "CREATE INDEX TID ON tblTageabschluss (TID);"
            myCmd.ExecuteNonQuery()

            ' Both new columns are added after the index. If the index statement fails, for
            ' example because a TID index already exists, neither column is added.
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN Verified Text(150)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN ErstellArt Byte"
            myCmd.ExecuteNonQuery()

            myConn.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2017")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Adds the Retour flag to sale details, flags exchanges by the prefix of their description,
    ''' creates tblBelegReNr_Error and then archives old sales data.
    ''' </summary>
    Public Function Tresor_Update2019(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim Ergebnis As Boolean = False

        Try

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            ' ADD without the COLUMN keyword is accepted by the Access SQL dialect and has the
            ' same effect as ADD COLUMN.
            MySql = "ALTER TABLE tblUmsatz_Detail ADD Retour YesNo"
            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)

            myConn.Open()
            myCmd.ExecuteNonQuery()

            ' Left(...,10) compares the first ten characters of the article description with the
            ' literal prefix. Only lines whose description begins with exactly that text get
            ' Retour = True; other rows are left unchanged.
            myCmd.CommandText = "UPDATE tblUmsatz_Detail SET tblUmsatz_Detail.Retour = True " &
                                "WHERE (((Left([Artikelbezeichnung],10))='Umtausch -'));"

            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "CREATE TABLE tblBelegReNr_Error" &
                                " (UserName Text(50), " &
                                "Zeitstempel Date, " &
                                "FehlerGrund Text(250), " &
                                "BelegArt Text(20), " &
                                "BelegRe_Tresor Integer Default 0, " &
                                "BelegRe_DB Integer Default 0, " &
                                "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"
            myCmd.ExecuteNonQuery()


            myConn.Close()
            Ergebnis = True

            ' Archiving runs after Ergebnis has been set and catches its own errors, so its
            ' outcome does not change the value returned.
            UmsatzAltDatenArchivieren(sBackendPath)

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2019")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Copies a whole table from another database file into a new table of the target database,
    ''' using a single SELECT ... INTO run on a connection to the target. The [path].[table] syntax
    ''' lets the engine read the source file directly, without a second connection. On any failure,
    ''' for example when the target table already exists, it shows a message and returns False;
    ''' otherwise it returns True.
    ''' </summary>
    Public Function CopyDBTable(SourceDBName As String, SourceTableName As String, TargetDBName As String, TargetTableName As String) As Boolean


        ' The target is opened with the settings password. The source is referenced only by path
        ' inside the statement.
        Dim ConnectionString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" &
                                         TargetDBName & ";Jet OLEDB:Database Password=" &
                                         My.Settings.TresorPassword & ""

        Dim cn As OleDbConnection = New OleDbConnection
        cn.ConnectionString = ConnectionString

        Dim sqlString As String
        Try
            ' The connection is opened inside the Try, so a missing target file or a wrong
            ' password leads to the message box and a False result.
            cn.Open()

            Dim cmdCopy As New System.Data.OleDb.OleDbCommand
            cmdCopy.Connection = cn


            ' SELECT INTO creates TargetTableName with columns taken from the source and copies
            ' every row. The source path is bracketed, so directory names containing spaces still
            ' parse.
            sqlString = "SELECT * INTO " & TargetTableName & " FROM [" & SourceDBName & "].[" & SourceTableName & "]"
            cmdCopy.CommandText = sqlString
            cmdCopy.ExecuteNonQuery()

        Catch ex As OleDbException
            MsgBox(ex.Message, MsgBoxStyle.Critical, "OleDbException")
            Return False
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "OleDbException")
            Return False
        Finally
            ' Finally closes the connection on every path, including the early Return False in the
            ' Catch blocks.
            cn.Close()
        End Try
        cn.Close()
        Return True
    End Function
    ''' <summary>
    ''' Builds the archive database DatUmsatz_Archiv.accdb. It copies every table of
    ''' DatUmsatz_be.mdb and the closing table of DatDaten_be.mdb into the archive, then adds keys,
    ''' indexes and cascading relations there and removes rows outside a date window. The window's
    ''' upper end is the day of the earliest sale already held in DatUmsatz_Tresor.accdb, so the
    ''' archive keeps the history up to that day.
    ''' </summary>
    Private Sub UmsatzAltDatenArchivieren(sDBPath As String)
        Dim myConn As New OleDbConnection
        Dim sqlTable As String

        Try
            Dim MyBasePath As String = System.IO.Path.GetDirectoryName(sDBPath)

            Dim MyImportDBPath As String

            MyImportDBPath = MyBasePath & "\DatUmsatz_be.mdb"
            Dim MyTargetDBPath As String = MyBasePath & "\DatUmsatz_Archiv.accdb"

            ''DatUmsatz_be verschieben
            Dim myCmd As New OleDbCommand
            ' This connection to the source is used only to read its table list. The copies
            ' themselves run on the connections that CopyDBTable opens to the archive.
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyImportDBPath & "")
            myConn.Open()
            myCmd.Connection = myConn

            'Alle DB-Tables einsammeln
            Dim dtSchema As DataTable

            ' The restrictions are catalog, schema, table name and table type. With the type set
            ' to TABLE, only user tables are listed, so system tables are not copied.
            dtSchema = myConn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables,
                  New Object() {Nothing, Nothing, Nothing, "TABLE"})
            Dim myTableName As String
            For Each myRow As Object In dtSchema.Rows
                ' Table_Name is the schema column that holds each table's name.
                myTableName = myRow("Table_Name")
                ' Each table is copied under the same name. CopyDBTable reports a table that
                ' cannot be copied and returns False, and the loop then continues with the next
                ' table.
                CopyDBTable(MyImportDBPath, myTableName, MyTargetDBPath, myTableName)
            Next
            myConn.Close()

            'DatDaten_be verschieben
            MyImportDBPath = MyBasePath & "\DatDaten_be.mdb"
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyImportDBPath & "")
            myConn.Open()
            myCmd.Connection = myConn
            ' Only the daily closings are taken from DatDaten_be.mdb. This table is named
            ' tblTagesabschluss, which differs from the backend's tblTageabschluss.
            CopyDBTable(MyImportDBPath, "tblTagesabschluss", MyTargetDBPath, "tblTagesabschluss")
            myConn.Close()

            Dim sDateMax As String
            Dim sDateMin As String
            'DatUmsatz_Tresor kürzen
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyBasePath & "\DatUmsatz_Tresor.accdb;Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myConn.Open()

            'Finde bereits vorhandenen Umsatz mit dem letzten Datum
            myCmd.CommandText = "SELECT tblUmsatz.Rechnungsdatum FROM tblUmsatz ORDER BY tblUmsatz.Rechnungsdatum;"
            myCmd.Connection = myConn

            Dim myDataReader = myCmd.ExecuteReader
            ' These are the values used when the table is empty: the upper bound becomes today and
            ' the lower bound a fixed literal. Both are wrapped in # so they can be inserted into
            ' Access SQL as date literals.
            sDateMax = "#" & Format(Now.Date(), "yyyy-MM-dd") & "#"
            sDateMin = "#2010-01-01#"
            ' A single Read is enough, because the first row already carries the earliest date.
            myDataReader.Read()
            If myDataReader.HasRows Then
                ' The yyyy-MM-dd format does not depend on regional settings and is read
                ' unambiguously inside # delimiters.
                sDateMax = "#" & Format(myDataReader("Rechnungsdatum"), "yyyy-MM-dd") & "#"
            End If
            myDataReader.Close()
            myConn.Close()

            ' Änderungen in der Datenbank
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyTargetDBPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myCmd.Connection = myConn
            myConn.Open()

            ' Umsatz_ID must become the primary key first, because the foreign keys added below
            ' have to reference a unique column.
            myCmd.CommandText = "ALTER TABLE tblUmsatz ALTER COLUMN Umsatz_ID Text(50) CONSTRAINT Umsatz_ID PRIMARY KEY"
            myCmd.ExecuteNonQuery()

            ' Indexes on the child key columns support the joins and the cascading deletes defined
            ' next.
            myCmd.CommandText = "CREATE INDEX U_ID ON tblUmsatz_Detail (U_ID)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX U_ID ON tblUmsatz_ReDetails (U_ID)"
            myCmd.ExecuteNonQuery()

            ' ON DELETE CASCADE means that the range deletes at the end of this method also remove
            ' the detail and invoice-detail rows of each deleted sale.
            myCmd.CommandText = "ALTER TABLE [tblUmsatz_Detail] ADD CONSTRAINT RS_tblUmsatztblUmsatz_Detail FOREIGN KEY (U_ID) REFERENCES [tblUmsatz](Umsatz_ID) ON DELETE CASCADE;"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE [tblUmsatz_ReDetails] ADD CONSTRAINT RS_tblUmsatztblUmsatz_ReDetails FOREIGN KEY (U_ID) REFERENCES [tblUmsatz](Umsatz_ID) ON DELETE CASCADE;"
            myCmd.ExecuteNonQuery()

            ' Drops copied tables that are not kept in the archive. A missing table raises an
            ' error that ends the method here and skips the remaining keys and deletes.
            myCmd.CommandText = "Drop TABLE tblDummie_UmVerknüpfung;"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "Drop TABLE tblTagesumsatz;"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "Drop TABLE tblReNrnNew;"
            myCmd.ExecuteNonQuery()

            ' Same pattern as for tblUmsatz: the primary key comes first, then the indexes, then
            ' the cascading relations from tblOffeneReArtikel and tblBezahlteRechnungen.
            myCmd.CommandText = "ALTER TABLE tblOffeneRechnungen ALTER COLUMN Offene_ID Text(50) CONSTRAINT Offene_ID PRIMARY KEY"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "CREATE INDEX Off_ID ON tblOffeneReArtikel (Off_ID)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX ID_Offen ON tblBezahlteRechnungen (ID_Offen)"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE [tblOffeneReArtikel] ADD CONSTRAINT RS_tblOffeneRechnungenOffeneArtikel FOREIGN KEY (Off_ID) REFERENCES [tblOffeneRechnungen](Offene_ID) ON DELETE CASCADE;"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE [tblBezahlteRechnungen] ADD CONSTRAINT RS_tblOffeneRechnungenBezahlteRechnung FOREIGN KEY (ID_Offen) REFERENCES [tblOffeneRechnungen](Offene_ID) ON DELETE CASCADE;"
            myCmd.ExecuteNonQuery()

            ' TID becomes the primary key of the archived closings. Duplicate TIDs in the copied
            ' rows make this statement fail, and the deletes below are then skipped.
            myCmd.CommandText = "ALTER TABLE tblTagesabschluss ALTER COLUMN TID Text(25) CONSTRAINT TID PRIMARY KEY"
            myCmd.ExecuteNonQuery()

            ' Format(...,'yyyy-MM-dd') inside CDate strips the time part, so the comparison works
            ' per day. A sale on the boundary day itself stays; only later days are removed. The
            ' second statement removes sales older than the fixed lower bound.
            myCmd.CommandText = "DELETE * FROM tblUmsatz WHERE CDate(Format([Rechnungsdatum],'yyyy-MM-dd')) > " & sDateMax & ";"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "DELETE * FROM tblUmsatz WHERE CDate(Format([Rechnungsdatum],'yyyy-MM-dd')) < " & sDateMin & ";"
            myCmd.ExecuteNonQuery()
            ' The closing table is trimmed to the same window, using Tagesdatum.
            myCmd.CommandText = "DELETE * FROM tblTagesabschluss WHERE CDate(Format([Tagesdatum],'yyyy-MM-dd')) > " & sDateMax & ";"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "DELETE * FROM tblTagesabschluss WHERE CDate(Format([Tagesdatum],'yyyy-MM-dd')) < " & sDateMin & ";"
            myCmd.ExecuteNonQuery()

            myConn.Close()

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - DBTabellen_Lesen")
        End Try
    End Sub
    ''' <summary>
    ''' Adds DBSaveErr to the backend's tblUmsatz and sets it for each sale by comparing detail-line
    ''' counts with DatUmsatz_be.mdb. Sales whose count matches in both databases get False; the
    ''' others get True.
    ''' </summary>
    Public Function Tresor_Update2022(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim MyPath As String
        Dim myDataReader As OleDbDataReader
        Dim lAbstandCounter As Long
        Dim myTresorAbgleich As InitTresorClass
        Dim myCmd As OleDbCommand
        Dim myDa As OleDbDataAdapter
        Dim Ergebnis As Boolean = False

        Try

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            ' A default of -1 is True in Access, so sales inserted later without this column start
            ' out flagged.
            MySql = "ALTER TABLE tblUmsatz ADD COLUMN DBSaveErr YesNo Default -1"

            myCmd = New OleDbCommand(MySql, myConn)
            myDa = New OleDbDataAdapter(myCmd)

            myConn.Open()
            ' Adding a column that already exists raises an error, so running this step again
            ' stops here with False.
            myCmd.ExecuteNonQuery()
            myConn.Close()

            'Tresoranzahl der Detailsätze feststellen
            MyPath = IO.Path.GetDirectoryName(sBackendPath)
            MyPath += "\DatUmsatz_be.mdb"

            myConn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MyPath & "")
            ' For each sale after a fixed cutoff, counts its detail lines in DatUmsatz_be. The
            ' inner join drops sales that have no detail line, so those sales are not collected.
            MySql = "SELECT tblUmsatz.Umsatz_ID, Count(tblUmsatz_Detail.U_ID) AS CountDetail, tblUmsatz.Rechnungsdatum " &
                        "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                        "GROUP BY tblUmsatz.Umsatz_ID, tblUmsatz.Rechnungsdatum " &
                        "HAVING (((tblUmsatz.Rechnungsdatum)>#1/1/2015#));"

            myCmd.CommandText = MySql
            myCmd.Connection = myConn
            myConn.Open()

            ' Each row becomes an InitTresorClass item keyed by a running counter ("1", "2", ...).
            ' Inside the loop the HasRows test is true for every row that is reached.
            myDataReader = myCmd.ExecuteReader
            Do While myDataReader.Read()
                If myDataReader.HasRows Then
                    myTresorAbgleich = New InitTresorClass
                    With myTresorAbgleich
                        .iUmsatzID = myDataReader("Umsatz_ID")
                        .iCountDetail = myDataReader("CountDetail")
                    End With
                    lAbstandCounter += 1
                    ' The keys are the counter's text, so they cannot repeat within one pass over
                    ' an empty collection.
                    colTresorAbgleich.Add(myTresorAbgleich, lAbstandCounter.ToString)
                End If
            Loop
            myDataReader.Close()
            myConn.Close()

            'Alle eingesammelten Datensätze auf Error (-1) setzten
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myCmd.Connection = myConn
            myConn.Open()
            ' First every backend sale is set to True, then only the collected sales are reset to
            ' False, and the later comparison turns mismatches back to True. Example: a backend
            ' sale that is missing from DatUmsatz_be stays True. With an empty collection nothing
            ' is updated.
            If colTresorAbgleich.Count > 0 Then
                myCmd.CommandText = "UPDATE tblUmsatz SET tblUmsatz.DBSaveErr = @SaveErr"
                myCmd.Parameters.Add(New OleDbParameter("@SaveErr", True))
                myCmd.ExecuteNonQuery()
                myCmd.Parameters.Clear()

                For Each myTresorAbgleich In colTresorAbgleich
                    ' The parameters are positional: @SaveErr first and @UmsatzID second, in the
                    ' same order as in the statement.
                    myCmd.CommandText = "UPDATE tblUmsatz SET tblUmsatz.DBSaveErr = @SaveErr WHERE tblUmsatz.Umsatz_ID = @UmsatzID"
                    myCmd.Parameters.Add(New OleDbParameter("@SaveErr", False))
                    myCmd.Parameters.Add(New OleDbParameter("@UmsatzID", myTresorAbgleich.iUmsatzID))
                    myCmd.ExecuteNonQuery()
                    myCmd.Parameters.Clear()
                Next
            End If

            'Abgleich Umsatzdetail und Umsatzerstellung auswertungen
            myCmd.CommandText = "SELECT tblUmsatz_Detail.U_ID, Count(tblUmsatz_Detail.ID_DetailGuid) AS CountDetail " &
                                "FROM tblUmsatz_Detail " &
                                "GROUP BY tblUmsatz_Detail.U_ID;"
            ' myDa was built over myCmd, so changing myCmd's text and connection above redirects
            ' this Fill to the backend's per-sale detail counts. The backend connection is already
            ' open and stays open.
            myDa.Fill(myDSImp, "tblUmsatzDetail")

            For Each myTresorAbgleich In colTresorAbgleich
                ' Looks up the backend count for the same sale in the in-memory table, comparing
                ' Umsatz_ID as text.
                Dim myDataRows As DataRow() = myDSImp.Tables("tblUmsatzDetail").Select("U_ID = '" & myTresorAbgleich.iUmsatzID & "'")
                For Each zeile As DataRow In myDataRows
                    ' Equal counts leave the flag False. A different count sets it to True, for
                    ' example 5 lines in DatUmsatz_be against 4 in the backend.
                    If zeile.Item("CountDetail") = myTresorAbgleich.iCountDetail Then
                    Else
                        myCmd.CommandText = "UPDATE tblUmsatz SET tblUmsatz.DBSaveErr = @SaveErr WHERE tblUmsatz.Umsatz_ID = @UmsatzID"
                        myCmd.Parameters.Add(New OleDbParameter("@SaveErr", True))
                        myCmd.Parameters.Add(New OleDbParameter("@UmsatzID", myTresorAbgleich.iUmsatzID))
                        myCmd.ExecuteNonQuery()
                        myCmd.Parameters.Clear()
                    End If

                Next
                ' A sale that has detail lines in DatUmsatz_be but none in the backend is also set
                ' to True.
                If myDataRows.Count = 0 Then
                    myCmd.CommandText = "UPDATE tblUmsatz SET tblUmsatz.DBSaveErr = @SaveErr WHERE tblUmsatz.Umsatz_ID = @UmsatzID"
                    myCmd.Parameters.Add(New OleDbParameter("@SaveErr", True))
                    myCmd.Parameters.Add(New OleDbParameter("@UmsatzID", myTresorAbgleich.iUmsatzID))
                    myCmd.ExecuteNonQuery()
                    myCmd.Parameters.Clear()
                End If
            Next

            myConn.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2022")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Copies the five tax amount fields of each sale from DatUmsatz_be.mdb into the backend's
    ''' tblUmsatz, for sales from a fixed cutoff onward. The first pass takes them from tblUmsatz,
    ''' the second from tblTagesumsatz. For each collected sale, the backend row is loaded by ID
    ''' through a parameterized adapter, whose command builder generates the UPDATE; the fields are
    ''' overwritten and the change is written back.
    ''' </summary>
    Public Function Tresor_Update2023(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim myTresorConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim MyPath As String
        Dim myDataReader As OleDbDataReader
        Dim lAbstandCounter As Long
        Dim myTresorAbgleich As InitUpdate2023
        Dim myCmd As OleDbCommand
        Dim myDa As OleDbDataAdapter

        Dim Ergebnis As Boolean = False

        Try
            ' Reset so that the counter keys added below go into an empty collection.
            colTresorAbgleich = New Microsoft.VisualBasic.Collection

            MyPath = IO.Path.GetDirectoryName(sBackendPath)
            MyPath += "\DatUmsatz_be.mdb"
            myConn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MyPath & "")
            MySql = "SELECT tblUmsatz.Umsatz_ID, tblUmsatz.Rechnungsdatum, " &
                "tblUmsatz.UmBruttoVollMwSt, tblUmsatz.UmBruttoRedMwSt, " &
                "tblUmsatz.UmNettoVollMwSt, tblUmsatz.UmNettoRedMwSt, tblUmsatz.UmsatzNullMwSt " &
                        "FROM tblUmsatz " &
                        "WHERE (((tblUmsatz.Rechnungsdatum)>=#1/1/2018#));"

            myCmd = New OleDbCommand(MySql, myConn)
            myDa = New OleDbDataAdapter(myCmd)

            myCmd.Connection = myConn
            myConn.Open()
            ' The reader collects the source values into InitUpdate2023 items. They are keyed by a
            ' running counter that continues across both passes of this method.
            myDataReader = myCmd.ExecuteReader

            Do While myDataReader.Read()
                If myDataReader.HasRows Then
                    myTresorAbgleich = New InitUpdate2023
                    With myTresorAbgleich
                        .iUmsatzID = myDataReader("Umsatz_ID")
                        .iUmBruttoVollMwSt = myDataReader("UmBruttoVollMwSt")
                        .iUmBruttoRedMwSt = myDataReader("UmBruttoRedMwSt")
                        .iUmNettoVollMwSt = myDataReader("UmNettoVollMwSt")
                        .iUmNettoRedMwSt = myDataReader("UmNettoRedMwSt")
                        .iUmsatzNullMwSt = myDataReader("UmsatzNullMwSt")
                    End With
                    lAbstandCounter += 1
                    colTresorAbgleich.Add(myTresorAbgleich, lAbstandCounter.ToString)
                End If
            Loop
            myDataReader.Close()
            ' The source connection is closed after reading and opened again below for the Fill.
            myConn.Close()

            'Neue Werte in den DB setzen
            myTresorConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            myCmd.Connection = myConn
            myConn.Open()
            myCmd.CommandText = MySql
            ' The same source query is loaded into a DataSet, so each collected sale can be
            ' checked for a matching source row before it is copied.
            myDa.Fill(myDSImp, "tblUmsatz")
            If colTresorAbgleich.Count > 0 Then
                For Each myTresorAbgleich In colTresorAbgleich
                    ' Normally one row matches per Umsatz_ID. Every match triggers a
                    ' load-modify-update cycle for the backend row with that ID.
                    Dim myDataRows As DataRow() = myDSImp.Tables("tblUmsatz").Select("Umsatz_ID = '" & myTresorAbgleich.iUmsatzID & "'")
                    For Each zeile As DataRow In myDataRows
                        Dim myDSExp As DataSet
                        Dim MyDatenSQL = "SELECT * FROM tblUmsatz where Umsatz_ID = @UmsatzID"
                        myDSExp = New DataSet
                        ' A new adapter, parameter and command builder are created for each sale.
                        ' The builder derives the UPDATE from this single-row SELECT *. Fill and
                        ' Update open myTresorConn themselves when it is closed and close it again
                        ' afterwards.
                        Dim myDAD = New OleDbDataAdapter(MyDatenSQL, myTresorConn)
                        myDAD.SelectCommand.Parameters.Add(New OleDbParameter("@UmsatzID", myTresorAbgleich.iUmsatzID))
                        Dim myCB = New OleDbCommandBuilder(myDAD)
                        myDAD.Fill(myDSExp, "DT_Umsatz")
                        ' Takes the first backend row, which is the only one when Umsatz_ID is
                        ' unique. The in-memory changes to this row are what myDAD.Update turns
                        ' into an UPDATE statement.
                        Dim iRow As DataRow = myDSExp.Tables("DT_Umsatz").AsEnumerable.ElementAtOrDefault(0)
                        iRow.Item("UmBruttoVollMwSt") = myTresorAbgleich.iUmBruttoVollMwSt
                        iRow.Item("UmBruttoRedMwSt") = myTresorAbgleich.iUmBruttoRedMwSt
                        iRow.Item("UmNettoVollMwSt") = myTresorAbgleich.iUmNettoVollMwSt
                        iRow.Item("UmNettoRedMwSt") = myTresorAbgleich.iUmNettoRedMwSt
                        iRow.Item("UmsatzNullMwSt") = myTresorAbgleich.iUmsatzNullMwSt
                        ' Update sends one UPDATE for the modified row, and its WHERE clause is
                        ' built from the values that were read.
                        myDAD.Update(myDSExp, "DT_Umsatz")
                    Next

                Next
            End If
            myConn.Close()
            myTresorConn.Close()

            ' Second pass: the same copy is repeated with DatUmsatz_be's tblTagesumsatz as the
            ' source. The target is still the backend's tblUmsatz.
            colTresorAbgleich = New Microsoft.VisualBasic.Collection
            MyPath = IO.Path.GetDirectoryName(sBackendPath)
            MyPath += "\DatUmsatz_be.mdb"
            myConn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MyPath & "")
            MySql = "SELECT tblTagesumsatz.Umsatz_ID, tblTagesumsatz.Rechnungsdatum, " &
                "tblTagesumsatz.UmBruttoVollMwSt, tblTagesumsatz.UmBruttoRedMwSt, " &
                "tblTagesumsatz.UmNettoVollMwSt, tblTagesumsatz.UmNettoRedMwSt, tblTagesumsatz.UmsatzNullMwSt " &
                        "FROM tblTagesumsatz " &
                        "WHERE (((tblTagesumsatz.Rechnungsdatum)>=#1/1/2018#));"

            myCmd.CommandText = MySql
            myCmd.Connection = myConn
            myConn.Open()

            myDataReader = myCmd.ExecuteReader
            Do While myDataReader.Read()
                If myDataReader.HasRows Then
                    myTresorAbgleich = New InitUpdate2023
                    With myTresorAbgleich
                        .iUmsatzID = myDataReader("Umsatz_ID")
                        .iUmBruttoVollMwSt = myDataReader("UmBruttoVollMwSt")
                        .iUmBruttoRedMwSt = myDataReader("UmBruttoRedMwSt")
                        .iUmNettoVollMwSt = myDataReader("UmNettoVollMwSt")
                        .iUmNettoRedMwSt = myDataReader("UmNettoRedMwSt")
                        .iUmsatzNullMwSt = myDataReader("UmsatzNullMwSt")
                    End With
                    lAbstandCounter += 1
                    colTresorAbgleich.Add(myTresorAbgleich, lAbstandCounter.ToString)
                End If
            Loop
            myDataReader.Close()
            myConn.Close()

            'Neue Werte in den DB setzen
            myTresorConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myCmd.Connection = myConn
            myConn.Open()
            myCmd.CommandText = MySql
            ' The daily-sales rows are appended to the in-memory table named tblUmsatz, which
            ' already holds the rows from the first pass. The filter below can therefore match
            ' rows from both sources.
            myDa.Fill(myDSImp, "tblUmsatz")
            If colTresorAbgleich.Count > 0 Then
                For Each myTresorAbgleich In colTresorAbgleich
                    Dim myDataRows As DataRow() = myDSImp.Tables("tblUmsatz").Select("Umsatz_ID = '" & myTresorAbgleich.iUmsatzID & "'")
                    For Each zeile As DataRow In myDataRows

                        Dim myDSExp As DataSet
                        Dim myDAD As OleDbDataAdapter
                        Dim myCB As OleDbCommandBuilder
                        Dim MyDatenSQL = "SELECT * FROM tblUmsatz where Umsatz_ID = @UmsatzID"
                        myDSExp = New DataSet
                        myDAD = New OleDbDataAdapter(MyDatenSQL, myTresorConn)
                        myDAD.SelectCommand.Parameters.Add(New OleDbParameter("@UmsatzID", myTresorAbgleich.iUmsatzID))
                        myCB = New OleDbCommandBuilder(myDAD)
                        myDAD.Fill(myDSExp, "DT_Umsatz")
                        Dim iRow As DataRow = myDSExp.Tables("DT_Umsatz").AsEnumerable.ElementAtOrDefault(0)
                        iRow.Item("UmBruttoVollMwSt") = myTresorAbgleich.iUmBruttoVollMwSt
                        iRow.Item("UmBruttoRedMwSt") = myTresorAbgleich.iUmBruttoRedMwSt
                        iRow.Item("UmNettoVollMwSt") = myTresorAbgleich.iUmNettoVollMwSt
                        iRow.Item("UmNettoRedMwSt") = myTresorAbgleich.iUmNettoRedMwSt
                        iRow.Item("UmsatzNullMwSt") = myTresorAbgleich.iUmsatzNullMwSt
                        myDAD.Update(myDSExp, "DT_Umsatz")
                    Next
                Next
            End If
            myConn.Close()
            myTresorConn.Close()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2023")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Carries receipt numbers from the backend into DatUmsatz_be.mdb. For each backend sale from a
    ''' fixed cutoff onward, a source row in tblUmsatz or tblTagesumsatz whose RechnungsNr is still
    ''' the text Unverarbeitet receives the backend's Bon_ReNr. Rows with any other RechnungsNr are
    ''' left alone, so running the step again changes nothing that was already filled.
    ''' </summary>
    Public Function Tresor_Update2024(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim myTresorConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim MyPath As String
        Dim myDataReader As OleDbDataReader
        Dim lAbstandCounter As Long
        Dim myTresorAbgleich As InitUpdate2024
        Dim myCmd As OleDbCommand
        Dim myDa As OleDbDataAdapter

        Dim Ergebnis As Boolean = False

        Try
            colTresorAbgleich = New Microsoft.VisualBasic.Collection

            MyPath = IO.Path.GetDirectoryName(sBackendPath)
            MyPath += "\DatUmsatz_be.mdb"
            ' The direction is the reverse of Tresor_Update2023: the backend is read first and
            ' DatUmsatz_be is written.
            myTresorConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            MySql = "SELECT tblUmsatz.Umsatz_ID, tblUmsatz.Rechnungsdatum, tblUmsatz.Bon_ReNr " &
                        "FROM tblUmsatz " &
                        "WHERE (((tblUmsatz.Rechnungsdatum)>=#1/1/2018#));"

            ' myDa wraps myCmd, so each later Fill runs whatever text and connection myCmd has at
            ' that moment.
            myCmd = New OleDbCommand(MySql, myTresorConn)
            myDa = New OleDbDataAdapter(myCmd)

            myCmd.Connection = myTresorConn
            myTresorConn.Open()
            myDataReader = myCmd.ExecuteReader

            Do While myDataReader.Read()
                If myDataReader.HasRows Then
                    myTresorAbgleich = New InitUpdate2024
                    myTresorAbgleich.iUmsatzID = myDataReader("Umsatz_ID")
                    ' Bon_ReNr is read into a String field. A Null in that column would fail the
                    ' conversion and end the method in the Catch.
                    myTresorAbgleich.iReNr = myDataReader("Bon_ReNr")

                    lAbstandCounter += 1
                    colTresorAbgleich.Add(myTresorAbgleich, lAbstandCounter.ToString)
                End If
            Loop
            myDataReader.Close()
            myTresorConn.Close()

            'Neue Werte in den DB setzen
            myConn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MyPath & "")

            MySql = "SELECT tblUmsatz.Umsatz_ID, tblUmsatz.RechnungsNr, tblUmsatz.Rechnungsdatum " &
                        "FROM tblUmsatz " &
                        "WHERE (((tblUmsatz.Rechnungsdatum)>=#1/1/2018#));"

            myCmd.Connection = myConn
            myConn.Open()
            myCmd.CommandText = MySql
            ' myDa's command was retargeted to DatUmsatz_be above, so this Fill loads the source
            ' rows needed for the Unverarbeitet test.
            myDa.Fill(myDSImp, "tblUmsatz")
            If colTresorAbgleich.Count > 0 Then
                For Each myTresorAbgleich In colTresorAbgleich
                    Dim myDataRows As DataRow() = myDSImp.Tables("tblUmsatz").Select("Umsatz_ID = '" & myTresorAbgleich.iUmsatzID & "'")
                    For Each zeile As DataRow In myDataRows
                        ' Only unprocessed rows are updated, and the comparison is against the
                        ' exact text.
                        If zeile.Item("RechnungsNr") = "Unverarbeitet" Then

                            Dim myDSExp As DataSet
                            Dim myDAD As OleDbDataAdapter
                            Dim myCB As OleDbCommandBuilder
                            Dim MyDatenSQL = "SELECT * FROM tblUmsatz where Umsatz_ID = @UmsatzID"
                            myDSExp = New DataSet
                            ' Writes through an adapter on the Jet connection to DatUmsatz_be. The
                            ' command builder derives the UPDATE for RechnungsNr from the SELECT
                            ' *.
                            myDAD = New OleDbDataAdapter(MyDatenSQL, myConn)
                            myDAD.SelectCommand.Parameters.Add(New OleDbParameter("@UmsatzID", myTresorAbgleich.iUmsatzID))
                            myCB = New OleDbCommandBuilder(myDAD)
                            myDAD.Fill(myDSExp, "DT_Umsatz")
                            Dim iRow As DataRow = myDSExp.Tables("DT_Umsatz").AsEnumerable.ElementAtOrDefault(0)
                            iRow.Item("RechnungsNr") = myTresorAbgleich.iReNr
                            myDAD.Update(myDSExp, "DT_Umsatz")

                        End If
                    Next

                Next
            End If
            ' The Jet connection is closed here and a new one is opened below for the daily-sales
            ' table.
            myConn.Close()

            myConn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & MyPath & "")

            MySql = "SELECT tblTagesumsatz.Umsatz_ID, tblTagesumsatz.RechnungsNr, tblTagesumsatz.Rechnungsdatum " &
                        "FROM tblTagesumsatz " &
                        "WHERE (((tblTagesumsatz.Rechnungsdatum)>=#1/1/2018#));"

            myCmd.Connection = myConn
            myConn.Open()
            myCmd.CommandText = MySql
            ' The tblTagesumsatz rows go into their own DataTable and are updated with a direct
            ' parameterized UPDATE instead of an adapter.
            myDa.Fill(myDSImp, "tblTagesumsatz")
            If colTresorAbgleich.Count > 0 Then
                For Each myTresorAbgleich In colTresorAbgleich
                    Dim myDataRows As DataRow() = myDSImp.Tables("tblTagesumsatz").Select("Umsatz_ID = '" & myTresorAbgleich.iUmsatzID & "'")
                    For Each zeile As DataRow In myDataRows
                        If zeile.Item("RechnungsNr") = "Unverarbeitet" Then

                            myCmd.CommandText = "UPDATE tblTagesumsatz SET tblTagesumsatz.RechnungsNr = @ReNr WHERE tblTagesumsatz.Umsatz_ID = @UmsatzID"
                            ' The parameters are positional: @ReNr first and @UmsatzID second,
                            ' matching their order in the statement.
                            myCmd.Parameters.Add(New OleDbParameter("@ReNr", myTresorAbgleich.iReNr))
                            myCmd.Parameters.Add(New OleDbParameter("@UmsatzID", myTresorAbgleich.iUmsatzID))
                            myCmd.ExecuteNonQuery()
                            myCmd.Parameters.Clear()

                        End If
                    Next

                Next
            End If
            myConn.Close()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2024")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Creates the customer change log tblKdnProtokoll in the backend. Then, in
    ''' DatUmsatz_Tresor.accdb, it drops tblUmsatzZaehler and creates tblDBKonsistenz_Check with an
    ''' index on PCID.
    ''' </summary>
    Public Function Tresor_Update2027(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim Ergebnis As Boolean = False

        Try
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            MySql = "CREATE TABLE tblKdnProtokoll" &
                                " (AenderungsDate Date, " &
                                "Bezeichner Text(50), " &
                                "Aenderungen Memo, " &
                                "ChangeTyp Integer Default 0, " &
                                "Benutzer Text(50), " &
                                "KdnID Integer Default 0, " &
                                "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"
            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)
            myConn.Open()
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "CREATE INDEX KdnID ON tblKdnProtokoll (KdnID);"
            myCmd.ExecuteNonQuery()

            myConn.Close()

            ''DatUmsatz_Tresor
            Dim MyPath = IO.Path.GetDirectoryName(sBackendPath)
            MyPath += "\DatUmsatz_Tresor.accdb"

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myCmd.Connection = myConn
            myConn.Open()

            ' If tblUmsatzZaehler is absent, the DROP fails, the new table below is not created
            ' and the result stays False.
            myCmd.CommandText = "Drop TABLE tblUmsatzZaehler;"
            myCmd.ExecuteNonQuery()

            MySql = "CREATE TABLE tblDBKonsistenz_Check" &
                            " (dTimeStamp Date, " &
                            "PCID Text(50), " &
                            "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"

            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "CREATE INDEX PCID ON tblDBKonsistenz_Check (PCID)"
            myCmd.ExecuteNonQuery()


            myConn.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2027")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Creates tblSystemDatumChange in the backend. WITH COMPRESSION stores the text and memo
    ''' columns with Unicode compression.
    ''' </summary>
    Public Function Tresor_Update2030(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim Ergebnis As Boolean = False

        Try
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            MySql = "CREATE TABLE tblSystemDatumChange" &
                                " (UserName Text(50) WITH COMPRESSION, " &
                                "PCID Text(50) WITH COMPRESSION, " &
                                "SysDateChange Date, " &
                                "LastCashProDate Date, " &
                                "Umstellungsgrund Memo WITH COMPRESSION, " &
                                "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"

            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)
            myConn.Open()
            myCmd.ExecuteNonQuery()
            myConn.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2030")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Moves daily closings that are older than everything in DatDaten_be.mdb's tblTagesabschluss
    ''' from the backend's tblTageabschluss into DatDaten_be, and verifies the move by counting.
    ''' When the archive database exists, it then also copies older closings from there. The result
    ''' is True only when the count check passes.
    ''' </summary>
    Public Function Tresor_Update2031(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim myConnTagesabschluss As New OleDbConnection
        Dim myConnArchiv As New OleDbConnection
        Dim MySql, myPath As String
        Dim myDSImp As New DataSet
        Dim Ergebnis As Boolean = False

        Try
            Dim lCountTags As Long
            Dim sDate As String = "2000-01-01"
            Dim lCountTageAbschluss As Integer = 0

            myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatDaten_be.mdb"
            myConnTagesabschluss = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & myPath & ";")
            ' Ascending order with TOP 1 yields the earliest closing date in DatDaten_be. With an
            ' empty table, today's date is used instead, so every backend closing before today
            ' qualifies.
            MySql = "SELECT TOP 1 tblTagesabschluss.Tagesdatum FROM tblTagesabschluss ORDER BY tblTagesabschluss.Tagesdatum;"
            Dim myCmd = New OleDbCommand(MySql, myConnTagesabschluss)
            Dim myDa = New OleDbDataAdapter(myCmd)
            Dim myDataReader As OleDbDataReader

            myConnTagesabschluss.Open()
            myDataReader = myCmd.ExecuteReader
            ' TOP 1 returns at most one row, so the loop reads a single date.
            If myDataReader.HasRows Then
                Do While myDataReader.Read()
                    sDate = Format(myDataReader("Tagesdatum"), "yyyy-MM-dd")
                Loop
            Else
                sDate = Format(Date.Now, "yyyy-MM-dd")
            End If
            myDataReader.Close()
            myConnTagesabschluss.Close()

            ' Wrapped in # to form an Access date literal. The comparisons below are strict, so
            ' closings on that day itself are not moved.
            sDate = "#" & sDate & "#"
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            MySql = "SELECT tblTageabschluss.Tagesdatum FROM tblTageabschluss " &
                                "WHERE (((tblTageabschluss.Tagesdatum)< " & sDate & "));"

            Dim myCmdTresor = New OleDbCommand(MySql, myConn)
            Dim myDaTresor = New OleDbDataAdapter(myCmdTresor)

            myConn.Open()
            myDataReader = myCmdTresor.ExecuteReader
            ' Counts the backend closings older than the boundary. The count is kept in lCountTags
            ' as the number of rows expected after the insert.
            Do While myDataReader.Read()
                If myDataReader.HasRows Then
                    lCountTageAbschluss += 1
                End If
            Loop
            myDataReader.Close()
            ' lCountTageAbschluss is reused for the second count, so it is reset here.
            lCountTags = lCountTageAbschluss
            lCountTageAbschluss = 0

            ' INSERT ... IN 'path' targets tblTagesabschluss inside DatDaten_be, while the SELECT
            ' reads the backend's tblTageabschluss on the current connection. Values are matched
            ' by position, so both column lists must stay in the same order.
            MySql = "INSERT INTO tblTagesabschluss " &
                        "( TANr, PCID, KBestandAlt, KBestandNeu, Tagesdatum, Erledigt, Barverkauf, BezahlteRechnung, SonstBareinnahmen, " &
                          "Barentnahme, Kassenentnahme, Sollbestand, IstBestand, Kassendifferenz, EntnahmeBank, " &
                          "UserID, Muenze1, Muenze2, Muenze3, Muenze4, Muenze5, Muenze6, Muenze7, Muenze8, " &
                          "Schein1, Schein2, Schein3, Schein4, Schein5, Schein6, Schein7, Kartenzahlungen, TAHash, " &
                          "TID, Verified, ErstellArt ) IN " & Chr(39) & myPath & Chr(39) &
                            " SELECT tblTageabschluss.TANr, tblTageabschluss.PCID," &
                            " tblTageabschluss.KBestandAlt, tblTageabschluss.KBestandNeu, tblTageabschluss.Tagesdatum, " &
                            "tblTageabschluss.Erledigt, tblTageabschluss.Barverkauf, tblTageabschluss.BezahlteRechnung, " &
                            "tblTageabschluss.SonstBareinnahmen, tblTageabschluss.Barentnahme, tblTageabschluss.Kassenentnahme, " &
                            "tblTageabschluss.Sollbestand, tblTageabschluss.IstBestand, tblTageabschluss.Kassendifferenz, " &
                            "tblTageabschluss.EntnahmeBank, tblTageabschluss.UserID, tblTageabschluss.Muenze1, " &
                            "tblTageabschluss.Muenze2, tblTageabschluss.Muenze3, tblTageabschluss.Muenze4, " &
                            "tblTageabschluss.Muenze5, tblTageabschluss.Muenze6, tblTageabschluss.Muenze7, " &
                            "tblTageabschluss.Muenze8, tblTageabschluss.Schein1, tblTageabschluss.Schein2, " &
                            "tblTageabschluss.Schein3, tblTageabschluss.Schein4, tblTageabschluss.Schein5, " &
                            "tblTageabschluss.Schein6, tblTageabschluss.Schein7, tblTageabschluss.Kartenzahlungen, " &
                            "tblTageabschluss.TAHash, tblTageabschluss.TID, tblTageabschluss.Verified, " &
                            "tblTageabschluss.ErstellArt FROM tblTageabschluss " &
                            "WHERE (((tblTageabschluss.Tagesdatum) < " & sDate & "));"

            myCmdTresor.CommandText = MySql
            ' Runs on the backend connection; rows are added only to DatDaten_be.
            myCmdTresor.ExecuteNonQuery()

            myConn.Close()

            myCmd.Connection = myConnTagesabschluss

            ' Before the insert, DatDaten_be had no rows before the boundary date. After it, the
            ' number of such rows should therefore equal the number selected from the backend.
            ' Example: 12 old backend closings give lCountTags 12; if the insert wrote all 12,
            ' this count is also 12 and the step continues.
            myCmd.CommandText = "SELECT tblTagesabschluss.Tagesdatum FROM tblTagesabschluss " &
                                "WHERE (((tblTagesabschluss.Tagesdatum) < " & sDate & "));"
            myConnTagesabschluss.Open()

            myDataReader = myCmd.ExecuteReader
            If myDataReader.HasRows Then
                Do While myDataReader.Read()
                    lCountTageAbschluss += 1
                Loop
            End If
            myDataReader.Close()

            Dim lCountTageAbschlussNew As Long
            lCountTageAbschlussNew = lCountTageAbschluss

            ' A mismatch skips the archive copy and leaves the result False. The Finally still
            ' closes the DatDaten_be connection.
            If lCountTageAbschlussNew = lCountTags Then

                ' The earliest date is read again, because the inserted rows have moved it further
                ' back. Archive rows are taken only from before this new boundary.
                myCmd.CommandText = "SELECT TOP 1 tblTagesabschluss.Tagesdatum FROM tblTagesabschluss ORDER BY tblTagesabschluss.Tagesdatum;"
                myCmd.Connection = myConnTagesabschluss
                myDataReader = myCmd.ExecuteReader
                myDataReader.Read()
                If myDataReader.HasRows Then
                    sDate = Format(myDataReader("Tagesdatum"), "yyyy-MM-dd")
                Else
                    sDate = Format(Date.Now, "yyyy-MM-dd")
                End If
                sDate = "#" & sDate & "#"
                myDataReader.Close()

                Dim sArchivPath As String
                Dim myRow As Object
                Dim myArchivcmd As OleDbCommand
                Dim TableArchivExist As Boolean

                sArchivPath = IO.Path.GetDirectoryName(sBackendPath)
                sArchivPath += "\DatUmsatz_Archiv.accdb"
                ' The archive step is optional: without DatUmsatz_Archiv.accdb the method still
                ' succeeds.
                If File.Exists(sArchivPath) Then
                    myArchivcmd = New OleDbCommand
                    myConnArchiv = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sArchivPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
                    myConnArchiv.Open()

                    myArchivcmd.Connection = myConnArchiv
                    ' The archive's table list is searched for tblTagesabschluss, so a missing
                    ' table skips the insert instead of raising an error.
                    Dim dtSchema As DataTable = myConnArchiv.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                    Dim myTableName As String
                    For Each myRow In dtSchema.Rows
                        myTableName = myRow("Table_Name")
                        If myTableName = "tblTagesabschluss" Then
                            TableArchivExist = True
                            Exit For
                        End If
                    Next

                    If TableArchivExist = True Then
                        ' Runs on the archive connection and inserts into DatDaten_be via IN. It
                        ' mirrors the backend insert above, with the archive's tblTagesabschluss
                        ' as the source.
                        MySql = "INSERT INTO tblTagesabschluss " &
                            "( TANr, PCID, KBestandAlt, KBestandNeu, Tagesdatum, Erledigt, Barverkauf, BezahlteRechnung, SonstBareinnahmen, " &
                              "Barentnahme, Kassenentnahme, Sollbestand, IstBestand, Kassendifferenz, EntnahmeBank, " &
                              "UserID, Muenze1, Muenze2, Muenze3, Muenze4, Muenze5, Muenze6, Muenze7, Muenze8, " &
                              "Schein1, Schein2, Schein3, Schein4, Schein5, Schein6, Schein7, Kartenzahlungen, TAHash, " &
                              "TID, Verified, ErstellArt ) IN " & Chr(39) & myPath & Chr(39) &
                                " SELECT tblTagesabschluss.TANr, tblTagesabschluss.PCID," &
                                " tblTagesabschluss.KBestandAlt, tblTagesabschluss.KBestandNeu, tblTagesabschluss.Tagesdatum, " &
                                "tblTagesabschluss.Erledigt, tblTagesabschluss.Barverkauf, tblTagesabschluss.BezahlteRechnung, " &
                                "tblTagesabschluss.SonstBareinnahmen, tblTagesabschluss.Barentnahme, tblTagesabschluss.Kassenentnahme, " &
                                "tblTagesabschluss.Sollbestand, tblTagesabschluss.IstBestand, tblTagesabschluss.Kassendifferenz, " &
                                "tblTagesabschluss.EntnahmeBank, tblTagesabschluss.UserID, tblTagesabschluss.Muenze1, " &
                                "tblTagesabschluss.Muenze2, tblTagesabschluss.Muenze3, tblTagesabschluss.Muenze4, " &
                                "tblTagesabschluss.Muenze5, tblTagesabschluss.Muenze6, tblTagesabschluss.Muenze7, " &
                                "tblTagesabschluss.Muenze8, tblTagesabschluss.Schein1, tblTagesabschluss.Schein2, " &
                                "tblTagesabschluss.Schein3, tblTagesabschluss.Schein4, tblTagesabschluss.Schein5, " &
                                "tblTagesabschluss.Schein6, tblTagesabschluss.Schein7, tblTagesabschluss.Kartenzahlungen, " &
                                "tblTagesabschluss.TAHash, tblTagesabschluss.TID, tblTagesabschluss.Verified, " &
                                "tblTagesabschluss.ErstellArt FROM tblTagesabschluss " &
                                "WHERE (((tblTagesabschluss.Tagesdatum) < " & sDate & "));"

                        myArchivcmd.CommandText = MySql
                        myArchivcmd.ExecuteNonQuery()
                    End If
                    myConnArchiv.Close()

                End If

                Ergebnis = True
            End If

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2031")
        Finally
            myConnTagesabschluss.Close()
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Adds KassenID to tblTageabschluss with an index, fills it from colKassenID by matching PCID,
    ''' and replaces UserID 0 with 1.
    ''' </summary>
    Public Function Tresor_Update2032(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim Ergebnis As Boolean = False

        Try
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            MySql = "ALTER TABLE tblTageabschluss ADD COLUMN KassenID Text(40) WITH COMPRESSION"

            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)
            myConn.Open()

            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "CREATE INDEX KassenID ON tblTageabschluss (KassenID)"
            myCmd.ExecuteNonQuery()

            ' colKassenID must be filled through ColKassenID_Fill before this call. With an empty
            ' collection, the new KassenID column is left unfilled.
            If colKassenID.Count > 0 Then
                For Each myKassenID As InitColKassenID In colKassenID
                    ' Every closing whose PCID equals the item's PC index gets that item's
                    ' KassenID. If two items share a PC index, the one that comes later in the
                    ' collection wins.
                    MySql = "UPDATE tblTageabschluss SET tblTageabschluss.KassenID = @KassenID WHERE (((tblTageabschluss.PCID)= @PCIndex));"
                    myCmd.CommandText = MySql

                    myCmd.Parameters.Add(New OleDbParameter("@KassenID", myKassenID.iKassenID))
                    myCmd.Parameters.Add(New OleDbParameter("@PCIndex", myKassenID.iPCIndex))
                    myCmd.ExecuteNonQuery()
                    myCmd.Parameters.Clear()
                Next

            End If

            ' Runs after the KassenID loop and does not depend on it.
            MySql = "UPDATE tblTageabschluss SET tblTageabschluss.UserID = 1 WHERE (((tblTageabschluss.UserID)=0));"
            myCmd.CommandText = MySql

            myCmd.ExecuteNonQuery()

            myConn.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2032")
        End Try
        Return Ergebnis
    End Function

    ''' <summary>
    ''' Reworks keys and columns of the backend's sale tables and pulls in sales that
    ''' DatUmsatz_be.mdb has but the backend lacks. It then rebuilds tblUmsatz, tblUmsatz_Detail and
    ''' tblUmsatz_ReDetails so that their autonumbers run in order of sale date and time, parking
    ''' data in sTempDatabase during each rebuild. Row counts taken before deleting are compared
    ''' with counts after reinserting. A mismatch on sales or details returns False through
    ''' FunctionError, and the result is True only when the invoice-detail counts match as well.
    ''' </summary>
    Public Function Tresor_Update2033(sBackendPath As String, sTempDatabase As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim sSql, myPath As String
        Dim myDataReader As OleDbDataReader
        Dim lCountTags As Long

        Dim sDateMax As String
        Dim myTableName As String

        Dim lCountNew_Umsatz As Long
        Dim lCountNew_Detail As Long
        Dim lCountNew_ReDetail As Long
        Dim lCountBeforeDelete_Umsatz As Long
        Dim lCountBeforeDelete_Detail As Long
        Dim lCountBeforeDelete_ReDetail As Long
        Dim lCountAfterIns_Umsatz As Long
        Dim lCountAfterIns_Detail As Long
        Dim lCountAfterIns_ReDetail As Long
        Dim Ergebnis As Boolean = False

        Dim myConn_temp As New OleDbConnection
        Try

            ''DatUmsatz_Tresor
            myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatUmsatz_be.mdb"

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            ''die tblUmsatz_Detail auf add normieren
            sSql = "ALTER TABLE tblUmsatz_Detail DROP Constraint PrimaryKey"
            ' tblUmsatz_Detail loses its old primary key and its LfdDtsNr constraint, then gets
            ' LfdDtsNr back as the primary key on Tresor_LfdDtsNr. The drops must come first,
            ' because a table can have only one primary key.
            Dim myCmd = New OleDbCommand(sSql, myConn)
            Dim myDa = New OleDbDataAdapter(myCmd)

            myConn.Open()
            ' If the primary key was already dropped by an earlier run, this first ALTER fails and
            ' nothing else in the step runs.
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblUmsatz_Detail DROP Constraint LfdDtsNr"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblUmsatz_Detail ADD CONSTRAINT LfdDtsNr PRIMARY KEY (Tresor_LfdDtsNr)"
            myCmd.ExecuteNonQuery()

            ' The constraint on LfdID has to be dropped before the column itself can be dropped.
            myCmd.CommandText = "ALTER TABLE tblUmsatz Drop CONSTRAINT LfdID"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblUmsatz DROP COLUMN LfdID;"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblUmsatz DROP COLUMN UmZaehlerSignatur;"
            myCmd.ExecuteNonQuery()

            ' ProgVersion is later used and then dropped by Tresor_Update2041.
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN ProgVersion Text(20);"
            myCmd.ExecuteNonQuery()

            ' The index on ID_DetailGuid supports matching detail lines by GUID, which
            ' Tresor_Update2038 does.
            myCmd.CommandText = "CREATE INDEX IDID_DetailGuid ON tblUmsatz_Detail (ID_DetailGuid);"
            myCmd.ExecuteNonQuery()

            'tblTagesabschluss
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD ProgVersion Text(20);"
            myCmd.ExecuteNonQuery()

            'die tblUmsatz zugeordnete KassenID eintragen, um nicht die Zuordnung zu verlieren
            sSql = "UPDATE tblUmsatz INNER JOIN [" & myPath & "].tblUmsatz AS tblUmsatz_1 ON tblUmsatz.Umsatz_ID = tblUmsatz_1.Umsatz_ID SET tblUmsatz_1.KassenID = [tblUmsatz]![KassenID] WHERE ((Not (tblUmsatz.KassenID) Is Null));"
            ' The unaliased tblUmsatz is the backend table and tblUmsatz_1 is the one in
            ' DatUmsatz_be. The SET therefore copies each non-null backend KassenID onto the
            ' matching DatUmsatz_be sale before the backend rows are rebuilt.
            myCmd.CommandText = sSql
            myCmd.ExecuteNonQuery()

            ' TOP 1 with ascending order returns the earliest backend sale date. The loop reads
            ' that one row; an empty table leaves today's date.
            sSql = "SELECT TOP 1 tblUmsatz.Rechnungsdatum FROM tblUmsatz ORDER BY tblUmsatz.Rechnungsdatum;"
            myCmd.CommandText = sSql
            myDataReader = myCmd.ExecuteReader
            sDateMax = Format(Date.Now, "yyyy-MM-dd")
            If myDataReader.HasRows Then
                Do While myDataReader.Read()
                    sDateMax = Format(myDataReader("Rechnungsdatum"), "yyyy-MM-dd")
                Loop
            End If

            sDateMax = "#" & sDateMax & "#"
            myDataReader.Close()

            Dim dtSchema As DataTable

            dtSchema = myConn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

            ' A tblUmsatz_tmp left in the backend by an earlier run is dropped, so the SELECT INTO
            ' below can create it again.
            For Each myRow As Object In dtSchema.Rows
                myTableName = myRow("Table_Name")
                If myTableName = "tblUmsatz_tmp" Then
                    myCmd.CommandText = "DROP TABLE tblUmsatz_tmp;"
                    myCmd.ExecuteNonQuery()
                    Exit For
                End If
            Next
            ' The left join with an Is Null test keeps DatUmsatz_be sales dated after the earliest
            ' backend date whose ID the backend does not have. ExecuteNonQuery returns the number
            ' of rows written, so lCountTags is the number of sales to import; for example, 3
            ' missing sales give lCountTags 3.
            sSql = "SELECT tblUmsatz1.Umsatz_ID INTO tblUmsatz_tmp FROM [" & myPath & "].tblUmsatz AS tblUmsatz1 " &
                "LEFT JOIN tblUmsatz ON tblUmsatz1.[Umsatz_ID] = tblUmsatz.[Umsatz_ID] " &
                "WHERE (((tblUmsatz1.Rechnungsdatum)> " & sDateMax & ") AND ((tblUmsatz.Umsatz_ID) Is Null));"
            myCmd.CommandText = sSql
            lCountTags = myCmd.ExecuteNonQuery()

            ' The temporary database is opened without a password. Its three working tables are
            ' dropped here if present, so the SELECT ... INTO statements later can create them.
            myConn_temp = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sTempDatabase & ";")

            Dim myCmd_temp = New OleDbCommand
            myCmd_temp.Connection = myConn_temp
            myConn_temp.Open()


            ''DatUmsatz_Tresor temporäre Tabellen löschen
            dtSchema = myConn_temp.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

            For Each myRow As Object In dtSchema.Rows
                myTableName = myRow("Table_Name")
                If myTableName = "tblUmsatz_tmp" Then
                    myCmd_temp.CommandText = "DROP TABLE tblUmsatz_tmp;"
                    myCmd_temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzDetail_tmp" Then
                    myCmd_temp.CommandText = "DROP TABLE tblUmsatzDetail_tmp;"
                    myCmd_temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzReDetails_tmp" Then
                    myCmd_temp.CommandText = "DROP TABLE tblUmsatzReDetails_tmp;"
                    myCmd_temp.ExecuteNonQuery()
                End If
            Next
            myConn_temp.Close()

            ' With nothing to import, the sale and detail rebuild is skipped. The invoice-detail
            ' rebuild after this block runs in either case.
            If lCountTags > 0 Then

                ''DatUmsatz_Tresor neue Datensätze einpflegen (Umsatz, Detail) aus "tblUmsatz_tmp") in tmp und tblUmsatz, tblUmsatz_Detail
                sSql = "INSERT INTO tblUmsatz ( Umsatz_ID, Bon_ReNr, Kunden_ID, Rechnungsdatum, Umsatzzeit, PCID, Storno, FaelligDatum, " &
                       "A4, BruttoNetto, UserID, ReJahr, MwSt_Kennung, UmsatzSignatur, UmBruttoVollMwSt, UmBruttoRedMwSt, " &
                       "UmNettoVollMwSt, UmNettoRedMwSt, UmsatzNullMwSt, UmsatzArt, KassenID, SignArt, SaveTime, DBSaveErr ) " &
                       "SELECT tblUmsatzOpen.Umsatz_ID, tblUmsatzOpen.RechnungsNr, tblUmsatzOpen.Kunden_ID, " &
                       "tblUmsatzOpen.Rechnungsdatum, tblUmsatzOpen.Umsatzzeit, tblUmsatzOpen.PCID, tblUmsatzOpen.Storno, " &
                       "tblUmsatzOpen.FaelligDatum, tblUmsatzOpen.A4, tblUmsatzOpen.ReStatus, tblUmsatzOpen.UserID, " &
                       "tblUmsatzOpen.ReJahr, tblUmsatzOpen.MwSt_Kennung, tblUmsatzOpen.UmsatzSignatur, " &
                       "tblUmsatzOpen.UmBruttoVollMwSt, tblUmsatzOpen.UmBruttoRedMwSt, tblUmsatzOpen.UmNettoVollMwSt, " &
                       "tblUmsatzOpen.UmNettoRedMwSt, tblUmsatzOpen.UmsatzNullMwSt, tblUmsatzOpen.UmsatzArt, " &
                       "tblUmsatzOpen.KassenID, tblUmsatzOpen.SignArt, tblUmsatzOpen.TresorSaveTime, False AS SaveErr " &
                       "FROM tblUmsatz_tmp " &
                       "INNER JOIN [" & myPath & "].tblUmsatz AS tblUmsatzOpen ON tblUmsatz_tmp.Umsatz_ID = " &
                       "tblUmsatzOpen.Umsatz_ID;"

                ' Inserts the missing sales, renaming source columns where they differ
                ' (RechnungsNr to Bon_ReNr, ReStatus to BruttoNetto, TresorSaveTime to SaveTime)
                ' and setting DBSaveErr to False. lCountNew_Umsatz receives the number of rows
                ' added.
                myCmd.CommandText = sSql
                lCountNew_Umsatz = myCmd.ExecuteNonQuery()

                sSql = "INSERT INTO tblUmsatz_Detail ( U_ID, ArtikelNr, Artikelbezeichnung, Menge, MwSt_ID, EPBrutto, " &
                    "Artikel_ID, GesamtNetto, GesamtBrutto, RabattBetrag, " &
                    "Sonderpreis, Sonderposten, Warengruppe, Sonderpreis_Diff, Memo_Text, Zahlungsart, Einheit, " &
                    "Lieferschein_Nr, UZA, KontoNr, Gegenkonto, Rabatt_Satz, " &
                    "Info_Zusatz, AGroesse, AZusatz, EK, BestellNr, Erlaeuterungen, ID_DetailGuid, EPNetto, VMPAddOn, " &
                    "VMPArtikel, DatevBuSchluessel, DatevKostStell1, AutoRoundBu, Retour" &
                    " ) SELECT tblUmsatz_DetailOpen.U_ID, tblUmsatz_DetailOpen.BarCode, tblUmsatz_DetailOpen.Artikelbezeichnung, " &
                    "tblUmsatz_DetailOpen.Menge, tblUmsatz_DetailOpen.MwSt_Satz, tblUmsatz_DetailOpen.EPBrutto, " &
                    "tblUmsatz_DetailOpen.Artikel_ID, tblUmsatz_DetailOpen.GesamtNetto, tblUmsatz_DetailOpen.GesamtBrutto, " &
                    "tblUmsatz_DetailOpen.Rabatt_DM, tblUmsatz_DetailOpen.Sonderpreis, tblUmsatz_DetailOpen.Sonderposten, " &
                    "tblUmsatz_DetailOpen.Warengruppe, tblUmsatz_DetailOpen.Sonderpreis_Diff, tblUmsatz_DetailOpen.Memo_Text, " &
                    "tblUmsatz_DetailOpen.Zahlungsart, tblUmsatz_DetailOpen.Einheit, tblUmsatz_DetailOpen.Lieferschein_Nr, " &
                    "tblUmsatz_DetailOpen.UZA, tblUmsatz_DetailOpen.KontoNr, tblUmsatz_DetailOpen.Gegenkonto, " &
                    "tblUmsatz_DetailOpen.Rabatt_Satz, tblUmsatz_DetailOpen.Info_Zusatz, tblUmsatz_DetailOpen.AGroesse, " &
                    "tblUmsatz_DetailOpen.AZusatz, tblUmsatz_DetailOpen.EK, tblUmsatz_DetailOpen.BestellNr, " &
                    "tblUmsatz_DetailOpen.Erlaeuterungen, tblUmsatz_DetailOpen.ID_DetailGuid, tblUmsatz_DetailOpen.EPNetto, " &
                    "tblUmsatz_DetailOpen.VMPAddOn, tblUmsatz_DetailOpen.VMPArtikel, tblUmsatz_DetailOpen.DatevBuSchluessel, " &
                    "tblUmsatz_DetailOpen.DatevKostStell1, tblUmsatz_DetailOpen.AutoRoundBu, tblUmsatz_DetailOpen.Retour " &
                    "FROM tblUmsatz_tmp " &
                    "INNER JOIN [" & myPath & "].tblUmsatz_Detail AS tblUmsatz_DetailOpen ON tblUmsatz_tmp.Umsatz_ID = " &
                    "tblUmsatz_DetailOpen.U_ID;"

                ' Inserts the detail lines of the imported sales, again renaming columns (BarCode
                ' to ArtikelNr, MwSt_Satz to MwSt_ID, Rabatt_DM to RabattBetrag).
                myCmd.CommandText = sSql
                lCountNew_Detail = myCmd.ExecuteNonQuery()

                ''DatUmsatz_Tresor sichern der Daten aus tblUmsatz,tblUmsatz_Detail (tblUmsatz_tmp, tblUmsatzDetail_tmp) 
                'Umsätze sortieren, da ansonsten LfdDtsNr für Detailpositiont durcheinander zu bekommen
                sSql = "SELECT tblUmsatz.* INTO tblUmsatz_tmp IN '" & sTempDatabase & "' FROM tblUmsatz;"

                ' Parks a full copy of tblUmsatz in the temporary database. The number of rows
                ' written is the reference for the reinsert check below.
                myCmd.CommandText = sSql
                lCountBeforeDelete_Umsatz = myCmd.ExecuteNonQuery

                sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz.Umsatzzeit, tblUmsatz_Detail.* " &
                    "INTO tblUmsatzDetail_tmp IN '" & sTempDatabase & "' " &
                    "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID;"

                ' Detail lines are parked together with their sale's date and time, so the
                ' reinsert can sort them in sale order. Because of the inner join, detail lines
                ' without a sale are not parked.
                myCmd.CommandText = sSql
                lCountBeforeDelete_Detail = myCmd.ExecuteNonQuery

                '   löschen der Werte in tblUmsatz, tblUmsatz_Detail, 
                myCmd.CommandText = "DELETE tblUmsatz.* FROM tblUmsatz;"
                ' Empties tblUmsatz so the counters can be reset before the rows come back.
                myCmd.ExecuteNonQuery()

                ' COUNTER(1,1) reseeds the autonumber to start at 1 with a step of 1. The ordered
                ' reinsert below therefore numbers the rows 1, 2, 3 and so on in date and time
                ' order.
                myCmd.CommandText = "ALTER TABLE tblUmsatz ALTER COLUMN Tresor_LfdDtsNr COUNTER(1,1)"
                myCmd.ExecuteNonQuery()

                myCmd.CommandText = "ALTER TABLE tblUmsatz_Detail ALTER COLUMN Tresor_LfdDtsNr COUNTER(1,1)"
                myCmd.ExecuteNonQuery()

                ''Sortieren nach Datum aufgrund einer bessren Lesegeschwindigkeit, die Löschung erfolgte schon vorher
                ''DatUmsatz_Tresor neue Datensätze einpflegen (Umsatz, Detail) aus "tblUmsatz_tmp") in tmp und tblUmsatz, tblUmsatz_Detail

                'tblUmsatz_tmp
                sSql = "INSERT INTO tblUmsatz ( Umsatz_ID, Bon_ReNr, Kunden_ID, Rechnungsdatum, Umsatzzeit, PCID, " &
                            "Storno, FaelligDatum, A4, BruttoNetto, UserID, ReJahr, MwSt_Kennung, UmsatzSignatur, UmBruttoVollMwSt, " &
                            "UmBruttoRedMwSt, UmNettoVollMwSt, UmNettoRedMwSt, UmsatzNullMwSt, UmsatzArt, " &
                            "KassenID, SignArt, SaveTime, DemoDaten, DBSaveErr ) " &
                            "SELECT tblUmsatz_tmp.Umsatz_ID, tblUmsatz_tmp.Bon_ReNr, tblUmsatz_tmp.Kunden_ID, " &
                            "tblUmsatz_tmp.Rechnungsdatum, tblUmsatz_tmp.Umsatzzeit, tblUmsatz_tmp.PCID, " &
                            "tblUmsatz_tmp.Storno, tblUmsatz_tmp.FaelligDatum, tblUmsatz_tmp.A4, tblUmsatz_tmp.BruttoNetto, " &
                            "tblUmsatz_tmp.UserID, tblUmsatz_tmp.ReJahr, tblUmsatz_tmp.MwSt_Kennung, tblUmsatz_tmp.UmsatzSignatur, " &
                            "tblUmsatz_tmp.UmBruttoVollMwSt, tblUmsatz_tmp.UmBruttoRedMwSt, tblUmsatz_tmp.UmNettoVollMwSt, " &
                            "tblUmsatz_tmp.UmNettoRedMwSt, tblUmsatz_tmp.UmsatzNullMwSt, tblUmsatz_tmp.UmsatzArt, tblUmsatz_tmp.KassenID, " &
                            "tblUmsatz_tmp.SignArt, tblUmsatz_tmp.SaveTime, tblUmsatz_tmp.DemoDaten, tblUmsatz_tmp.DBSaveErr " &
                                "FROM [" & sTempDatabase & "].tblUmsatz_tmp " &
                                "ORDER BY tblUmsatz_tmp.Rechnungsdatum, tblUmsatz_tmp.Umsatzzeit;"

                ' Reinserts the parked sales ordered by Rechnungsdatum and Umsatzzeit, which gives
                ' Tresor_LfdDtsNr its chronological sequence.
                myCmd.CommandText = sSql
                lCountAfterIns_Umsatz = myCmd.ExecuteNonQuery()

                ''tblUmsatz_Detail_tmp
                sSql = "INSERT INTO tblUmsatz_Detail ( U_ID, ArtikelNr, Artikelbezeichnung, Menge, MwSt_ID, EPBrutto, " &
                        "Artikel_ID, GesamtNetto, GesamtBrutto, RabattBetrag, " &
                        "Sonderpreis, Sonderposten, Warengruppe, Sonderpreis_Diff, Memo_Text, Zahlungsart, Einheit, " &
                        "Lieferschein_Nr, UZA, KontoNr, Gegenkonto, Rabatt_Satz, " &
                        "Info_Zusatz, AGroesse, AZusatz, EK, BestellNr, Erlaeuterungen, ID_DetailGuid, EPNetto, VMPAddOn, " &
                        "VMPArtikel, DatevBuSchluessel, DatevKostStell1, AutoRoundBu, Retour" &
                        " ) SELECT tblUmsatzDetail_tmp.U_ID, tblUmsatzDetail_tmp.ArtikelNr, tblUmsatzDetail_tmp.Artikelbezeichnung, " &
                        "tblUmsatzDetail_tmp.Menge, tblUmsatzDetail_tmp.MwSt_ID, tblUmsatzDetail_tmp.EPBrutto, " &
                        "tblUmsatzDetail_tmp.Artikel_ID, tblUmsatzDetail_tmp.GesamtNetto, tblUmsatzDetail_tmp.GesamtBrutto, " &
                        "tblUmsatzDetail_tmp.RabattBetrag, tblUmsatzDetail_tmp.Sonderpreis, tblUmsatzDetail_tmp.Sonderposten, " &
                        "tblUmsatzDetail_tmp.Warengruppe, tblUmsatzDetail_tmp.Sonderpreis_Diff, tblUmsatzDetail_tmp.Memo_Text, " &
                        "tblUmsatzDetail_tmp.Zahlungsart, tblUmsatzDetail_tmp.Einheit, tblUmsatzDetail_tmp.Lieferschein_Nr, " &
                        "tblUmsatzDetail_tmp.UZA, tblUmsatzDetail_tmp.KontoNr, tblUmsatzDetail_tmp.Gegenkonto, " &
                        "tblUmsatzDetail_tmp.Rabatt_Satz, tblUmsatzDetail_tmp.Info_Zusatz, tblUmsatzDetail_tmp.AGroesse, " &
                        "tblUmsatzDetail_tmp.AZusatz, tblUmsatzDetail_tmp.EK, tblUmsatzDetail_tmp.BestellNr, " &
                        "tblUmsatzDetail_tmp.Erlaeuterungen, tblUmsatzDetail_tmp.ID_DetailGuid, tblUmsatzDetail_tmp.EPNetto, " &
                        "tblUmsatzDetail_tmp.VMPAddOn, tblUmsatzDetail_tmp.VMPArtikel, tblUmsatzDetail_tmp.DatevBuSchluessel, " &
                        "tblUmsatzDetail_tmp.DatevKostStell1, tblUmsatzDetail_tmp.AutoRoundBu, tblUmsatzDetail_tmp.Retour " &
                            "FROM [" & sTempDatabase & "].tblUmsatzDetail_tmp " &
                            "ORDER BY tblUmsatzDetail_tmp.Rechnungsdatum, tblUmsatzDetail_tmp.Umsatzzeit;"

                ' Reinserts the parked detail lines in the order of their sale's date and time, so
                ' the detail numbers follow the same chronology.
                myCmd.CommandText = sSql
                lCountAfterIns_Detail = myCmd.ExecuteNonQuery()

                myDataReader.Close()

                ' Count check: if the rows written back differ from the rows parked, in either
                ' table, the method stops. For example, 1000 parked sales but 998 reinserted ends
                ' the step here.
                If lCountAfterIns_Umsatz <> lCountBeforeDelete_Umsatz Or _
                    lCountAfterIns_Detail <> lCountBeforeDelete_Detail Then
                    ' The connection is closed explicitly because GoTo leaves the Try without
                    ' reaching the normal Close.
                    myConn.Close()
                    GoTo FunctionError
                End If

                ''DatUmsatz_Tresor Alternative Datensätze nach dem Datum tblUmsatz_tmp und tblUmsatzDetail_tmp löschen

                sSql = "SELECT tblUmsatz_Open.Rechnungsdatum FROM [" & myPath & "].tblUmsatz AS tblUmsatz_Open " &
                    "ORDER BY tblUmsatz_Open.Rechnungsdatum DESC;"
                ' Descending order combined with a loop that reads every row leaves the last row
                ' read, the earliest DatUmsatz_be date, in sDateMax. An empty table leaves today's
                ' date.
                myCmd.CommandText = sSql

                myDataReader = myCmd.ExecuteReader
                sDateMax = Format(Date.Now, "yyyy-MM-dd")
                If myDataReader.HasRows Then
                    Do While myDataReader.Read()
                        sDateMax = Format(myDataReader("Rechnungsdatum"), "yyyy-MM-dd")
                    Loop
                End If
                sDateMax = "#" & sDateMax & "#"
                myDataReader.Close()

                'Error für Umsätze markieren, die im DatDaten_be nicht zu finden sind
                sSql = "UPDATE tblUmsatz LEFT JOIN [" & myPath & "].tblUmsatz AS tblUmsatzOpen ON tblUmsatz.Umsatz_ID = " &
                "tblUmsatzOpen.Umsatz_ID SET tblUmsatz.DBSaveErr = True " &
                "WHERE (((tblUmsatzOpen.Umsatz_ID) Is Null) And ((tblUmsatz.Rechnungsdatum)< " & sDateMax & "));"

                ' Backend sales that DatUmsatz_be does not contain and that are older than that
                ' earliest date are flagged with DBSaveErr True.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                sSql = "UPDATE tblBelegNr LEFT JOIN tblUmsatz ON tblBelegNr.[UmsatzID] = tblUmsatz.[Umsatz_ID] " &
                    "SET tblBelegNr.UmsatzID = 'Fehler' WHERE (((tblUmsatz.Umsatz_ID) Is Null) AND ((Left([UmsatzID],6))<>'Belegt' And (Left([UmsatzID],6))<>'Fehler'));"
                ' Receipt numbers that point to a sale which no longer exists are set to Fehler,
                ' except those already starting with Belegt (written by Tresor_Update2017) or
                ' Fehler. The six-character Left matches exactly these two prefixes.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                'tresorSaveTime Eingabe in Tabelle tblUmsatz  aus myOpen
                sSql = "UPDATE [" & myPath & "].tblUmsatz AS tblUmsatzOpen INNER JOIN tblUmsatz ON tblUmsatzOpen.Umsatz_ID = tblUmsatz.Umsatz_ID SET " &
                        "tblUmsatzOpen.TresorSaveTime = [tblUmsatz]![SaveTime] WHERE (((tblUmsatzOpen.TresorSaveTime) Is Null));"
                ' Writes the backend's SaveTime back into DatUmsatz_be's TresorSaveTime for sales
                ' where that field is still empty.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

            End If

            ' ReDetail
            sSql = "INSERT INTO tblUmsatz_ReDetails ( U_ID, ReAdresse, AufbewahrHinweis, KdnUIDNummer, Skonto, Skonto_Tage_A, " &
                    "Skonto_Tage_B, Zahlungsinfo, KdnInfoText, BetragErhalten, EKRechnung, KdnNr, VATReversed, LiefDatum, " &
                    "Projektnummer, Bestelltdurch ) " &
                    "SELECT tblUmsatz_ReDetailsOpen.U_ID, tblUmsatz_ReDetailsOpen.ReAdresse, tblUmsatz_ReDetailsOpen.AufbewahrHinweis, " &
                    "tblUmsatz_ReDetailsOpen.KdnUIDNummer, tblUmsatz_ReDetailsOpen.Skonto, tblUmsatz_ReDetailsOpen.Skonto_Tage_A, " &
                    "tblUmsatz_ReDetailsOpen.Skonto_Tage_B, tblUmsatz_ReDetailsOpen.Zahlungsinfo, tblUmsatz_ReDetailsOpen.KdnInfoText, " &
                    "tblUmsatz_ReDetailsOpen.BetragErhalten, tblUmsatz_ReDetailsOpen.EKRechnung, tblUmsatz_ReDetailsOpen.KdnNr, " &
                    "tblUmsatz_ReDetailsOpen.VATReversed, tblUmsatz_ReDetailsOpen.LiefDatum, tblUmsatz_ReDetailsOpen.Projektnummer, " &
                    "tblUmsatz_ReDetailsOpen.Bestelltdurch " &
                    "FROM tblUmsatz_tmp INNER JOIN [" & myPath & "].tblUmsatz_ReDetails AS tblUmsatz_ReDetailsOpen ON tblUmsatz_tmp.Umsatz_ID = " &
                    "tblUmsatz_ReDetailsOpen.U_ID;"

            ' Imports invoice details for the sales listed in the backend's tblUmsatz_tmp. When
            ' nothing was imported that table is empty, and this statement inserts nothing.
            myCmd.CommandText = sSql
            lCountNew_ReDetail = myCmd.ExecuteNonQuery()

            'DatUmsatz_Tresor sichern der Daten aus tblUmsatz in tblUmsatz_tmp mit den Umsatzdetaildaten
            'Umsätze sortieren, da ansonsten LfdDtsNr für Detailpositiont durcheinander zu bekommen

            sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz.Umsatzzeit, tblUmsatz_ReDetails.* " &
                    "INTO tblUmsatzReDetails_tmp IN '" & sTempDatabase & "' " &
                    "FROM tblUmsatz INNER JOIN tblUmsatz_ReDetails ON tblUmsatz.Umsatz_ID = tblUmsatz_ReDetails.U_ID;"

            ' Parks all invoice details together with their sale's date and time in the temporary
            ' database. The count is the reference for the final check.
            myCmd.CommandText = sSql
            lCountBeforeDelete_ReDetail = myCmd.ExecuteNonQuery

            'löschen tabelle tblUmsatzRedetail anlegen und Werte eintragen
            myCmd.CommandText = "DROP TABLE tblUmsatz_ReDetails"
            ' The table is dropped and recreated rather than emptied. The backend's tblUmsatz_tmp
            ' is removed as well, since nothing later in the step reads it.
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "DROP TABLE tblUmsatz_tmp"
            myCmd.ExecuteNonQuery()

            sSql = "SELECT tblUmsatz_ReDetails_Open.U_ID, tblUmsatz_ReDetails_Open.ReAdresse, tblUmsatz_ReDetails_Open.AufbewahrHinweis, " &
                        "tblUmsatz_ReDetails_Open.KdnUIDNummer, tblUmsatz_ReDetails_Open.Skonto, tblUmsatz_ReDetails_Open.Skonto_Tage_A, " &
                        "tblUmsatz_ReDetails_Open.Skonto_Tage_B, tblUmsatz_ReDetails_Open.Zahlungsinfo, " &
                        "tblUmsatz_ReDetails_Open.KdnInfoText, tblUmsatz_ReDetails_Open.BetragErhalten, " &
                        "tblUmsatz_ReDetails_Open.EKRechnung, " &
                        "tblUmsatz_ReDetails_Open.KdnNr, tblUmsatz_ReDetails_Open.VATReversed, tblUmsatz_ReDetails_Open.LiefDatum, " &
                        "tblUmsatz_ReDetails_Open.Projektnummer, tblUmsatz_ReDetails_Open.Bestelltdurch " &
                        "INTO tblUmsatz_ReDetails " &
                        "FROM [" & myPath & "].tblUmsatz_ReDetails AS tblUmsatz_ReDetails_Open;"

            ' SELECT INTO from DatUmsatz_be recreates tblUmsatz_ReDetails with the source's
            ' definitions for the listed columns. Its rows are deleted right afterwards, so only
            ' the structure is used.
            myCmd.CommandText = sSql
            myCmd.ExecuteNonQuery()

            'evtl. vorhandene Sätze löschen, und die Tabelle neu aufsetzen
            myCmd.CommandText = "DELETE tblUmsatz_ReDetails.* FROM tblUmsatz_ReDetails;"
            ' Removes the rows just copied, so only the table structure remains.
            myCmd.ExecuteNonQuery()

            ' Adds an autonumber primary key LfdID to the empty table, so the reinsert below
            ' numbers the rows from the start.
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails Add COLUMN LfdID Counter CONSTRAINT LfdID PRIMARY KEY"
            myCmd.ExecuteNonQuery()

            ' An index on U_ID (named TID), plus indexes on Projektnummer and KdnUIDNummer.
            myCmd.CommandText = "CREATE INDEX TID ON tblUmsatz_ReDetails (U_ID);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX IDProjektnummer ON tblUmsatz_ReDetails (Projektnummer);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX IDKdnUIDNummer ON tblUmsatz_ReDetails (KdnUIDNummer);"
            myCmd.ExecuteNonQuery()

            ' The cascading relation to tblUmsatz(Umsatz_ID) makes updates and deletes of a sale
            ' carry over to its invoice details.
            myCmd.CommandText = "Alter Table tblUmsatz_ReDetails Add CONSTRAINT tblUmsatz_tblUmsatzReDetails FOREIGN KEY (U_ID) REFERENCES tblUmsatz (Umsatz_ID) ON UPDATE CASCADE ON DELETE CASCADE"
            myCmd.ExecuteNonQuery()

            'eintragen der Daten aus ReDetails - tmp von Umsatz und ReDetails in ReDetails
            sSql = "INSERT INTO tblUmsatz_ReDetails ( U_ID, ReAdresse, AufbewahrHinweis, KdnUIDNummer, Skonto, Skonto_Tage_A, " &
                        "Skonto_Tage_B, Zahlungsinfo, KdnInfoText, BetragErhalten, EKRechnung, KdnNr, VATReversed, LiefDatum, " &
                        "Projektnummer, Bestelltdurch ) " &
                            "SELECT tblUmsatzReDetails_tmp.U_ID, tblUmsatzReDetails_tmp.ReAdresse, tblUmsatzReDetails_tmp.AufbewahrHinweis, " &
                            "tblUmsatzReDetails_tmp.KdnUIDNummer, tblUmsatzReDetails_tmp.Skonto, tblUmsatzReDetails_tmp.Skonto_Tage_A, " &
                            "tblUmsatzReDetails_tmp.Skonto_Tage_B, tblUmsatzReDetails_tmp.Zahlungsinfo, tblUmsatzReDetails_tmp.KdnInfoText, " &
                            "tblUmsatzReDetails_tmp.BetragErhalten, tblUmsatzReDetails_tmp.EKRechnung, tblUmsatzReDetails_tmp.KdnNr, " &
                            "tblUmsatzReDetails_tmp.VATReversed, tblUmsatzReDetails_tmp.LiefDatum, tblUmsatzReDetails_tmp.Projektnummer, " &
                            "tblUmsatzReDetails_tmp.Bestelltdurch " &
                                "FROM [" & sTempDatabase & "].tblUmsatzReDetails_tmp " &
                                "ORDER BY tblUmsatzReDetails_tmp.Rechnungsdatum, tblUmsatzReDetails_tmp.Umsatzzeit;"

            ' Reinserts the parked invoice details in sale order, so that LfdID follows date and
            ' time.
            myCmd.CommandText = sSql
            lCountAfterIns_ReDetail = myCmd.ExecuteNonQuery()

            myConn.Close()
            ' Sets True only when the number of invoice-detail rows written back equals the number
            ' parked. A mismatch returns False and leaves the rows as they were reinserted.
            If lCountAfterIns_ReDetail = lCountBeforeDelete_ReDetail Then
                Ergebnis = True
            End If

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2033")
        End Try
' Jump target for the count mismatch above, bypassing the normal end of the Try.
FunctionError:
        Return Ergebnis

    End Function
    ''' <summary>
    ''' Record with one field for each sale-header column and each detail-line column of the kind
    ''' handled by the inserts in Tresor_Update2033.
    ''' </summary>
    Private Class InitUpdate2033
        Public iUmsatzID As String
        Public iBonReNr As String
        Public iKdnID As Integer
        Public iReDatum As Date
        Public iUmsatzzeit As Date
        Public iPCID As String
        Public iStorno As Byte
        Public iFaelligDate As Date
        Public iA4 As Boolean
        Public iBruttoNetto As Byte
        Public iUserID As Integer
        Public iReJahr As Integer
        Public iMwStKennung As String
        Public iBonSignatur As String
        Public iUmBruttoVollMwSt As Decimal
        Public iUmBruttoRedMwSt As Decimal
        Public iUmNettoVollMwSt As Decimal
        Public iUmNettoRedMwSt As Decimal
        Public iUmsatzNullMwSt As Decimal
        Public iUmsatzArt As Integer
        Public iKassenID As String
        Public iSignArt As Byte
        Public iSaveTime As Date

        Public iArtikelNr As String
        Public iArtikelbezeichnung As String
        Public iMenge As Decimal
        Public iMwStID As Integer
        Public iEPBrutto As Decimal
        Public iArtikelID As Integer
        Public iGesamtNetto As Decimal
        Public iGesamtBrutto As Decimal
        Public iRabattBetrag As Decimal
        Public iSonderpreis As Boolean
        Public iSonderposten As Byte
        Public iWarengruppe As Integer
        Public iSonderpreisDiff As Decimal
        Public iMemoText As String
        Public iZahlungsart As Integer
        Public iEinheit As String
        Public iLieferscheinNr As String
        Public iUZA As Integer
        Public iKontoNr As String
        Public iGegenkonto As String
        Public iRabattSatz As Decimal
        Public iInfoZusatz As String
        Public iAGroesse As String
        Public iAZusatz As String
        Public iEK As Decimal
        Public iBestellNr As String
        Public iErlaeuterungen As String
        Public iEPNetto As Decimal
        Public iVMPAddOn As String
        Public iVMPArtikel As Boolean
        Public iDatevBuSchluessel As String
        Public iDatevKostStell1 As String
        Public iAutoRoundBu As Boolean
        Public iRetour As Boolean

    End Class
    ''' <summary>
    ''' Compares gross detail totals between the backend and DatUmsatz_be.mdb for the period both
    ''' hold. If they differ, it rebuilds the backend detail table in date order, using
    ''' DatUmsatz_be's lines for the affected period. It then removes backend sales without a
    ''' KassenID and rebuilds the sale, detail and invoice-detail tables through sTempDatabase, so
    ''' the autonumbers restart in sale order. If the total still differs after the first rebuild,
    ''' the method returns False through FunctionError.
    ''' </summary>
    Public Function Tresor_Update2034(sBackendPath As String, sTempDatabase As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim myConn_Datum As New OleDbConnection
        Dim myConn_Temp As New OleDbConnection

        Dim sSql, myPath, sDateEnd, sDateMax, sDateMin As String
        Dim myDataReader As OleDbDataReader
        Dim myTableName As String
        Dim lBruttoDetail As Decimal
        Dim lBruttoOpen As Decimal
        Dim lBruttoTmpDetail As Decimal
        Dim lBruttoKassDetail As Decimal
        Dim lCountRows As Long

        Dim Ergebnis As Boolean = False
        Dim ErrSave As Byte = 0


        Try
            'Umsätze, die in Append gekennzeichnet worden sind, rückgängig machen, die mit der tresorDB nicht verarbeitet werden können

            sDateEnd = "#2016-01-01#"

            ' sDateEnd is a fixed lower bound, used only for the KassenID totals below.
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            ' Ascending order with the first row read: sDateMax becomes the earliest non-demo
            ' backend sale date, or today when there is none.
            sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz.DemoDaten FROM tblUmsatz WHERE (((tblUmsatz.DemoDaten)=False)) ORDER BY tblUmsatz.Rechnungsdatum;"

            Dim myCmd = New OleDbCommand(sSql, myConn)

            myConn.Open()
            myDataReader = myCmd.ExecuteReader

            sDateMax = Format(Date.Now, "yyyy-MM-dd")
            If myDataReader.HasRows Then
                myDataReader.Read()
                sDateMax = Format(myDataReader("Rechnungsdatum"), "yyyy-MM-dd")
            End If
            sDateMax = "#" & sDateMax & "#"
            myDataReader.Close()

            myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatUmsatz_be.mdb"
            myConn_Datum = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & myPath & ";")
            Dim myCmdBE As New OleDbCommand
            myCmdBE.Connection = myConn_Datum

            sSql = "SELECT tblUmsatz.Rechnungsdatum " &
                    "FROM tblUmsatz ORDER BY tblUmsatz.Rechnungsdatum DESC;"

            myConn_Datum.Open()
            myCmdBE.CommandText = sSql
            ' Descending order with the first row read: sDateMin becomes the latest DatUmsatz_be
            ' sale date, or today when the table is empty. The window between sDateMax and
            ' sDateMin, both exclusive, is the overlap compared below.
            myDataReader = myCmdBE.ExecuteReader

            sDateMin = Format(Date.Now, "yyyy-MM-dd")
            If myDataReader.HasRows Then
                myDataReader.Read()
                sDateMin = Format(myDataReader("Rechnungsdatum"), "yyyy-MM-dd")
            End If
            sDateMin = "#" & sDateMin & "#"
            myDataReader.Close()

            sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz_Detail.GesamtBrutto " &
                    "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                    "WHERE (((tblUmsatz.Rechnungsdatum) > " & sDateMax & " And (tblUmsatz.Rechnungsdatum) < " & sDateMin & "));"

            ' Sums GesamtBrutto over the backend's detail lines inside the window. For example,
            ' three lines of 10.00, 5.50 and 4.50 give lBruttoDetail 20.00.
            myCmd.CommandText = sSql
            myDataReader = myCmd.ExecuteReader

            If myDataReader.HasRows Then
                Do While myDataReader.Read()
                    lBruttoDetail += myDataReader("GesamtBrutto")
                Loop
            End If
            myDataReader.Close()

            sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz_Detail.GesamtBrutto " &
                        "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                        "WHERE (((tblUmsatz.Rechnungsdatum) > " & sDateMax & " And (tblUmsatz.Rechnungsdatum) < " & sDateMin & "));"

            ' The same sum over DatUmsatz_be's detail lines in the same window. The two sums
            ' decide whether the rebuild below runs.
            myCmdBE.CommandText = sSql
            myDataReader = myCmdBE.ExecuteReader

            If myDataReader.HasRows Then
                Do While myDataReader.Read()
                    lBruttoOpen += myDataReader("GesamtBrutto")
                Loop
            End If
            myDataReader.Close()

            sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz_Detail.GesamtBrutto, tblUmsatz.KassenID " &
                "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                "WHERE (((tblUmsatz.Rechnungsdatum)>" & sDateEnd & " And (tblUmsatz.Rechnungsdatum)<" & sDateMin & ") And (Not (tblUmsatz.KassenID) Is Null));"

            ' DatUmsatz_be total for sales with a KassenID, from the fixed lower bound up to
            ' sDateMin. It is the reference for the check after the KassenID cleanup.
            myCmdBE.CommandText = sSql
            myDataReader = myCmdBE.ExecuteReader

            If myDataReader.HasRows Then
                Do While myDataReader.Read()
                    lBruttoKassDetail += myDataReader("GesamtBrutto")
                Loop
            End If
            myDataReader.Close()

            ' All four working tables in the temporary database are cleared before use, so the
            ' SELECT ... INTO statements can create them.
            myConn_Temp = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sTempDatabase & ";")
            Dim myCmd_Temp = New OleDbCommand
            myCmd_Temp.Connection = myConn_Temp

            myConn_Temp.Open()
            Dim myDtSchema_Temp As DataTable
            myDtSchema_Temp = myConn_Temp.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables,
                                                New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ''Löschen der temporären Tabellen
            For Each myRow As Object In myDtSchema_Temp.Rows
                myTableName = myRow("Table_Name")
                If myTableName = "tblUmsatz_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatz_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzDetail_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzDetail_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzReDetails_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzReDetails_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzDetail2_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzDetail2_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                End If
            Next
            myConn_Temp.Close()

            ' Rebuild path, taken only when the backend and DatUmsatz_be totals for the window
            ' differ.
            If lBruttoDetail <> lBruttoOpen Then
                ''Fehler in der Summierung der DB's prüfen
                ''Wenn DB_Tresor * Überprüfung, ob gleiche Daten vorhanden sind in DB_tresor und DB_open, Summen soll übereinstimmen nach dem löschen
                ''alle Datensätze ab Datum mit Detailxwerten in die DB-Tmp kopieren
                sSql = "SELECT tblUmsatz_Detail.* " &
                            "INTO tblUmsatzDetail2_tmp IN '" & sTempDatabase & "' " &
                            "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                            "WHERE (((tblUmsatz.Rechnungsdatum)>=" & sDateMin & ") And ((tblUmsatz.DemoDaten)=False)) ORDER BY tblUmsatz_Detail.Tresor_LfdDtsNr;"

                ' Parks the backend detail lines of non-demo sales from sDateMin onward in
                ' tblUmsatzDetail2_tmp, in detail-number order.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                'unkorrekte Sätze löschen
                sSql = "DELETE tblUmsatz.Rechnungsdatum, tblUmsatz.DemoDaten, tblUmsatz_Detail.* FROM tblUmsatz " &
                          "INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                          "WHERE (((tblUmsatz.Rechnungsdatum)>=" & sDateMax & ") AND ((tblUmsatz.DemoDaten)=False));"
                ' Removes the backend's non-demo sales from sDateMax onward, together with their
                ' detail lines.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                'alle Daten löschen und erneut einlesen, aber vorher sicher
                sSql = "SELECT tblUmsatz_Detail.* INTO tblUmsatzDetail_tmp IN '" & sTempDatabase & "' FROM tblUmsatz_Detail;"
                ' Parks the remaining detail lines. The table is then emptied and its autonumber
                ' reseeded at 1, so the reinserts below are numbered from the start.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                'Umsatz_Detail Datenbestand löschen
                sSql = "DELETE tblUmsatz_Detail.* FROM tblUmsatz_Detail;"
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                myCmd.CommandText = "ALTER TABLE tblUmsatz_Detail ALTER COLUMN Tresor_LfdDtsNr COUNTER(1,1)"
                myCmd.ExecuteNonQuery()

                myCmd_Temp.Connection = myConn_Temp
                ' The temporary database is reopened. It stays open through the loop below, which
                ' deletes from tblUmsatzDetail2_tmp.
                myConn_Temp.Open()
                ' The autonumber column is dropped from both parked copies, so that INSERT ...
                ' SELECT * does not try to write the old values into the reseeded Tresor_LfdDtsNr.
                myCmd_Temp.CommandText = "ALTER TABLE tblUmsatzDetail_tmp DROP COLUMN Tresor_LfdDtsNr;"
                myCmd_Temp.ExecuteNonQuery()
                myCmd_Temp.CommandText = "ALTER TABLE tblUmsatzDetail2_tmp DROP COLUMN Tresor_LfdDtsNr;"
                myCmd_Temp.ExecuteNonQuery()

                'tblUmsatzDetail_tmp und Append von tblUmsatzDetail2_tmp aus tblUmsatz_Detail herausfiltern, anfügen, aber keine BarCodeLeergut mehr

                ''' vorher alles anfügen
                sSql = "INSERT INTO tblUmsatz_Detail SELECT tblUmsatzDetail_tmp.* " &
                    "FROM tblUmsatz INNER JOIN [" & sTempDatabase & "].tblUmsatzDetail_tmp ON tblUmsatz.Umsatz_ID = tblUmsatzDetail_tmp.U_ID " &
                    "WHERE (((tblUmsatz.DemoDaten)=True)) ORDER BY tblUmsatz.Rechnungsdatum, tblUmsatz.Umsatzzeit;"
                ' First reinsert: the parked lines of demo sales, ordered by sale date and time.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                '''''dasselbe Spiel wie oben jetzt noch mit den Ungültigen, aber nachher alles anfügen
                sSql = "INSERT INTO tblUmsatz_Detail ( U_ID, ArtikelNr, Artikelbezeichnung, Menge, MwSt_ID, EPBrutto, " &
                    "Artikel_ID, GesamtNetto, GesamtBrutto, RabattBetrag, " &
                    "Sonderpreis, Sonderposten, Warengruppe, Sonderpreis_Diff, Memo_Text, Zahlungsart, Einheit, " &
                    "Lieferschein_Nr, UZA, KontoNr, Gegenkonto, Rabatt_Satz, " &
                    "Info_Zusatz, AGroesse, AZusatz, EK, BestellNr, Erlaeuterungen, ID_DetailGuid, EPNetto, VMPAddOn, " &
                    "VMPArtikel, DatevBuSchluessel, DatevKostStell1, AutoRoundBu, Retour" &
                    " ) SELECT tblUmsatzDetail_Open.U_ID, tblUmsatzDetail_Open.BarCode, tblUmsatzDetail_Open.Artikelbezeichnung, " &
                    "tblUmsatzDetail_Open.Menge, tblUmsatzDetail_Open.MwSt_Satz, tblUmsatzDetail_Open.EPBrutto, " &
                    "tblUmsatzDetail_Open.Artikel_ID, tblUmsatzDetail_Open.GesamtNetto, tblUmsatzDetail_Open.GesamtBrutto, " &
                    "tblUmsatzDetail_Open.Rabatt_DM, tblUmsatzDetail_Open.Sonderpreis, tblUmsatzDetail_Open.Sonderposten, " &
                    "tblUmsatzDetail_Open.Warengruppe, tblUmsatzDetail_Open.Sonderpreis_Diff, tblUmsatzDetail_Open.Memo_Text, " &
                    "tblUmsatzDetail_Open.Zahlungsart, tblUmsatzDetail_Open.Einheit, tblUmsatzDetail_Open.Lieferschein_Nr, " &
                    "tblUmsatzDetail_Open.UZA, tblUmsatzDetail_Open.KontoNr, tblUmsatzDetail_Open.Gegenkonto, " &
                    "tblUmsatzDetail_Open.Rabatt_Satz, tblUmsatzDetail_Open.Info_Zusatz, tblUmsatzDetail_Open.AGroesse, " &
                    "tblUmsatzDetail_Open.AZusatz, tblUmsatzDetail_Open.EK, tblUmsatzDetail_Open.BestellNr, " &
                    "tblUmsatzDetail_Open.Erlaeuterungen, tblUmsatzDetail_Open.ID_DetailGuid, tblUmsatzDetail_Open.EPNetto, " &
                    "tblUmsatzDetail_Open.VMPAddOn, tblUmsatzDetail_Open.VMPArtikel, tblUmsatzDetail_Open.DatevBuSchluessel, " &
                    "tblUmsatzDetail_Open.DatevKostStell1, tblUmsatzDetail_Open.AutoRoundBu, tblUmsatzDetail_Open.Retour " &
                    "FROM tblUmsatz INNER JOIN [" & myPath & "].tblUmsatz_Detail AS tblUmsatzDetail_Open ON tblUmsatz.Umsatz_ID = " &
                    "tblUmsatzDetail_Open.U_ID WHERE (((tblUmsatz.Rechnungsdatum)>=" & sDateMax & ")) ORDER BY tblUmsatz.Rechnungsdatum, " &
                    "tblUmsatz.Umsatzzeit;"

                ' Second reinsert: DatUmsatz_be's detail lines for backend sales from sDateMax
                ' onward, with the source columns renamed as in Tresor_Update2033.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                ' Each sale from sDateMin onward that now has detail lines is removed from
                ' tblUmsatzDetail2_tmp. The remaining parked lines therefore do not duplicate
                ' those just inserted.
                sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz.Umsatz_ID FROM tblUmsatz INNER JOIN tblUmsatz_Detail " &
                        "ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                        "WHERE (((tblUmsatz.Rechnungsdatum)>=" & sDateMin & "));"
                myCmd.CommandText = sSql
                myDataReader = myCmd.ExecuteReader

                If myDataReader.HasRows Then
                    Do While myDataReader.Read()
                        'aus Tmp entfernen
                        myCmd_Temp.CommandText = "DELETE tblUmsatzDetail2_tmp.U_ID " &
                            "FROM tblUmsatzDetail2_tmp " &
                            "WHERE (((tblUmsatzDetail2_tmp.U_ID)=@UmsatzID));"
                        ' The reader runs on the backend connection while these deletes run on the
                        ' temporary connection, with the sale ID bound as the single positional
                        ' parameter.
                        myCmd_Temp.Parameters.Add(New OleDbParameter("@UmsatzID", myDataReader("Umsatz_ID")))
                        myCmd_Temp.ExecuteNonQuery()
                        myCmd_Temp.Parameters.Clear()
                    Loop
                End If
                myDataReader.Close()
                myConn_Temp.Close()


                'und den Rest anfügen
                sSql = "INSERT INTO tblUmsatz_Detail " &
                    "SELECT tblUmsatzDetail2_tmp.* " &
                    "FROM tblUmsatz INNER JOIN [" & sTempDatabase & "].tblUmsatzDetail2_tmp ON tblUmsatz.Umsatz_ID = " &
                    "tblUmsatzDetail2_tmp.U_ID ORDER BY tblUmsatz.Rechnungsdatum, tblUmsatz.Umsatzzeit;"

                ' Last reinsert: the parked lines still left in tblUmsatzDetail2_tmp, appended in
                ' sale order.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                'überprüfen, ob es jetzt klappt
                myConn.Close()

                myCmd.Connection = myConn
                myConn.Open()

                sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz_Detail.GesamtBrutto " &
                            "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                            "WHERE (((tblUmsatz.Rechnungsdatum) > " & sDateMax & " And (tblUmsatz.Rechnungsdatum) < " & sDateMin & "));"

                ' Recomputes the backend total for the window. If it still differs from
                ' DatUmsatz_be's total, both connections are closed and the method returns False.
                myCmd.CommandText = sSql
                myDataReader = myCmd.ExecuteReader

                If myDataReader.HasRows Then
                    Do While myDataReader.Read()
                        lBruttoTmpDetail += myDataReader("GesamtBrutto")
                    Loop
                End If
                myDataReader.Close()

                If lBruttoTmpDetail <> lBruttoOpen Then myConn.Close() : myConn_Datum.Close() : GoTo FunctionError

                ' Fills an empty SaveTime with the sale date, a space and Umsatzzeit plus two
                ' seconds. For example, a sale time of 10:15:00 contributes 10:15:02.
                sSql = "UPDATE tblUmsatz SET tblUmsatz.SaveTime = [Rechnungsdatum] & " & Chr(34) & " " & Chr(34) & " & DateAdd(" & Chr(34) & "s" & Chr(34) & _
                    ",2,[Umsatzzeit]) WHERE (((tblUmsatz.SaveTime) Is Null));"
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                ' After a rebuild whose totals match, every backend sale is marked as saved
                ' without error.
                myCmd.CommandText = "UPDATE tblUmsatz SET tblUmsatz.DBSaveErr = False;"
                myCmd.ExecuteNonQuery()

                ' Copies SaveTime into DatUmsatz_be's TresorSaveTime wherever that field is empty.
                sSql = "UPDATE [" & myPath & "].tblUmsatz AS tblUmsatzOffen INNER JOIN tblUmsatz ON tblUmsatzOffen.Umsatz_ID = " &
                    "tblUmsatz.Umsatz_ID SET tblUmsatzOffen.TresorSaveTime = [SaveTime] WHERE (((tblUmsatzOffen.TresorSaveTime) Is Null));"
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

            End If

            ' The four working tables are dropped again before the KassenID cleanup reuses the
            ' same names.
            myCmd_Temp.Connection = myConn_Temp

            myConn_Temp.Open()
            myDtSchema_Temp = myConn_Temp.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables,
                                                New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ''Lösche die temporären Tabellen
            For Each myRow As Object In myDtSchema_Temp.Rows
                myTableName = myRow("Table_Name")
                If myTableName = "tblUmsatz_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatz_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzDetail_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzDetail_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzReDetails_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzReDetails_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzDetail2_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzDetail2_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                End If
            Next
            myConn_Temp.Close()

            'Wenn tresorDB_KassenID NULL sind, werden sie gelöscht, die errechneten Werte können nicht stimmen
            sSql = "DELETE tblUmsatz.KassenID FROM tblUmsatz WHERE (((tblUmsatz.KassenID) Is Null));"
            ' A DELETE with a field list removes whole rows: every backend sale without a KassenID
            ' is deleted, and lCountRows receives how many. The full rebuild below runs only when
            ' at least one row was removed.
            myCmd.CommandText = sSql
            lCountRows = myCmd.ExecuteNonQuery()

            If lCountRows > 0 Then
                'Tabelle sichern

                sSql = "SELECT tblUmsatz.* INTO tblUmsatz_tmp IN '" & sTempDatabase & "' FROM tblUmsatz;"
                ' The three tables are parked in the temporary database before the backend is
                ' emptied.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                sSql = "SELECT tblUmsatz_Detail.* INTO tblUmsatzDetail_tmp IN '" & sTempDatabase & "' FROM tblUmsatz_Detail;"
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                sSql = "SELECT tblUmsatz_ReDetails.* INTO tblUmsatzReDetails_tmp IN '" & sTempDatabase & "' FROM tblUmsatz_ReDetails;"
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                'Datenbank löschen
                myCmd.CommandText = "DELETE tblUmsatz.* FROM tblUmsatz;"
                ' Empties tblUmsatz, then reseeds the autonumbers of all three tables at 1.
                myCmd.ExecuteNonQuery()

                'Tresor Detail
                myCmd.CommandText = "ALTER TABLE tblUmsatz ALTER COLUMN Tresor_LfdDtsNr COUNTER(1,1)"
                myCmd.ExecuteNonQuery()

                myCmd.CommandText = "ALTER TABLE tblUmsatz_Detail ALTER COLUMN Tresor_LfdDtsNr COUNTER(1,1)"
                myCmd.ExecuteNonQuery()

                ' LfdID is the invoice-detail autonumber that Tresor_Update2033 added.
                myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ALTER COLUMN LfdID COUNTER(1,1)"
                myCmd.ExecuteNonQuery()

                'tempDB.
                myCmd_Temp.Connection = myConn_Temp
                myConn_Temp.Open()
                ' The parked copies lose their autonumber columns, so INSERT ... SELECT * leaves
                ' the numbering to the reseeded tables.
                myCmd_Temp.CommandText = "ALTER TABLE tblUmsatz_tmp DROP COLUMN Tresor_LfdDtsNr;"
                myCmd_Temp.ExecuteNonQuery()

                myCmd_Temp.CommandText = "ALTER TABLE tblUmsatzDetail_tmp DROP COLUMN Tresor_LfdDtsNr;"
                myCmd_Temp.ExecuteNonQuery()

                myCmd_Temp.CommandText = "ALTER TABLE tblUmsatzReDetails_tmp DROP COLUMN LfdID;"
                myCmd_Temp.ExecuteNonQuery()

                myConn_Temp.Close()

                'Tabellen neu schreiben
                sSql = "INSERT INTO tblUmsatz SELECT tblUmsatz_tmp.* FROM [" & sTempDatabase & "].tblUmsatz_tmp ORDER BY " & _
                    "tblUmsatz_tmp.Rechnungsdatum, tblUmsatz_tmp.Umsatzzeit;"
                ' Sales are reinserted first, in date and time order. Details and invoice details
                ' follow, ordered by their sale's new Tresor_LfdDtsNr, so all three numberings
                ' share the same sequence. The inner joins keep only child rows whose sale is
                ' present.
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                sSql = "INSERT INTO tblUmsatz_Detail SELECT tblUmsatzDetail_tmp.* FROM [" & sTempDatabase & "].tblUmsatzDetail_tmp " & _
                    "INNER JOIN tblUmsatz ON tblUmsatzDetail_tmp.U_ID = tblUmsatz.Umsatz_ID " & _
                    "ORDER BY tblUmsatz.Tresor_LfdDtsNr;"
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()

                sSql = "INSERT INTO tblUmsatz_ReDetails SELECT tblUmsatzReDetails_tmp.* FROM [" & sTempDatabase & "].tblUmsatzReDetails_tmp " & _
                    "INNER JOIN tblUmsatz ON tblUmsatzReDetails_tmp.U_ID = tblUmsatz.Umsatz_ID " & _
                    "ORDER BY tblUmsatz.Tresor_LfdDtsNr;"
                myCmd.CommandText = sSql
                myCmd.ExecuteNonQuery()
                ' The backend connection is closed and reopened before the verification total is
                ' read.
                myConn.Close()

                myCmd.Connection = myConn
                myConn.Open()


                ' Recomputes the backend total for sales with DBSaveErr False, from the fixed
                ' lower bound up to sDateMin. It is compared with DatUmsatz_be's KassenID total.
                sSql = "SELECT tblUmsatz.Rechnungsdatum, tblUmsatz_Detail.GesamtBrutto, tblUmsatz.DBSaveErr " &
                            "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                            "WHERE (((tblUmsatz.Rechnungsdatum)>" & sDateEnd & " And (tblUmsatz.Rechnungsdatum)<" & sDateMin & ") AND ((tblUmsatz.DBSaveErr)=False));"

                myCmd.CommandText = sSql
                myDataReader = myCmd.ExecuteReader

                lBruttoDetail = 0
                If myDataReader.HasRows Then
                    Do While myDataReader.Read()
                        lBruttoDetail += myDataReader("GesamtBrutto")
                    Loop
                End If
                myDataReader.Close()

                ' Runs on the DatUmsatz_be connection, which is still open, and clears
                ' TresorSaveTime for its sales that have no KassenID.
                myCmdBE.CommandText = "UPDATE tblUmsatz SET tblUmsatz.TresorSaveTime = Null WHERE (((tblUmsatz.KassenID) Is Null));"
                myCmdBE.ExecuteNonQuery()

                If lBruttoKassDetail <> lBruttoDetail Then
                    ErrSave = 1
                End If
            End If

            ' Final cleanup of the working tables in the temporary database before the connections
            ' are closed.
            myCmd_Temp.Connection = myConn_Temp

            myConn_Temp.Open()
            myDtSchema_Temp = myConn_Temp.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables,
                                                New Object() {Nothing, Nothing, Nothing, "TABLE"})
            ''Lösche die temporären Tabellen
            For Each myRow As Object In myDtSchema_Temp.Rows
                myTableName = myRow("Table_Name")
                If myTableName = "tblUmsatz_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatz_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzDetail_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzDetail_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzReDetails_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzReDetails_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                ElseIf myTableName = "tblUmsatzDetail2_tmp" Then
                    myCmd_Temp.CommandText = "DROP TABLE tblUmsatzDetail2_tmp;"
                    myCmd_Temp.ExecuteNonQuery()
                End If
            Next

            myConn_Temp.Close()
            ' All three connections are closed before success is reported, and the temporary
            ' database is left without working tables.
            myConn.Close()
            myConn_Datum.Close()
            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2034")
        End Try
FunctionError:
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Assigns lUserID to closings that have UserID 0 and a date after a fixed date and before
    ''' today.
    ''' </summary>
    Public Function Tresor_Update2035(sBackendPath As String, lUserID As Integer) As Boolean
        Dim myConn As New OleDbConnection

        Dim MySql As String

        Dim Ergebnis As Boolean = False

        Try
            ' Today as a # date literal. The comparison is strict, so today's closings are not
            ' changed.
            Dim sDate = Format(Date.Now, "yyyy-MM-dd")
            sDate = "#" & sDate & "#"

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            ' lUserID is an Integer, so concatenating it into the statement inserts a plain
            ' number.
            MySql = "UPDATE tblTageabschluss SET tblTageabschluss.UserID = " & lUserID & " " &
                    "WHERE (((tblTageabschluss.Tagesdatum)>#5/20/2019# And (tblTageabschluss.Tagesdatum)< " & sDate & ") AND ((tblTageabschluss.UserID)=0));"

            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)
            myCmd.Connection = myConn

            myConn.Open()
            myCmd.ExecuteNonQuery()
            myConn.Close()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2035")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Widens FehlerGrund to Memo and adds TaxBelegID and TaxDetailID, set to 0 on all rows. It
    ''' also indexes tblBelegNr on BelegSelect and ErstellDatum and resets DBSaveErr to 0 (False)
    ''' for every sale.
    ''' </summary>
    Public Function Tresor_Update2037(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection

        Dim MySql As String
        Dim Ergebnis As Boolean = False

        Try
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            ' Memo removes the Text(250) limit that Tresor_Update2019 gave FehlerGrund.
            MySql = "ALTER TABLE tblBelegReNr_Error ALTER COLUMN FehlerGrund Memo;"
            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)
            myCmd.Connection = myConn
            myConn.Open()
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TaxBelegID Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_Detail ADD COLUMN TaxDetailID Integer Default 0"
            myCmd.ExecuteNonQuery()

            ' Sets 0 explicitly on every existing row, so that no row is left without a value.
            myCmd.CommandText = "UPDATE tblUmsatz SET tblUmsatz.TaxBelegID = 0;"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "UPDATE tblUmsatz_Detail SET tblUmsatz_Detail.TaxDetailID = 0;"
            myCmd.ExecuteNonQuery()

            ' Two more indexes on tblBelegNr. Each fails if an index of that name already exists,
            ' which skips the DBSaveErr reset that follows.
            myCmd.CommandText = "CREATE INDEX BelegSelect ON tblBelegNr (BelegSelect);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "CREATE INDEX ErstellDatum ON tblBelegNr (ErstellDatum);"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "Update tblUmsatz SET tblUmsatz.DBSaveErr = 0"
            myCmd.ExecuteNonQuery()

            myConn.Close()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2037")
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Resets the backend's tax IDs and copies TaxBelegID and TaxDetailID from DatUmsatz_be.mdb
    ''' onto matching backend rows. It then adds PCModell and PCSeriennr to tblTageabschluss and
    ''' copies the backend's Storno flag into DatUmsatz_be for cancelled sales after a fixed date.
    ''' </summary>
    Public Function Tresor_Update2038(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection

        Dim MySql As String
        Dim myDSImp As New DataSet
        Dim myPath As String

        Dim myCmd As OleDbCommand

        Dim bTaxCorrected As Byte = 0
        Dim Ergebnis As Boolean = False
        Dim iCheckCount As Integer = 0

        Try
            myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatUmsatz_be.mdb"

            ' Opened once for the whole step and closed in the Finally.
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myConn.Open()

            ' Resetting all tax IDs to 0 first means backend rows without a counterpart end up
            ' with 0 after the copies.
            MySql = "UPDATE tblUmsatz SET tblUmsatz.TaxBelegID = 0;"
            myCmd = New OleDbCommand(MySql, myConn)
            myCmd.ExecuteNonQuery()
            MySql = "UPDATE tblUmsatz_Detail SET tblUmsatz_Detail.TaxDetailID = 0;"
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            MySql = "UPDATE [" & myPath & "].tblUmsatz INNER JOIN tblUmsatz AS tblUmsatz_1 " &
                    "ON tblUmsatz.Umsatz_ID = tblUmsatz_1.Umsatz_ID " &
                    "SET tblUmsatz_1.TaxBelegID = [tblUmsatz]![TaxBelegID] " &
                    "WHERE (((tblUmsatz.TaxBelegID)>0));"
            ' The unaliased tblUmsatz is DatUmsatz_be's table and tblUmsatz_1 is the backend's.
            ' Only backend sales whose DatUmsatz_be counterpart has a positive TaxBelegID receive
            ' it; all others keep the 0 set above.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            MySql = "UPDATE [" & myPath & "].tblUmsatz_Detail AS tblUmsatz_Detail1 INNER JOIN tblUmsatz_Detail ON tblUmsatz_Detail1.ID_DetailGuid " &
                        "= tblUmsatz_Detail.ID_DetailGuid " &
                        "SET tblUmsatz_Detail.TaxDetailID = [tblUmsatz_Detail1]![TaxDetailID] " &
                        "WHERE (((tblUmsatz_Detail1.TaxDetailID)>0));"
            ' Detail lines are matched by ID_DetailGuid, not by sale ID. tblUmsatz_Detail1 is
            ' DatUmsatz_be's table, and the SET writes into the backend's table.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN PCModell Text(50)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN PCSeriennr Text(50)"
            myCmd.ExecuteNonQuery()

            MySql = "UPDATE [" & myPath & "].tblUmsatz AS tblUmsatz_1 INNER JOIN tblUmsatz ON tblUmsatz_1.Umsatz_ID = tblUmsatz.Umsatz_ID " &
                    "SET tblUmsatz_1.Storno = [tblUmsatz]![Storno] " &
                    "WHERE (((tblUmsatz.Rechnungsdatum)>#10/15/2019#) AND ((tblUmsatz.Storno)=1));"
            ' The alias roles are reversed here: tblUmsatz_1 is DatUmsatz_be's table and receives
            ' Storno from backend sales whose Storno is 1.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2038")
        Finally
            ' Closes the backend connection whether or not a statement failed.
            myConn.Close()
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Repeats the Storno copy into DatUmsatz_be, adds TSE and StammID columns to the backend's
    ''' closing, sale and detail tables, and drops the two net amount columns from tblUmsatz. In
    ''' DatLog.accdb it then creates tblLogTSE and tblLogTSEOut and adds TSE columns to
    ''' tblKassSicherheit.
    ''' </summary>
    Public Function Tresor_Update2040(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection

        Dim MySql As String

        Dim Ergebnis As Boolean = False

        Try
            Dim myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatUmsatz_be.mdb"

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myConn.Open()

            MySql = "UPDATE [" & myPath & "].tblUmsatz AS tblUmsatz_1 INNER JOIN tblUmsatz ON tblUmsatz_1.Umsatz_ID = tblUmsatz.Umsatz_ID " &
                    "SET tblUmsatz_1.Storno = [tblUmsatz]![Storno] " &
                    "WHERE (((tblUmsatz.Rechnungsdatum)>#10/15/2019#) AND ((tblUmsatz.Storno)=1));"
            Dim myCmd As New OleDbCommand(MySql, myConn)
            ' Same alias layout as in Tresor_Update2038: DatUmsatz_be's tblUmsatz_1 receives the
            ' backend's Storno value.
            myCmd.ExecuteNonQuery()
            ' The StammID column added here is filled later by Tresor_Update2041.
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_ID Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN StammID Integer Default 0"
            myCmd.ExecuteNonQuery()
            ' Sets TSE_ID to 0 on every existing closing.
            myCmd.CommandText = "UPDATE tblTageabschluss SET tblTageabschluss.TSE_ID = 0;"
            myCmd.ExecuteNonQuery()

            ' TSE columns on tblUmsatz: the numeric ones default to 0, while the dates and texts
            ' start empty.
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_ID Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_StartTrans Date"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_FinishTrans Date"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_Signatur Text(100)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_SignaturCounter Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_TransaktionsNr Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_Error Text(200)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_ProcessTypeID Byte Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TransaktionstypID Byte Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN TSE_SerialNo Text(80)"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblUmsatz_Detail ADD COLUMN ProcessID Integer Default 0"
            myCmd.ExecuteNonQuery()

            ' Dropping UmNettoVollMwSt and UmNettoRedMwSt removes columns that Tresor_Update2023
            ' writes, so that step has to run before this one.
            myCmd.CommandText = "ALTER TABLE tblUmsatz DROP COLUMN UmNettoVollMwSt;"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblUmsatz DROP COLUMN UmNettoRedMwSt;"
            myCmd.ExecuteNonQuery()
            myConn.Close()

            'tblLogTSE anlegen
            Dim MyDBLogPath = IO.Path.GetDirectoryName(sBackendPath)
            MyDBLogPath += "\DatLog.accdb"
            ' The command is moved to DatLog.accdb. All remaining statements in this method run
            ' there, and the Finally closes this second connection.
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyDBLogPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            myConn.Open()
            myCmd.Connection = myConn

            MySql = "CREATE TABLE tblLogTSE" &
                            " (LogTime Date, " &
                            "UserName Text(50) WITH COMPRESSION, " &
                            "PCID Text(50) WITH COMPRESSION, " &
                            "LogInfo Memo WITH COMPRESSION, " &
                            "ProgFunction Text(100) WITH COMPRESSION, " &
                            "ProcessTypeID Byte Default 0, " &
                            "ProcessData Memo WITH COMPRESSION, " &
                            "TSE_ID Long Default 0, " &
                            "TSE_StartTrans Date, " &
                            "TSE_FinishTrans Date, " &
                            "TSE_Signatur Text(100) WITH COMPRESSION, " &
                            "TSE_SigCounter Long Default 0, " &
                            "TSE_TransactionNo Long Default 0, " &
                            "TSE_Error TEXT(200) WITH COMPRESSION, " &
                            "TSE_SerialNumber Text(100)  WITH COMPRESSION, " &
                            "KassenID Text(50) WITH COMPRESSION, " &
                            "TransaktionsTypID Byte Default 0, " &
                            "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"

            ' Log table for TSE operations, keyed by an autonumber. Its text columns use Unicode
            ' compression.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            MySql = "CREATE TABLE tblLogTSEOut" &
                            " (TSEID Integer Default 0, " &
                            "SerialNumber Text(100) WITH COMPRESSION, " &
                            "UniqueID Text(100) WITH COMPRESSION, " &
                            "PublicKey Text(200) WITH COMPRESSION, " &
                            "OutTime Date, " &
                            "OutGrund Text(250) WITH COMPRESSION, " &
                            "OutProgFunction Text(250) WITH COMPRESSION, " &
                            "KassenID Text(50) WITH COMPRESSION, " &
                            "UserName TEXT(100) WITH COMPRESSION, " &
                            "LfdID Counter CONSTRAINT PrimaryKey PRIMARY KEY);"

            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            ' tblKassSicherheit is expected in DatLog.accdb. If it is missing, the first ALTER
            ' fails and none of these columns are added.
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_ID Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_StartTrans Date"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_FinishTrans Date"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_Signatur Text(100)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_SignaturCounter Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_TransaktionsNr Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_Error Text(200)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_ProcessTypeID Byte Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TSE_ProcessData Memo"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblKassSicherheit ADD COLUMN TransaktionstypID Byte Default 0"
            myCmd.ExecuteNonQuery()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2040")
        Finally
            myConn.Close()
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Extends tblLogTSEOut in DatLog.accdb and adds turnover and TSE columns to the backend's
    ''' tblTageabschluss. It also replaces the ProgVersion, PCModell and PCSeriennr columns of
    ''' closings and sales with a StammID looked up in DatDaten_be.mdb.
    ''' </summary>
    Public Function Tresor_Update2041(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection

        Dim MySql As String

        Dim Ergebnis As Boolean = False

        Try
            Dim myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatDaten_be.mdb"
            Dim MyDBLogPath As String

            ''tblLogTSEOut erweitern um das Feld TSEOnTime
            myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatDaten_be.mdb"
            MyDBLogPath = IO.Path.GetDirectoryName(sBackendPath)
            MyDBLogPath += "\DatLog.accdb"

            MySql = "ALTER TABLE tblLogTSEOut ADD COLUMN TSEOnTime Date"

            ' The first connection goes to DatLog.accdb, and only the two tblLogTSEOut statements
            ' run on it.
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & MyDBLogPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            Dim myCmd As New OleDbCommand(MySql, myConn)

            myCmd.Connection = myConn
            myConn.Open()

            myCmd.ExecuteNonQuery()

            ' Index on KassenID for lookups in tblLogTSEOut.
            myCmd.CommandText = "CREATE INDEX KassenID ON tblLogTSEOut (KassenID);"
            myCmd.ExecuteNonQuery()
            myConn.Close()

            ''tblTageabschluss erweitern
            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            myConn.Open()
            myCmd.Connection = myConn

            ' Each ALTER fails if its column already exists, and such a failure leaves the StammID
            ' mapping below undone.
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN UmsatzFLL Currency Default 0"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_StartTrans Date"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN ZahleingangFLL Currency Default 0"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_FinishTrans date"
            myCmd.ExecuteNonQuery()

            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_Signatur Text(100)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_SignaturCounter Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_TransaktionsNr Integer Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_Error Text(200)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_ProcessTypeID Byte Default 0"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN TransaktionstypID Byte Default 0"
            myCmd.ExecuteNonQuery()

            ''''die Felder PCMODEL und PCSERIALNR überführen in eine StammID
            MySql = "UPDATE tblTageabschluss INNER JOIN [" & myPath & "].tblStammHistorie_Detail ON (tblTageabschluss.KassenID " & _
                        "= tblStammHistorie_Detail.cashserialno) And (tblTageabschluss.ProgVersion = tblStammHistorie_Detail.softwareversion) " &
                        "SET tblTageabschluss.StammID = [tblStammHistorie_Detail]![StammID];"

            ' Matches closings to tblStammHistorie_Detail in DatDaten_be, comparing KassenID with
            ' cashserialno and ProgVersion with softwareversion. It copies the matched StammID
            ' into the column that Tresor_Update2040 added; closings without a match keep their
            ' StammID. ProgVersion must still exist at this point, which is why the drops come
            ' afterwards.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            ''''die Felder PCSERIALNR und ProgVersion streichen
            myCmd.CommandText = "ALTER TABLE tblTageabschluss DROP COLUMN ProgVersion;"
            ' The source columns are dropped only after the mapping has used them.
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss DROP COLUMN PCModell;"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss DROP COLUMN PCSeriennr;"
            myCmd.ExecuteNonQuery()

            ''''die Felder StammID eintragen
            myCmd.CommandText = "ALTER TABLE tblUmsatz ADD COLUMN StammID Integer Default 0"
            myCmd.ExecuteNonQuery()

            MySql = "UPDATE tblUmsatz INNER JOIN [" & myPath & "].tblStammHistorie_Detail  ON (tblUmsatz.KassenID " & _
                        "= tblStammHistorie_Detail.cashserialno) AND (tblUmsatz.ProgVersion = tblStammHistorie_Detail.softwareversion) " &
                        "SET tblUmsatz.StammID = [tblStammHistorie_Detail]![StammID];"

            ' Same StammID mapping for sales, using the ProgVersion column that Tresor_Update2033
            ' added to tblUmsatz.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            'ProgVersion als Feld löschen
            myCmd.CommandText = "ALTER TABLE tblUmsatz DROP COLUMN ProgVersion;"
            ' tblUmsatz.ProgVersion is dropped only after its StammID has been derived.
            myCmd.ExecuteNonQuery()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2041")
        Finally
            myConn.Close()
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Adds TSE_ProcessData and Zeitstempel to the backend's tblTageabschluss and derives
    ''' Zeitstempel from the TID text for closings that have a TSE_StartTrans.
    ''' </summary>
    Public Function Tresor_Update2044(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection
        Dim MySql As String

        Dim Ergebnis As Boolean = False

        Try
            Dim MyDBLogPath As String

            MyDBLogPath = IO.Path.GetDirectoryName(sBackendPath)
            MyDBLogPath += "\DatLog.accdb"

            MySql = "ALTER TABLE tblTageabschluss ADD COLUMN TSE_ProcessData Memo WITH Compression"

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")

            Dim myCmd As New OleDbCommand(MySql, myConn)

            myCmd.Connection = myConn
            myConn.Open()

            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblTageabschluss ADD COLUMN Zeitstempel Date"
            myCmd.ExecuteNonQuery()
            ' Reads TID by fixed positions: characters 1–2 are the day, 3–4 the month, 5–8 the
            ' year, 9–10 the hour, 11–12 the minute and 13–14 the second. DateSerial builds the
            ' date, and the time parts are appended with a space and colons. For example,
            ' characters 9 to 14 reading 101530 give the time 10:15:30.
            MySql = "UPDATE tblTageabschluss SET tblTageabschluss.Zeitstempel = DateSerial(Right(Left([tid],8),4),Right(Left([tid],4),2),Left([TID],2)) " &
                        "& " & Chr(34) & " " & Chr(34) & " & Right(Left([tid],10),2) & " & Chr(34) & ":" & Chr(34) & " & Right(Left([tid],12),2) " &
                        "& " & Chr(34) & ":" & Chr(34) & " & Right(Left([tid],14),2) WHERE ((Not (tblTageabschluss.TSE_StartTrans) Is Null));"
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2044")
        Finally
            myConn.Close()
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Adds customer address columns to tblUmsatz_ReDetails and fills them, for sales after a fixed
    ''' date, from the customer and salutation tables in DatDaten_be.mdb. Sales with UmsatzArt below
    ''' 3 get new invoice-detail rows, while sales with UmsatzArt 3 have their existing rows
    ''' updated.
    ''' </summary>
    Public Function Tresor_Update3002(sBackendPath As String) As Boolean
        Dim myConn As New OleDbConnection

        Dim MySql As String
        Dim myDSImp As New DataSet

        Dim Ergebnis As Boolean = False

        Try
            Dim myPath = IO.Path.GetDirectoryName(sBackendPath)
            myPath += "\DatDaten_be.mdb"

            myConn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sBackendPath & ";Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            MySql = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnFirma Text(60)"

            Dim myCmd As New OleDbCommand(MySql, myConn)
            Dim myDa As New OleDbDataAdapter(myCmd)

            myConn.Open()
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnAdressZusatz Text(100)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnAnrede Text(50)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnName Text(60)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnVorname Text(60)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnStrasse Text(150);"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnPLZ Text(15)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnOrt Text(150)"
            myCmd.ExecuteNonQuery()
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KdnCountry Text(100)"
            myCmd.ExecuteNonQuery()
            ' KundenTyp defaults to 1.
            myCmd.CommandText = "ALTER TABLE tblUmsatz_ReDetails ADD COLUMN KundenTyp Integer Default 1"
            myCmd.ExecuteNonQuery()

            'Copy Values from DatDaten_be
            'aus der Kundendatei lesen, sind die Kundenattribute ebenso belegt
            'die Anrede zur Nummer über tblAnrede umsetzen
            MySql = "INSERT INTO tblUmsatz_ReDetails ( KdnNr, KdnName, KdnVorname, KdnFirma, KdnStrasse, KdnPLZ, KdnOrt, KundenTyp, U_ID, KdnCountry, KdnAnrede, " &
                        "KdnAdressZusatz ) SELECT tblKundendaten.KundenNr, tblKundendaten.Kunden_Name, tblKundendaten.Kunden_Vorname, tblKundendaten.Firma, tblKundendaten.Straße, " &
                        "tblKundendaten.PLZ, tblKundendaten.Ort, tblKundendaten.KundenTyp, tblUmsatz.Umsatz_ID, tblKundendaten.Land, tblAnrede.Anrede_Text, tblKundendaten.AdressZusatz " &
                        "FROM (tblUmsatz INNER JOIN [" & myPath & "].tblKundendaten ON tblUmsatz.Kunden_ID = tblKundendaten.Kunden_ID) " &
                        "INNER JOIN [" & myPath & "].tblAnrede ON tblKundendaten.Anrede = tblAnrede.Anrede_ID " &
                        "WHERE (((tblUmsatz.Rechnungsdatum)>#7/1/2020#) AND ((tblUmsatz.UmsatzArt)<3));"
            ' The inner joins to tblKundendaten and tblAnrede mean that a sale whose customer or
            ' salutation is not found gets no row. The salutation number is turned into its text
            ' through tblAnrede.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            MySql = "UPDATE ((tblUmsatz INNER JOIN [" & myPath &
                        "].tblKundendaten ON tblUmsatz.Kunden_ID = tblKundendaten.Kunden_ID) INNER JOIN tblUmsatz_ReDetails ON tblUmsatz.Umsatz_ID = tblUmsatz_ReDetails.U_ID) " &
                        "INNER JOIN [" & myPath & "].tblAnrede ON tblKundendaten.Anrede = tblAnrede.Anrede_ID SET tblUmsatz_ReDetails.KdnFirma = [tblKundendaten]![Firma], " &
                        "tblUmsatz_ReDetails.KdnName = [tblKundendaten]![Kunden_Name], tblUmsatz_ReDetails.KdnVorname = [tblKundendaten]![Kunden_Vorname], " &
                        "tblUmsatz_ReDetails.KdnStrasse = [tblKundendaten]![Straße], " &
                        "tblUmsatz_ReDetails.KdnPLZ = [tblKundendaten]![PLZ], tblUmsatz_ReDetails.KdnOrt = [tblKundendaten]![Ort], tblUmsatz_ReDetails.KundenTyp = [tblKundendaten]![KundenTyp], " &
                        "tblUmsatz_ReDetails.KdnCountry = [tblKundendaten]![Land], tblUmsatz_ReDetails.KdnAnrede = [tblAnrede]![Anrede_Text], " &
                        "tblUmsatz_ReDetails.KdnAdressZusatz = [tblKundendaten]![AdressZusatz]  WHERE (((tblUmsatz.Rechnungsdatum)>#7/1/2020#) AND ((tblUmsatz.UmsatzArt)=3));"
            ' The update touches only sales of UmsatzArt 3 that already have an invoice-detail
            ' row, because tblUmsatz_ReDetails is joined with an inner join.
            myCmd.CommandText = MySql
            myCmd.ExecuteNonQuery()

            myConn.Close()

            Ergebnis = True

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_Update3002")
        End Try
        Return Ergebnis
    End Function

    Private Sub ReNewProcessData_in_Tagesabschluss()
        Try

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Fehler in - Tresor_Update2044")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Write-only staging value. ColUpdate_Fill and ColTaxCheck_Fill copy it into their items at
    ''' the time they are called.
    ''' </summary>
    Public WriteOnly Property UmsatzID As String
        Set(value As String)
            UmsatzIDValue = value
        End Set
    End Property
    ''' <summary>
    ''' Staging value for ColUpdate_Fill; it becomes the UserID that Update_UserIDKorrektur writes.
    ''' </summary>
    Public WriteOnly Property UserID As Integer
        Set(value As Integer)
            UserIDValue = value
        End Set
    End Property
    ''' <summary>
    ''' Staging value for ColKassenID_Fill and ColTaxCheck_Fill.
    ''' </summary>
    Public WriteOnly Property KassenID As String
        Set(value As String)
            KassenIDValue = value
        End Set
    End Property
    ''' <summary>
    ''' Staging value for ColKassenID_Fill; Tresor_Update2032 compares it with
    ''' tblTageabschluss.PCID.
    ''' </summary>
    Public WriteOnly Property PCIndex As String
        Set(value As String)
            PCIndexValue = value
        End Set
    End Property
    ''' <summary>
    ''' Staging value for ColTaxCheck_Fill; the backing field starts at 0.
    ''' </summary>
    Public WriteOnly Property TaxTresorID As Integer
        Set(value As Integer)
            TaxTresorIDValue = value
        End Set
    End Property

    ''' <summary>
    ''' Queued item for Update_UserIDKorrektur: the sale to change and the user to assign to it.
    ''' </summary>
    Private Class InitUpdateClass
        Public iUmsatzID As String
        Public iUserID As Integer = 0
    End Class
    ''' <summary>
    ''' Detail-line count of one sale, read from DatUmsatz_be in Tresor_Update2022 and compared with
    ''' the backend's count.
    ''' </summary>
    Private Class InitTresorClass
        Public iUmsatzID As String
        Public iCountDetail As Integer = 0
    End Class
    ''' <summary>
    ''' PC index and KassenID pair that Tresor_Update2032 applies.
    ''' </summary>
    Private Class InitColKassenID
        Public iPCIndex As String
        Public iKassenID As String
    End Class
    ''' <summary>
    ''' Item stored by ColTaxCheck_Fill. Both strings start as Nothing and the ID starts at 0.
    ''' </summary>
    Private Class InitColTaxCheck
        Public iKassenID As String = Nothing
        Public iTaxTresorID As Integer = 0
        Public iUmsatzID As String = Nothing
    End Class
    ''' <summary>
    ''' Tax amounts of one sale, read from DatUmsatz_be and written to the backend by
    ''' Tresor_Update2023.
    ''' </summary>
    Private Class InitUpdate2023
        Public iUmsatzID As String
        Public iUmBruttoVollMwSt As Decimal
        Public iUmBruttoRedMwSt As Decimal
        Public iUmNettoVollMwSt As Decimal
        Public iUmNettoRedMwSt As Decimal
        Public iUmsatzNullMwSt As Decimal
    End Class
    ''' <summary>
    ''' Backend sale ID and receipt number, used by Tresor_Update2024 to fill unprocessed numbers in
    ''' DatUmsatz_be.
    ''' </summary>
    Private Class InitUpdate2024
        Public iUmsatzID As String
        Public iReNr As String
    End Class

End Class

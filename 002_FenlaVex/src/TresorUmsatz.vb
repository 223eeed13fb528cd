' Stores till receipts and daily closings in a password-protected OLE DB backend through one
' shared connection, and reads closing data back for hash comparison. For each record, a caller
' sets the public properties and then calls the matching Col..._Fill with a string key, which
' copies those values into a private record class. This repeats for header, line items, invoice
' details and TSE data. TresorUmsatzSave then opens the connection, checks the backend's indexes
' and relations, draws the next receipt number, writes header, line and invoice rows, and stamps
' the number row as used. The property backing fields are shared between record kinds, so the
' order of property sets, Fill, Read and Reset calls decides which values end up in which record.
' AccTresorCon_Open has to run first, because it stores the backend path and the program path in
' My.Settings, which later calls use for the database and the log folder.
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO

''' <summary>
''' Exposes the class to COM with the three GUID constants below as class, interface and events
''' identifiers. Changing any of them gives the class a different COM identity for callers that were
''' built against the old one.
''' </summary>
<ComClass(TresorUmsatz.ClassId, TresorUmsatz.InterfaceId, TresorUmsatz.EventsId)>
Public Class TresorUmsatz

#Region "COM-GUIDs"
    Public Const ClassId As String = "3A10AAE1-0CFF-47D8-88F6-304FC5B9BF03"
    Public Const InterfaceId As String = "D92141B3-BAF6-42B4-9377-57B8BB5F2EDB"
    Public Const EventsId As String = "26B6CB7A-6241-40CD-BDB2-8B8F0933E9F7"
#End Region

    ''' <summary>
    ''' Header records (InitUmsatzClass) added by ColUmsatzStamm_Fill. UmsatzSave writes one
    ''' tblUmsatz row per entry, and TSE_KassenBeleg builds its string from them. The field is
    ''' public, so callers can also count or replace the list directly.
    ''' </summary>
    Public colUmsatzStamm As New Collection
    ''' <summary>
    ''' Line-item records added by ColUmsatzDetail_Fill and written to tblUmsatz_Detail by
    ''' UmsatzDetailSave in collection order.
    ''' </summary>
    Public colUmsatzDetail As New Collection
    ''' <summary>
    ''' Invoice-detail records. When this list is empty, Umsatz_ReDetailSave returns True without
    ''' touching the database.
    ''' </summary>
    Public colUmsatzReDetails As New Collection
    ''' <summary>
    ''' Daily-closing records, which Tresor_TagesabschlussDatenAdd writes to tblTageabschluss.
    ''' </summary>
    Public colTagesabschluss As New Collection
    ''' <summary>
    ''' Sales queued by ColUmsatzAVCheck_Fill; UmsatzAVCheck_Execute later rewrites their stored
    ''' rows as failed. Only UmsatzID, the signature text and UmsatzArt are filled in these records.
    ''' </summary>
    Public colUmsatzAVCheck As New Collection
    ''' <summary>
    ''' TSE records. Every header row and closing row takes its TSE columns from this list, and with
    ''' several entries the last one overwrites the earlier ones.
    ''' </summary>
    Public colTSE As New Collection
    ''' <summary>
    ''' Per-sale, per-payment-type totals loaded by TAHashCheck or TAHashCheck_KassenID. They are
    ''' keyed "1", "2", "3" and so on, so ColTACheck_Read can fetch them by a 1-based index.
    ''' </summary>
    Private colTAHashCheck As New Collection
    '
    Public conTresor As New OleDb.OleDbConnection
    ''' <summary>
    ''' Timestamp taken for each header row in UmsatzSave. The value of the last row becomes
    ''' DBTresorSaveDateTime_ after a successful update.
    ''' </summary>
    Private dSaveTime As Date
    ''
    'init Object Klasse für unbekannte Typen!
    Private Class InitTSEClass 'TSE Ausgliederung 01 Private 30.08.2020
        Public iTSEID As Integer = 0
        Public iTSEStartTrans As Date
        Public iTSEFinishTrans As Date
        Public iTSESignatur As String
        Public iTSESignaturCounter As Integer
        Public iTSETransactionNo As Integer
        Public iTSEError As String '' TSE-Fehler - Ja/Nein
        Public iTSEProcessTypID As Byte 'TSE-Abschluss- 0 = Umsatz - 1 = Umsatz-Storno - 2 = Tagesabschluss - 3 = Monatsabschluss - 4 = Jahresabschluss
        Public iTSESerialNo As String
        Public iTSEProcessData As String
    End Class
    ''' <summary>
    ''' Header snapshot built by ColUmsatzStamm_Fill. The three amount fields are Decimal, so the
    ''' Double backing values pass through a conversion that keeps at most 15 significant digits.
    ''' For example, a Double of 0.1 + 0.2 arrives here as exactly 0.3.
    ''' </summary>
    Private Class InitUmsatzClass
        Public iUmsatzID As String
        Public iRechnungsNr As String
        ''' <summary>
        ''' Long here, although the KundenID property and its backing field are Integer.
        ''' </summary>
        Public iKundenID As Long = 0
        Public iReDatum As Date
        Public iUmsatzzeit As Date
        Public iPCID As String
        Public iStorno As Byte
        ''' <summary>
        ''' Holds the Date default when no due date was set. UmsatzSave skips the column when the
        ''' value equals the base-date literal, and the log prints it only when it is later than its
        ''' threshold literal.
        ''' </summary>
        Public iFaelligDatum As Date
        Public iA4 As Boolean
        Public iBruttoNetto As Byte
        Public iUserID As Integer
        Public iReJahr As Integer
        Public iMwStKennung As String
        ''' <summary>
        ''' Filled from the UmsatzSignatur property. UmsatzSave ignores it and writes a freshly
        ''' computed signature instead.
        ''' </summary>
        Public iUmsatzSignatur As String 'Hauptsignatur
        Public iUmBruttoVollMwSt As Decimal
        Public iUmBruttoRedMwSt As Decimal
        Public iUmsatzNullMwSt As Decimal
        ''' <summary>
        ''' UmsatzAVCheck_Execute and UmsatzDBErr_Mark set the stored UmsatzArt column to 0 when a
        ''' sale is marked as failed.
        ''' </summary>
        Public iUmsatzArt As Integer
        Public iKassenID As String ' - eindeutige KassenID
        Public iUmZaehlerSignatur As String 'z.Z. nicht enthalten - geplante Nutzung in der Filialstruktur
        ''' <summary>
        ''' Written unchanged to the SignArt column and printed in the header log.
        ''' </summary>
        Public iSignArt As Byte  'Kennschlüssel Signatur - Erweiterung des Rechenansatzes!
        'Neue Felder ab CP-Version - 2.15.1
        Public iProgVersion As String
        'Taxumtellung
        Public iTaxTresBelegID As Integer = 0
        'Taxumtellung 27.07.2020 
        Public iTransaktionsTypID As Byte = 0
        'ReStatus - 0 - Beleg , 1 - Rechnung, 2 - Storno-Kassenbeleg , 3 - Storno-Rechnung, 4 = 'Nullabweichung' 
        Public iStammID As Integer = 0
        ''' <summary>
        ''' Payment flag read by TSE_KassenBeleg: 1 yields "Bar", and every other value yields
        ''' "Unbar".
        ''' </summary>
        Public iBarUnbar As Byte
    End Class
    ''' <summary>
    ''' Line-item snapshot. iUmDetailID is written to U_ID, and the hash-check queries join U_ID to
    ''' tblUmsatz.Umsatz_ID, so it has to equal the header's UmsatzID.
    ''' </summary>
    Private Class InitUmsatzDetailClass
        Public iUmDetailID As String '' Schlüssel-Verknüpfung zur Umsatz-StammDaten!
        Public iDetailGuid As String
        Public iArtikelNr As String
        Public iArtikelbezeichnung As String
        Public iMenge As Double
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
        ''' <summary>
        ''' Payment type of the line. The hash checks group totals by it, and both failure-marking
        ''' methods reset it to 0.
        ''' </summary>
        Public iZahlungsart As Integer
        Public iEinheit As String
        Public iLieferscheinNr As String
        ''' <summary>
        ''' Can be rewritten for all lines of a sale afterwards by DBTresor_KartenArt.
        ''' </summary>
        Public iUZA As Integer
        Public iKontoNr As String
        Public iGegenkonto As String
        Public iRabattSatz As Double
        Public iInfoZusatz As String
        Public iAGroesse As String
        Public iAZusatz As String
        Public iEK As Double
        Public iBestellNr As String
        Public iErlaeuterungen As String
        Public iEPNetto As Double
        Public iVMPAddOn As String
        Public iVMPArtikel As Boolean
        Public iDatevBuSchluessel As String
        Public iDatevKostStell1 As String
        Public iAutoRoundBu As Boolean
        Public iRetour As Boolean
        'NB 15.06.2023 Erweiterte CashPro Felder
        Public lSetID As Integer
        Public iSortField As Integer
        ''' <summary>
        ''' Base number. UmsatzDetailSave adds the 1-based position of the line in the collection
        ''' before it writes TaxDetailID.
        ''' </summary>
        Public iTaxTresDetailID As Integer
        Public iProcessID As Integer
    End Class
    ''' <summary>
    ''' Invoice-detail snapshot. iReUID takes the current UmsatzID rather than a key of its own. The
    ''' customer name and address fields are written only for version 102 and above.
    ''' </summary>
    Private Class InitUmsatzReDetailClass
        Public iReUID As String
        Public iReAdresse As String
        Public iAufbewahrHinweis As Boolean
        Public iKdnUIDNummer As String
        Public iSkonto As Double
        Public iSkontoTageA As Integer
        Public iSkontoTageB As Integer
        Public iZahlungsinfo As String
        Public iKdnInfoText As String
        Public iBetragErhalten As Boolean
        Public iEKRechnung As Byte
        Public iKdnNr As String
        Public iVATReversed As Boolean
        Public iLiefDatum As Date
        Public iProjektnummer As String
        Public iBestelltDurch As String
        Public iKdnFirma As String
        Public iKdnAnrede As String
        Public iKdnName As String
        Public iKdnVorname As String
        Public iKdnStrasse As String
        Public iKdnPLZ As String
        Public iKdnOrt As String
        Public iKdnCountry As String
        Public iKundentyp As Short 'NEU FÜR ALTE ADAPTER
        Public iKdnAdressZusatz As String 'NEU FÜR ALTE ADAPTER
    End Class
    ''' <summary>
    ''' Daily-closing snapshot. All amounts are Double here, although several backing fields are
    ''' Decimal or Integer. The Muenze and Schein fields hold the Integer counts converted to
    ''' Double.
    ''' </summary>
    Private Class InitTagesabschlussClass
        'Tagesabschluss Log
        Public iPCID As String
        Public iUserID As Integer
        Public iKBestandAlt As Double
        Public iKBestandNeu As Double
        Public iTagesDatum As Date
        Public iErledigt As Byte
        Public iTID As String
        Public iBarverkauf As Double
        Public iBezahlteRechnung As Double
        Public iSonstBareinnahmen As Double
        Public iBarentnahme As Double
        Public iKassenentnahme As Double
        Public iSollBestand As Double
        Public iIstBestand As Double
        Public iKassendifferenz As Double
        Public iEntnahmeBank As Double
        Public iKartenzahlung As Double
        ''' <summary>
        ''' Written to the TAHash column. TAHashWert_InTable reads it back later by TID.
        ''' </summary>
        Public iTAHash As String
        Public iMuenze1 As Double
        Public iMuenze2 As Double
        Public iMuenze3 As Double
        Public iMuenze4 As Double
        Public iMuenze5 As Double
        Public iMuenze6 As Double
        Public iMuenze7 As Double
        Public iMuenze8 As Double
        Public iSchein1 As Double
        Public iSchein2 As Double
        Public iSchein3 As Double
        Public iSchein4 As Double
        Public iSchein5 As Double
        Public iSchein6 As Double
        Public iSchein7 As Double
        Public iTANr As Long
        Public iVerified As String
        Public iErstellArt As Byte
        Public iKassenID As String
        'Neues Feld supporten für CP-Vers. 2.15.1
        Public iProgVersion As String
        Public iTaxPCModel As String '' Kassenmodell
        Public iTaxPCSerialNo As String '' Seriennummer der Kasse
        'TaxReady
        'Ab 31.07.2020'Neues Feld aufnehmen ITransaktionsTyp
        Public iStammID As Integer
        Public iTransaktionsTypID As Byte = 0
        Public iUmsatzFll As Double = 0#
        Public iZahlEingangFll As Double = 0#
        Public iTATimeStamp As Date
    End Class
    ''' <summary>
    ''' Each entry is one group of the hash-check query: one sale combined with one payment type.
    ''' </summary>
    Private Class InitColTACheck 'Für den Vergleich des Kassenschlusshashwertes
        Public iTAZahlArt As Integer
        ''' <summary>
        ''' Sum of GesamtBrutto over the group's detail lines, converted from the query result with
        ''' CDec.
        ''' </summary>
        Public iGesamtBrutto As Double
        Public iPCID As String
        Public iUserID As Integer
        Public iReDatum As Date
        Public iUmsatzID As String
        ''' <summary>
        ''' Number of detail lines counted for the sale and payment type. It is not a sum of
        ''' quantities.
        ''' </summary>
        Public iAnzahl As Integer
    End Class
    ''' <summary>
    ''' Invoice date of the header being prepared, written to Rechnungsdatum.
    ''' </summary>
    Private dReDatum_ As Date
    '' *** Tresor UmsatzStamm***
    Private DBTresorSaveDateTime_ As Date
    ''' <summary>
    ''' Running receipt number chosen by CreateBelegNr, i.e. the numeric part of Bon_ReNr, not the
    ''' table's auto-number.
    ''' </summary>
    Private DBTresorBelegID_ As Integer
    ''' <summary>
    ''' Auto-number (LfdID) of the tblBelegNr row inserted by CreateBelegNr. BelegNr_Verified
    ''' updates that row by this value.
    ''' </summary>
    Private iBelegID_ As Integer
    ''' <summary>
    ''' Umsatzzeit of the header row written last by UmsatzSave. TresorUmsatzSave clears it at the
    ''' start.
    ''' </summary>
    Private DBUmsatzTime_ As Date
    ''' <summary>
    ''' Current UmsatzID. Besides the header, it feeds the invoice-detail U_ID, the number row's
    ''' UmsatzID, the storno update and ReAdresseChange, and ColTACheck_Read overwrites it.
    ''' </summary>
    Private sUmsatzID_ As String
    ''' <summary>
    ''' Only printed in the header log. The number actually stored in Bon_ReNr comes from
    ''' CreateBelegNr.
    ''' </summary>
    Private sRechnungsNr_ As String
    Private intKunden_ID_ As Integer
    Private dUmsatzzeit_ As Date
    '
    Private DBTresorSaveString_ As String
    ''' <summary>
    ''' Shared by the header, closing and hash-check data. ColTACheck_Read and ColUmsatzStamm_Read
    ''' both overwrite it.
    ''' </summary>
    Private sPCID_ As String
    Private bStorno_ As Byte
    Private dFaelligDatum_ As Date
    Private bolA4_ As Boolean
    ''' <summary>
    ''' Also the backing field of ReStatus. No BruttoNetto property exists, so ReStatus decides the
    ''' BruttoNetto column.
    ''' </summary>
    Private bBruttoNetto_ As Byte
    ''' <summary>
    ''' Shared by header, closing and hash-check data, so ColTACheck_Read overwrites a user set for
    ''' a sale.
    ''' </summary>
    Private intUserID_ As Integer
    Private intReJahr_ As Integer
    Private sMwStKennung_ As String
    ''' <summary>
    ''' Holds the caller's text for ColUmsatzAVCheck_Fill and the header records. UmsatzSave
    ''' overwrites it with the computed signature of the last header, and TresorUmsatzSave clears it
    ''' first.
    ''' </summary>
    Private sUmsatzSignatur_ As String
    ''' <summary>
    ''' Kept as Double. The header record converts it to Decimal, and the getter converts it again
    ''' when read.
    ''' </summary>
    Private cUmBruttoVollMwSt_ As Double
    Private cUmBruttoRedMwSt_ As Double
    Private cUmsatzNullMwSt_ As Double
    Private intUmsatzArt_ As Integer
    ''' <summary>
    ''' Shared by header and closing records.
    ''' </summary>
    Private sKassenID_ As String
    Private sUmZaehlerSignatur_ As String
    ''' <summary>
    ''' Written unchanged to the SignArt column.
    ''' </summary>
    Private bSignArt_ As Byte 'TSE-Signaturart !!
    '
    Private sProgVersion_ As String
    'TaxReady
    Private lTaxUmID_ As Integer
    Private bTransaktionsTypID_ As Byte 'Kennzeichnung der Beleg-Vorgänge-Ersterlegung / Umparametierung / Storno der jeweiligen Vorgangsart
    ''' <summary>
    ''' 1 means cash for TSE_KassenBeleg. Reset through the BarUnbar property in ResetInitUmsatz.
    ''' </summary>
    Private bBarUnbar_ As Byte
    'TSE - Daten - Erweiterung Oktober 2019
    Private TSEID_ As Integer
    Private TSEStartTrans_ As Date
    Private TSEFinishTrans_ As Date
    Private TSESignatur_ As String
    Private TSESignaturCounter_ As Integer
    Private TSETransactionNo_ As Integer
    Private TSEError_ As String
    Private TSEProcessTypeID_ As Byte
    Private TSESerialNo_ As String
    Private TSEProcessData_ As String '' Prozessdaten, welche über die TSE abgesichert und später auch geprüft werden.
    '' *** Tresor UmsatzDetail***
    Private sUmDetailID_ As String
    Private sDetailGuid_ As String
    Private sArtikelNr_ As String
    Private sArtikelbezeichnung_ As String
    Private dMenge_ As Double
    Private iMwStID_ As Integer
    Private cEPBrutto_ As Double
    Private iArtikelID_ As Integer
    Private cGesamtNetto_ As Double
    ''' <summary>
    ''' Shared by the GesamtBrutto line property and the hash-check total exposed as TAGesamtBetrag.
    ''' </summary>
    Private cGesamtBrutto_ As Double
    Private cRabattBetrag_ As Double
    Private bolSonderpreis_ As Boolean
    Private bSonderposten_ As Byte
    Private intWarengruppe_ As Integer
    Private cSonderpreisDiff_ As Double
    Private sMemoText_ As String
    ''' <summary>
    ''' Shared by the Zahlungsart line property and TAZahlungsart.
    ''' </summary>
    Private intZahlungsart_ As Integer
    Private sEinheit_ As String
    Private sLieferscheinNr_ As String
    Private intUZA_ As Integer
    Private sKontoNr_ As String
    Private sGegenkonto_ As String
    Private dRabattSatz_ As Double
    Private sInfoZusatz_ As String
    Private sAGroesse_ As String
    Private sAZusatz_ As String
    Private cEK_ As Double
    Private sBestellNr_ As String
    Private sErlaeuterungen_ As String
    Private cEPNetto_ As Double
    ''' <summary>
    ''' Write-only through VMPAddOn and not restored by ColUmsatzDetail_Read.
    ''' </summary>
    Private sVMPAddOn_ As String
    Private bolVMPArtikel_ As Boolean
    Private sDatevBuSchluessel_ As String
    Private sDatevKostStell1_ As String
    Private bolAutoRoundBu_ As Boolean
    Private bolRetour_ As Boolean
    ''' <summary>
    ''' Copied into the line record, but it has no column in UmsatzDetailSave.
    ''' </summary>
    Private lSetID_ As Integer
    Private iSortField_ As Integer
    Private lTaxUmDetailID_ As Integer
    Private ProcessID_ As Integer
    '' *** Tresor UmsatzReDetail***
    Private sReAdresse_ As String
    Private bolAufbewahrHinweis_ As Boolean
    Private sKdnUIDNummer_ As String
    Private dSkonto_ As Double
    Private intSkontoTageA_ As Integer
    Private intSkontoTageB_ As Integer
    Private sZahlungsinfo_ As String
    Private sKdnInfoText_ As String
    Private bolBetragErhalten_ As Boolean
    Private bEKRechnung_ As Byte
    Private sKdnNr_ As String
    Private bolVATReversed_ As Boolean
    Private dLiefDatum_ As Date
    Private sProjektnummer_ As String
    Private sBestelltDurch_ As String
    Private KdnFirma_ As String
    Private KdnAnrede_ As String
    Private KdnName_ As String
    Private KdnVorname_ As String
    Private KdnStrasse_ As String
    Private KdnPLZ_ As String
    Private KdnOrt_ As String
    Private KdnCountry_ As String
    Private Kundentyp_ As Short
    Private KdnAdressZusatz_ As String
    '' *** Tresor Tagesabschluss und Zählwerk ***
    Private intTANr_ As Integer
    '
    Private cKBestandAlt_ As Double
    Private cKBestandNeu_ As Double
    Private dTagesDatum_ As Date
    Private bErledigt_ As Byte
    Private sTID_ As String
    Private cBarverkauf_ As Double
    Private cBezahlteRechnung_ As Double
    Private cSonstBareinnahmen_ As Double
    Private cBarentnahme_ As Double
    Private cKassenentnahme_ As Double
    Private cSollBestand_ As Double
    Private cIstBestand_ As Double
    Private cKassendifferenz_ As Double
    Private cEntnahmeBank_ As Double
    Private cKartenzahlung_ As Double
    Private sTAHash_ As String
    ''' <summary>
    ''' Coin and note counts are Integer. ColTagesabschluss_Fill converts them to Double for the
    ''' record.
    ''' </summary>
    Private cMuenze1_ As Integer
    Private cMuenze2_ As Integer
    Private cMuenze3_ As Integer
    Private cMuenze4_ As Integer
    Private cMuenze5_ As Integer
    Private cMuenze6_ As Integer
    Private cMuenze7_ As Integer
    Private cMuenze8_ As Integer
    Private cSchein1_ As Integer
    Private cSchein2_ As Integer
    Private cSchein3_ As Integer
    Private cSchein4_ As Integer
    Private cSchein5_ As Integer
    Private cSchein6_ As Integer
    Private cSchein7_ As Integer
    Private sTAXPCModel_ As String
    Private sTaxPCSerienNo_ As String
    Private lStammID_ As Integer 'Kassensortenregister Übergabeschlüssel
    ''' <summary>
    ''' Decimal backing for UmsatzFLL. It is stored into the record's Double field.
    ''' </summary>
    Private CUmsatzFll_ As Decimal
    Private CFLLEingang_ As Decimal
    Private dTATimestamp_ As Date
    ''
    Private CountArtikelValue_ As Integer
    Private VerifiedValue_ As String
    Private ErstellArtValue_ As Byte
    '
    Private lTaxErBelegLfdNr_ As Integer = 0 'Große Tax-LfdNr

    ''' <summary>
    ''' Hashes the text with SHA-1 over its Encoding.Default bytes and returns the 20-byte digest as
    ''' 40 uppercase hex digits. Encoding.Default follows the runtime and the system code page, so
    ''' non-ASCII characters in the input can give different hashes on different machines.
    ''' </summary>
    Private Function GetSHA1FromString(ByVal sText As String) As String
        Dim sha1 As New SHA1CryptoServiceProvider
        ' takes input as byte so first byte converts to it
        sha1.ComputeHash(Encoding.Default.GetBytes(sText))
        ' sha1.Hash is the digest from the ComputeHash call above. BitConverter yields pairs like
        ' "3F-A0", and removing the dashes gives the compact form stored in UmsatzSignatur.
        Return Replace(BitConverter.ToString(sha1.Hash), "-", "")
    End Function
    ''' <summary>
    ''' Opens the shared connection to the given backend and stores both paths in My.Settings only
    ''' when that succeeds. The other methods reopen through glDBUmsEndPath, and CDatenasTextfile
    ''' writes below ProgPath, so this must run before them. It returns False, the function's
    ''' default, when the file is missing or opening fails.
    ''' </summary>
    Public Function AccTresorCon_Open(ByVal sBackendPath As String, ByVal sProgPath As String) As Boolean
        If AccConnectionOpen(sBackendPath) Then
            My.Settings.glDBUmsEndPath = sBackendPath
            My.Settings.ProgPath = sProgPath
            AccTresorCon_Open = True
        End If
    End Function
    ''' <summary>
    ''' Closes and disposes the shared connection that the database methods use.
    ''' </summary>
    Public Sub AccTresorCon_Close()
        conTresor.Close()
        conTresor.Dispose()
    End Sub
    ''' <summary>
    ''' Returns True if the connection is already open and the file exists, or after building the
    ''' connection string from the path and the settings password and opening it. A missing file
    ''' returns False and leaves the connection as it is. When the connection is already open, the
    ''' path is only checked for existence, so a call with a different existing path keeps working
    ''' on the database already open.
    ''' </summary>
    Private Function AccConnectionOpen(sBackendPath As String) As Boolean
        AccConnectionOpen = False
        Try
            ' Already open: nothing to do, so control falls through to the True result.
            If conTresor.State = ConnectionState.Open And System.IO.File.Exists(sBackendPath) Then
            ElseIf Not System.IO.File.Exists(sBackendPath) Then
                ' Exit Try skips the True assignment below, so a missing file yields False.
                Exit Try
            Else
                ' Jet OLEDB:Database Password takes the database password from the application
                ' settings.
                conTresor.ConnectionString = ("Provider=Microsoft.ACE.OLEDB.12.0;" & "Data Source=" & sBackendPath & ";" &
                                              "Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
                conTresor.Open()
            End If
            AccConnectionOpen = True
        Catch ex As Exception
            ' Marks the instance as failed and reports through a message box. The result stays
            ' False.
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - AccConnectionOpen")
        End Try
    End Function

    ''' <summary>
    ''' Saves one prepared sale in this order: open the connection, verify the backend structure,
    ''' draw a receipt number, write header, line and invoice rows, then stamp the number row. It
    ''' returns the receipt number (e.g. "42-yy-3") on success and "Error" otherwise. Each step
    ''' writes on its own, so rows written before a failing step remain, and the number row then
    ''' keeps its unprocessed status. lReTaxErrBelegLfdNr receives the auto-number of the number
    ''' row, and iReturnFastSelect receives 10 + BelegArt.
    ''' </summary>
    Public Function TresorUmsatzSave(ByVal BelegArt As Byte, ByVal KassenID As String, ByVal iKassenNr As Integer, ByVal lNrnKreis As Integer, ByVal bolStorno As Boolean, ByVal sStornoOldReID As String,
                                     Optional ByVal iCashProVersion As Integer = 0,
                                     Optional ByVal iFastSelect As Integer = 0,
                                     Optional ByRef lReTaxErrBelegLfdNr As Integer = 0,
                                     Optional ByRef iReturnFastSelect As Integer = 0) As String
        Dim strReturn As String = "Error"
        Try
            ' Clears the values reported afterwards, so a failed save does not expose those of the
            ' previous sale.
            DBTresorSaveDateTime_ = Nothing
            sUmsatzSignatur_ = Nothing
            DBUmsatzTime_ = Nothing
            ' If the connection cannot be opened, the function returns "Error" without a message
            ' of its own.
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                ' A failed index or relation check aborts before any number is drawn.
                If TresorDB_StatusOK(iCashProVersion) = False Then Exit Try
                'Start BelegNummer erstellen
                Dim strTresorRe As String
                ' BelegArt is passed by value, so CreateBelegNr's remapping for AVR and fast
                ' selection does not change it here.
                strTresorRe = CreateBelegNr(BelegArt, KassenID, iKassenNr, lNrnKreis, iCashProVersion, iFastSelect)
                ' Copied even when numbering failed. CreateBelegNr resets it to 0 first, so it
                ' stays 0 unless the insert of the number row ran.
                lReTaxErrBelegLfdNr = TaxErrBelegLfdNr
                'BelegNummer-ENDE
                If strTresorRe = "ErrorBelegNr" Then Exit Try
                ' From here on, strReturn holds the number until a later step fails and replaces
                ' it with "Error".
                strReturn = strTresorRe
                'Umsatzdaten - Speicherung
                If Not UmsatzSave(strTresorRe, iCashProVersion) Then
                    strReturn = "Error"
                    Exit Try
                End If
                'Umsatz-Detaildaten-Speicherung
                If Not UmsatzDetailSave(iCashProVersion) Then
                    strReturn = "Error"
                    Exit Try
                End If
                'Umsatz-ReDetaildaten-Speicherung
                If Not Umsatz_ReDetailSave(iCashProVersion) Then
                    strReturn = "Error"
                    Exit Try
                End If
                'Umsatzdaten erfolgreich gespeichert - jetzt soll in der Tabelle BelegNummern das Feld Status gefüllt werden!
                BelegNr_Verified(iBelegID_, "Umsatz vom: " & DBTresorSaveDateTime, iCashProVersion)
                'ENDE Belegnr.Versiegelung
                If bolStorno Then Umsatz_StornoVermerk(sStornoOldReID)
                ' Only reached when all three writes succeeded, so the success marker in the daily
                ' log follows the logged data of this sale.
                CDatenasTextfile(New DataSet, 0, True) 'Erfolgreiche Übertragung wird vermerkt
                ' Computed from the caller's BelegArt, e.g. 10 for a receipt and 11 for an
                ' invoice. Passed back as iFastSelect, it makes CreateBelegNr scan only the last
                ' three days. For BelegArt 2 the returned 12 has no effect, because the AVR branch
                ' clears iFastSelect first.
                iReturnFastSelect = 10 + BelegArt
            End If
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - TresorUmsatzSave")
        End Try
        Return strReturn
    End Function

    ''' <summary>
    ''' Draws the next running number for the receipt kind and inserts a tblBelegNr row marked as
    ''' unprocessed. It returns the formatted number or "ErrorBelegNr". The last number comes from
    ''' the matching non-demo row with the highest LfdID, and a year change or a stored 0 restarts
    ''' at lNrnKreis. BelegArt 0 is counted per KassenID and formatted "n-yy-KassenNr"; kinds 1 and
    ''' 2 are each counted across all tills. Example: newest row holds BelegID 41 of the current
    ''' year, so 42 follows, giving "42-yy-3" for till 3.
    ''' </summary>
    Private Function CreateBelegNr(ByVal BelegArt As Byte, ByVal KassenID As String, ByVal iKassenNr As Integer, ByVal lNrnKreis As Integer, Optional ByVal iCashProVersion As Integer = 0, Optional ByVal iFastSelect As Integer = 0) As String
        CreateBelegNr = "ErrorBelegNr"
        Dim strNrCheckSelect As String = Nothing
        Dim iBelegID, iBelegIDResult As Integer
        Dim strKassenNr As String = "ErrorBelegNr"
        Dim BelegIDStart As Integer = 0
        Dim dFastSelectDate As Date
        Dim bolAVR As Boolean = False
        Dim Ds As New DataSet
        ' Reset so that a failure before the insert reports 0 through TresorUmsatzSave.
        TaxErrBelegLfdNr = 0
        'Teste ob iFastSelect Wert enthalten ist - dann wir der Startwert für die Zählung festgelegt!
        'Achtung das iFastSelect setzten wird über Beleg-Art gewählt und nicht 0 bis 3, sondern 10 bis 13 um eine Eindeutigkeit zu gewährleisten BelegSpeicherung <> Bediener_Beleg_Selektion.
        Try
            'Check Für AVR -->
            If BelegArt = 2 Then
                ' Before the cut-off date literal, an AVR request is numbered as an ordinary
                ' invoice (BelegArt 1). In both cases bolAVR still selects the "AVR" suffix and
                ' fast selection is switched off.
                If CDate(Format(Date.Now, "")) >= #1/1/2021# Then
                Else
                    BelegArt = 1
                End If
                ' Because iFastSelect is cleared, a BelegArt of 12 never arises, so the Select
                ' Case below needs no Case 12.
                iFastSelect = 0
                bolAVR = True
            End If

            'ENDE AVR-Abfrage
            If iFastSelect = 10 + BelegArt Then BelegArt = iFastSelect
            ' Cut-off for the fast queries: three days before today at one second past midnight,
            ' bound to @FastDate in cases 10 and 11.
            dFastSelectDate = "#" & Format(DateAdd(DateInterval.Day, -3, Date.Now), "yyyy-MM-dd") & " 00:00:01#"

            ' Cases 0 to 2 scan about one year of non-demo rows (Now() minus 375 or 380 days in
            ' the backend's SQL). Cases 10 and 11 scan only from the fast cut-off. Any other
            ' BelegArt leaves the command text empty, so the Fill below throws and the result is
            ' "ErrorBelegNr".
            Select Case BelegArt
                Case 0
                    strNrCheckSelect = "SELECT * FROM tblBelegNr WHERE (((tblBelegNr.BelegSelect)=@BelegSelect) AND ((tblBelegNr.KassenID)=@KassenID) " &
                        "And ((tblBelegNr.Demo)=False) " &
                        "And ((tblBelegNr.ErstellDatum)>Now()-375));"
                Case 1
                    strNrCheckSelect = "SELECT * FROM tblBelegNr WHERE (((tblBelegNr.BelegSelect)=@BelegSelect) " &
                        "AND ((tblBelegNr.Demo)=False) " &
                        "And ((tblBelegNr.ErstellDatum)>Now()-380));"
                Case 2
                    strNrCheckSelect = "SELECT * FROM tblBelegNr WHERE (((tblBelegNr.BelegSelect)=@BelegSelect) " &
                        "AND ((tblBelegNr.Demo)=False) " &
                        "And ((tblBelegNr.ErstellDatum)>Now()-380));"
                'Die Einträge mit den Werten <10 sind Fehler bei der Erstellung der Belegnummer, wenn alles korrekt durchläuft startet die Selektion mit dem Wert 10!
                Case 10
                    strNrCheckSelect = "SELECT * FROM tblBelegNr WHERE (((tblBelegNr.BelegSelect)=@BelegSelect) And ((tblBelegNr.KassenID)=@KassenID) " &
                        "And ((tblBelegNr.ErstellDatum)>=@FastDate) And ((tblBelegNr.Demo)=False));"
                Case 11
                    strNrCheckSelect = "Select * FROM tblBelegNr WHERE (((tblBelegNr.BelegSelect)=@BelegSelect) And ((tblBelegNr.Demo)=False) And ((tblBelegNr.ErstellDatum)>=@FastDate));"
            End Select

            ' Maps the fast-select kinds back to 0 or 1, so the parameters, the inserted
            ' BelegSelect and the formatting all use the plain kind.
            If BelegArt >= 10 Then BelegArt = BelegArt - 10

            iFastSelect = 0

            ' Current year as a number, compared with the newest row's creation year to detect a
            ' year change.
            Dim iCurYear As Integer = Format(Date.Now, "yyyy")
            ' OleDb binds parameters by position, so they are added in placeholder order:
            ' @BelegSelect, then @KassenID only for till-bound receipts, then @FastDate.
            Dim DataComm As New OleDb.OleDbCommand(strNrCheckSelect, conTresor)

            DataComm.Parameters.Add(New OleDb.OleDbParameter("@BelegSelect", BelegArt))
            If BelegArt = 0 Then DataComm.Parameters.Add(New OleDb.OleDbParameter("@KassenID", KassenID))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@FastDate", dFastSelectDate))
            Dim DaCmd As New OleDb.OleDbDataAdapter(DataComm)
            DaCmd.Fill(Ds, "BelegNummern") 'Adapter zusammen mit einer DataTable in dem DataSet Ds übertragen
            Dim dt As DataTable = Ds.Tables("BelegNummern")

            Dim dv As New DataView(dt)
            ' Only the newest row matters: the loop reads the first row of the descending view and
            ' exits.
            If dv.Count > 0 Then
                dv.Sort = "LfdID DESC" 'Absteigend sortieren
                For Each row As DataRowView In dv
                    iBelegIDResult = row.Item("BelegID")
                    'Falls ein Jahreswechsel aktuelle Nr. zu alt.
                    If CInt(Format(row.Item("ErstellDatum"), "yyyy")) < iCurYear Then iBelegIDResult = 0 'Jahreswechsel erkannt - Startnr. auf 1 setzen!
                    'Jahreswechsel END
                    If iBelegIDResult = 0 Then
                        ' Start of the number range. The increment below makes the first number
                        ' lNrnKreis + 1, e.g. 1001 for a range that starts at 1000.
                        iBelegID = lNrnKreis
                    Else
                        ' Continues from the stored number of the current year, e.g. 41 becomes 42
                        ' after the increment.
                        iBelegID = iBelegIDResult
                    End If
                    Exit For
                Next
            Else
                'Erster Eintrag!
                iBelegID = lNrnKreis
            End If
            ' The next number is always the last one plus 1.
            iBelegID = iBelegID + 1

            ' Invoice suffix: "R", or "AVR" when the call came in as BelegArt 2.
            Dim strReAVR As String = "R"
            If bolAVR Then strReAVR = "AVR"
            Select Case BelegArt
                Case 0
                    ' Receipt numbers carry the till number, so equal running numbers of different
                    ' tills stay distinct, e.g. "42-yy-3" and "42-yy-4".
                    strKassenNr = CStr(iBelegID) & "-" & Format(Date.Now, "yy") & "-" & CStr(iKassenNr)
                Case 1
                    ' Invoice numbers have no till part, e.g. "42-yyR", or "42-yyAVR" for AVR.
                    strKassenNr = CStr(iBelegID) & "-" & Format(Date.Now, "yy") & strReAVR
                Case 2
                    strKassenNr = CStr(iBelegID) & "-" & Format(Date.Now, "yy") & strReAVR
            End Select

            Dim dDateTime As String = CDate(Format(Date.Now, "yyyy-MM-dd")) & " " & TimeOfDay
            'OleDbCommand AUFBAUEN!
            DataComm.Parameters.Clear()
            ' Inserts the new number as unprocessed with UmsatzID "Nicht bebucht".
            ' BelegNr_Verified replaces both later, and DBTresor_DemoVermerk filters on the Status
            ' text.
            DataComm.CommandText = "INSERT INTO tblBelegNr (BelegID, KassenNr, KassenID, BelegSelect, BelegNr, Status, ErstellDatum, UmsatzID) " &
                "Values (@BelegID, @KassenNr, @KassenID, @BelegSelect, @BelegNr, @Status, @ErstellDatum, @UmsatzID)"
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@BelegID", iBelegID))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@KassenNr", iKassenNr))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@KassenID", KassenID))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@BelegSelect", BelegArt))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@BelegNr", strKassenNr))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@Status", "Beleg-Nummer nicht verarbeitet!"))
            ' ErstellDatum is built as a string from today's date and the time of day, so its form
            ' follows the current culture. The year check above reads this column back on the next
            ' call.
            dDateTime = CDate(Format(Date.Now, "yyyy-MM-dd")) & " " & TimeOfDay
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@ErstellDatum", dDateTime))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", "Nicht bebucht"))
            DataComm.ExecuteNonQuery()
            ' @@IDENTITY returns the auto-number created by the insert on this connection. It is
            ' the LfdID that BelegNr_Verified and UmsatzDBErr_Mark address.
            Dim cmdIdentity As New OleDb.OleDbCommand("Select @@IDENTITY", conTresor) 'Letzte UmsatzID Schlüssel abfragen
            iBelegID_ = cmdIdentity.ExecuteScalar() 'Letze UmsatzID abfragen
            TaxErrBelegLfdNr = iBelegID_

            'BelegNr Krieiren = END
            CreateBelegNr = strKassenNr
            ' The plain running number, not the auto-number, is exposed through DBTresorBelegID.
            DBTresorBelegID_ = iBelegID
        Catch ex As Exception
            CreateBelegNr = "ErrorBelegNr"
            ' Failures go to the text error log and to tblBelegReNr_Error. iBelegIDResult carries
            ' the last BelegID read, or 0.
            ErrorLogTextfile_Write(ex.Message & vbNewLine & ex.StackTrace)
            DBTresor_BelegReErrorLog(CStr(UserID), "Funktion: CreateBelegNr: " & ex.Message & vbNewLine & ex.StackTrace, CStr(BelegArt), iBelegIDResult, 0)
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - CreateBelegNr")
        End Try
    End Function
    ''' <summary>
    ''' Marks the number row, found by its auto-number, as used by writing the status text and the
    ''' current UmsatzID. It relies on the connection the caller opened. Failures only show a
    ''' message, so TresorUmsatzSave still reports success.
    ''' </summary>
    Private Sub BelegNr_Verified(ByVal lLfdID As Integer, ByVal sStatusText As String, Optional ByVal iCashProVersion As Integer = 0)
        Try
            Dim DataComm As New OleDb.OleDbCommand
            Dim strCmd As String = "UPDATE tblBelegNr SET tblBelegNr.Status = @StatusText, " &
                "tblBelegNr.UmsatzID = @UmsatzID " &
                "WHERE (((tblBelegNr.LfdID)=@LfdID));"
            DataComm.CommandText = strCmd
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@StatusText", sStatusText))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", sUmsatzID_))
            ' OleDb binds by position, so this value fills the LfdID placeholder even though the
            ' parameter name differs.
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@lLfdID", lLfdID))
            DataComm.Connection = conTresor
            DataComm.ExecuteNonQuery()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - BelegNr_Verified")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one tblUmsatz row per header record, with a freshly computed signature and the TSE
    ''' columns, in a single adapter Update, and then logs the headers. It returns True only after
    ''' the Update ran; any exception leaves False and sets the error flag.
    ''' </summary>
    Private Function UmsatzSave(ByVal sBelegNr As String, Optional ByVal iCashProVersion As Integer = 0) As Boolean 'Umsatzdaten speichern
        UmsatzSave = False

        Try ' zum Abfangen von Laufzeitfehlern!
            Dim Tax_Total As String = Nothing
            Dim sBonTime As String = Nothing
            Dim sKassenID As String = Nothing
            Dim sSignatur As String = Nothing
            Dim TaxSigSource As String = Nothing
            Dim iLfdTaxID As Integer = 0
            ' The adapter's filter only serves to load the table's columns; the command builder
            ' derives the INSERT used for the rows added below.
            Dim DsUmsatz = New DataSet()
            ' Daten Adapter erstellen()
            Dim DaUmsatz As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter _
             ("SELECT * FROM tblUmsatz where Tresor_LfdDtsNr = 0", conTresor)
            ' Command Builder erlauben das Datenbank und DataSet gleichzeitig Updates
            Dim command_builderUmsatz As OleDb.OleDbCommandBuilder =
             New OleDb.OleDbCommandBuilder(DaUmsatz)

            ' Daten adapter füllen (Tabelle "Umsatz") holen
            DaUmsatz.Fill(DsUmsatz, "DT_Umsatz")
            ' DataTable holen
            Dim dtUmsatz As DataTable = DsUmsatz.Tables("DT_Umsatz")

            ' Each header gets its own signature. sUmsatzSignatur_ and DBUmsatzTime_ end up
            ' holding those of the last header.
            For Each tr As InitUmsatzClass In colUmsatzStamm
                ' Sum of the three rate amounts in Decimal, formatted with grouping and two
                ' decimals according to the current culture. For example, 1000 + 190 + 0 gives
                ' "1,190.00" under en-US and "1.190,00" under de-DE, so the signature depends on
                ' the culture.
                Tax_Total = Format(tr.iUmBruttoVollMwSt + tr.iUmBruttoRedMwSt + tr.iUmsatzNullMwSt, "##,##0.00")
                ' Date as MMddyyyy and time as HHmmss, joined by "T"; a sale at 14:05:09 ends in
                ' "T140509".
                sBonTime = Format(tr.iReDatum, "MMddyyyy") & "T" & Format(tr.iUmsatzzeit, "HHmmss")
                sKassenID = tr.iKassenID
                ' SHA-1 over "total;number;time;till", as built by BonSignatur.
                sSignatur = BonSignatur(Tax_Total, sBelegNr, sBonTime, sKassenID)
                sUmsatzSignatur_ = sSignatur
                ' Von dem DataTable neue Zeile holen
                Dim dRowUmsatz As DataRow = dtUmsatz.NewRow()
                dRowUmsatz("Umsatz_ID") = tr.iUmsatzID
                dRowUmsatz("Bon_ReNr") = sBelegNr
                dRowUmsatz("Kunden_ID") = tr.iKundenID
                dRowUmsatz("Rechnungsdatum") = tr.iReDatum
                dRowUmsatz("Umsatzzeit") = tr.iUmsatzzeit
                DBUmsatzTime_ = tr.iUmsatzzeit
                dRowUmsatz("PCID") = tr.iPCID
                dRowUmsatz("Storno") = tr.iStorno
                ' An unset due date, equal to the OLE Automation base-date literal, leaves the
                ' column unassigned in the new row instead of storing that date.
                If tr.iFaelligDatum <> #12/30/1899# Then dRowUmsatz("FaelligDatum") = tr.iFaelligDatum
                dRowUmsatz("A4") = tr.iA4
                dRowUmsatz("BruttoNetto") = tr.iBruttoNetto
                dRowUmsatz("UserID") = tr.iUserID
                dRowUmsatz("ReJahr") = tr.iReJahr
                dRowUmsatz("MwSt_Kennung") = tr.iMwStKennung
                dRowUmsatz("UmsatzSignatur") = sSignatur
                dRowUmsatz("UmBruttoVollMwSt") = tr.iUmBruttoVollMwSt
                dRowUmsatz("UMBruttoRedMwSt") = tr.iUmBruttoRedMwSt
                dRowUmsatz("UmsatzNullMwSt") = tr.iUmsatzNullMwSt
                dRowUmsatz("UmsatzArt") = tr.iUmsatzArt
                dRowUmsatz("KassenID") = tr.iKassenID
                dRowUmsatz("SignArt") = tr.iSignArt
                ' Each row gets its own Now, and the last one is kept as the save time.
                dSaveTime = Now
                dRowUmsatz("SaveTime") = dSaveTime
                ' ProgVersion is written only below version 50, and StammID only from version 50
                ' on (at the end of the loop).
                If iCashProVersion < 50 Then dRowUmsatz("ProgVersion") = tr.iProgVersion
                iLfdTaxID = iLfdTaxID + 1
                ' TaxBelegID = base + 1-based position, e.g. base 500 gives 501 and 502 for two
                ' headers.
                dRowUmsatz("TaxBelegID") = tr.iTaxTresBelegID + iLfdTaxID
                dRowUmsatz("TransaktionstypID") = tr.iTransaktionsTypID

                'TSE ausgelagert
                For Each tr1 As InitTSEClass In colTSE
                    ' Every TSE record writes into the same row, so with several records the last
                    ' one's values remain. An empty colTSE leaves the TSE columns unassigned.
                    dRowUmsatz("TSE_ID") = tr1.iTSEID
                    dRowUmsatz("TSE_Signatur") = tr1.iTSESignatur
                    ' Start and finish are stored only when later than the threshold date literal,
                    ' which keeps unset Date values out of the row.
                    If tr1.iTSEStartTrans > #1/1/2000# Then dRowUmsatz("TSE_StartTrans") = tr1.iTSEStartTrans
                    If tr1.iTSEFinishTrans > #1/1/2000# Then dRowUmsatz("TSE_FinishTrans") = tr1.iTSEFinishTrans
                    dRowUmsatz("TSE_SignaturCounter") = tr1.iTSESignaturCounter
                    dRowUmsatz("TSE_TransaktionsNr") = tr1.iTSETransactionNo
                    dRowUmsatz("TSE_Error") = tr1.iTSEError
                    dRowUmsatz("TSE_SerialNo") = tr1.iTSESerialNo
                    dRowUmsatz("TSE_ProcessTypeID") = tr1.iTSEProcessTypID
                Next
                If iCashProVersion >= 50 Then dRowUmsatz("StammID") = tr.iStammID
                dtUmsatz.Rows.Add(dRowUmsatz)
            Next
            'Datenbankupdate!
            DaUmsatz.Update(DsUmsatz, "DT_Umsatz")
            ' Published only after a successful Update.
            DBTresorSaveDateTime_ = dSaveTime
            UmsatzSave = True
            ' Logs the header records from colUmsatzStamm (bSaveArt 0).
            CDatenasTextfile(DsUmsatz, 0, False)

        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - UmsatzSave")
        End Try
    End Function
    ''' <summary>
    ''' Writes one tblUmsatz_Detail row per line record in a single Update, then logs the written
    ''' rows column by column. An empty list still runs the Update, with nothing to send, and
    ''' returns True.
    ''' </summary>
    Private Function UmsatzDetailSave(Optional ByVal iCashProVersion As Integer = 0) As Boolean
        UmsatzDetailSave = False
        Dim iLfdTaxDetailID As Integer = 0
        Try
            Dim DsUmsatzDetail = New DataSet()
            ' Daten Adapter erstellen()
            Dim DaUmsatzDetail As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter _
             ("SELECT * FROM tblUmsatz_Detail where Tresor_LfdDtsNr = 0", conTresor)
            ' Command Builder erlauben das Datenbank und DataSet gleichzeitig Updates
            Dim command_builderUmsatzDetail As OleDb.OleDbCommandBuilder =
             New OleDb.OleDbCommandBuilder(DaUmsatzDetail)

            ' Daten adapter füllen (Tabelle "Umsatz_Detail") holen
            DaUmsatzDetail.Fill(DsUmsatzDetail, "DT_UmsatzDetail")
            ' DataTable holen
            Dim dtUmsatzDetail As DataTable = DsUmsatzDetail.Tables("DT_UmsatzDetail")

            ' Lines are written in collection order, and the TaxDetailID numbering follows that
            ' order.
            For Each trx As InitUmsatzDetailClass In colUmsatzDetail
                ' Von dem DataTable neue Zeile holen
                Dim drRowTreDetail As DataRow = dtUmsatzDetail.NewRow()
                ' U_ID links the line to its header's Umsatz_ID. The hash checks, KartenArt and
                ' the failure markers select lines by it.
                drRowTreDetail("U_ID") = trx.iUmDetailID
                drRowTreDetail("ID_DetailGuid") = trx.iDetailGuid
                drRowTreDetail("ArtikelNr") = trx.iArtikelNr
                drRowTreDetail("Artikelbezeichnung") = trx.iArtikelbezeichnung
                drRowTreDetail("Menge") = trx.iMenge
                drRowTreDetail("MwSt_ID") = trx.iMwStID
                drRowTreDetail("EPBrutto") = trx.iEPBrutto
                drRowTreDetail("Artikel_ID") = trx.iArtikelID
                drRowTreDetail("GesamtNetto") = trx.iGesamtNetto
                drRowTreDetail("GesamtBrutto") = trx.iGesamtBrutto
                drRowTreDetail("RabattBetrag") = trx.iRabattBetrag
                drRowTreDetail("Sonderpreis") = trx.iSonderpreis
                drRowTreDetail("Sonderposten") = trx.iSonderposten
                drRowTreDetail("Warengruppe") = trx.iWarengruppe
                drRowTreDetail("Sonderpreis_Diff") = trx.iSonderpreisDiff
                drRowTreDetail("Memo_Text") = trx.iMemoText
                drRowTreDetail("Zahlungsart") = trx.iZahlungsart
                drRowTreDetail("Einheit") = trx.iEinheit
                drRowTreDetail("Lieferschein_Nr") = trx.iLieferscheinNr
                drRowTreDetail("UZA") = trx.iUZA
                drRowTreDetail("KontoNr") = trx.iKontoNr
                drRowTreDetail("Gegenkonto") = trx.iGegenkonto
                drRowTreDetail("Rabatt_Satz") = trx.iRabattSatz
                drRowTreDetail("Info_Zusatz") = trx.iInfoZusatz
                drRowTreDetail("AGroesse") = trx.iAGroesse
                drRowTreDetail("AZusatz") = trx.iAZusatz
                drRowTreDetail("EK") = trx.iEK
                drRowTreDetail("BestellNr") = trx.iBestellNr
                drRowTreDetail("Erlaeuterungen") = trx.iErlaeuterungen
                drRowTreDetail("EPNetto") = trx.iEPNetto
                drRowTreDetail("VMPAddON") = trx.iVMPAddOn
                drRowTreDetail("VMPArtikel") = trx.iVMPArtikel
                drRowTreDetail("DatevBuSchluessel") = trx.iDatevBuSchluessel
                drRowTreDetail("DatevKostStell1") = trx.iDatevKostStell1
                drRowTreDetail("AutoRoundBu") = trx.iAutoRoundBu
                drRowTreDetail("Retour") = trx.iRetour
                '
                drRowTreDetail("ProcessID") = trx.iProcessID
                ' TaxDetailID = base + 1-based line position, e.g. base 2000 gives 2001, 2002 and
                ' 2003 for three lines.
                iLfdTaxDetailID = iLfdTaxDetailID + 1
                drRowTreDetail("TaxDetailID") = trx.iTaxTresDetailID + iLfdTaxDetailID
                dtUmsatzDetail.Rows.Add(drRowTreDetail)
            Next
            'Datenbankupdate!
            DaUmsatzDetail.Update(DsUmsatzDetail, "DT_UmsatzDetail")
            UmsatzDetailSave = True
            ' Logs the rows of the written table (bSaveArt 1).
            CDatenasTextfile(DsUmsatzDetail, 1, False)
            'ENDE UmsatzDetail
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - UmsatzDetailSave")
        End Try
    End Function
    ''' <summary>
    ''' Writes the invoice-detail rows, if any, in one Update. The customer name and address columns
    ''' are filled only for version 102 and above; below that they stay unassigned in the new rows.
    ''' </summary>
    Private Function Umsatz_ReDetailSave(Optional ByVal ICashProVersion As Integer = 0) As Boolean
        Umsatz_ReDetailSave = False
        Try
            'Prüfung ob ReInfo's vorhanden sind, wenn nein dann wird der Return - True abgegeben um denn weiteren Verlauf auszulösen und keine Datenbank-Übertragung anzustossen!
            If colUmsatzReDetails.Count = 0 Then Return True

            ' Filter by LfdID 0: the adapter serves for the column schema and for inserting the
            ' new rows.
            Dim strReDetailSelect As String = "Select * FROM tblUmsatz_ReDetails where LfdID = 0"
            Dim DsUmsatzReDetail = New DataSet()
            ' Daten Adapter erstellen()
            Dim DaUmsatzReDetail As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter _
             (strReDetailSelect, conTresor)
            ' Command Builder erlauben das Datenbank und DataSet gleichzeitig Updates
            Dim command_builderUmsatzReDetail As OleDb.OleDbCommandBuilder =
             New OleDb.OleDbCommandBuilder(DaUmsatzReDetail)

            ' Daten adapter füllen (Tabelle "Umsatz_ReDetails") holen
            DaUmsatzReDetail.Fill(DsUmsatzReDetail, "DT_UmsatzReDetail")
            ' DataTable holen
            Dim dtUmsatzReDetail As DataTable = DsUmsatzReDetail.Tables("DT_UmsatzReDetail")

            For Each tr As InitUmsatzReDetailClass In colUmsatzReDetails
                ' Von dem DataTable neue Zeile holen
                Dim dRowUmsatzReDetail As DataRow = dtUmsatzReDetail.NewRow()
                ' U_ID is the UmsatzID that was current when ColUmsatzReDetail_Fill ran.
                dRowUmsatzReDetail("U_ID") = tr.iReUID
                dRowUmsatzReDetail("ReAdresse") = tr.iReAdresse
                dRowUmsatzReDetail("AufbewahrHinweis") = tr.iAufbewahrHinweis
                dRowUmsatzReDetail("KdnUIDNummer") = tr.iKdnUIDNummer
                dRowUmsatzReDetail("Skonto") = tr.iSkonto
                dRowUmsatzReDetail("Skonto_Tage_A") = tr.iSkontoTageA
                dRowUmsatzReDetail("Skonto_Tage_B") = tr.iSkontoTageB
                dRowUmsatzReDetail("Zahlungsinfo") = tr.iZahlungsinfo
                dRowUmsatzReDetail("KdnInfoText") = tr.iKdnInfoText
                dRowUmsatzReDetail("BetragErhalten") = tr.iBetragErhalten
                dRowUmsatzReDetail("EKRechnung") = tr.iEKRechnung
                dRowUmsatzReDetail("KdnNr") = tr.iKdnNr
                dRowUmsatzReDetail("VATReversed") = tr.iVATReversed
                ' Written as is, so an unset LiefDatum stores the Date default.
                dRowUmsatzReDetail("LiefDatum") = tr.iLiefDatum
                dRowUmsatzReDetail("Projektnummer") = tr.iProjektnummer
                dRowUmsatzReDetail("Bestelltdurch") = tr.iBestelltDurch
                If ICashProVersion >= 102 Then
                    dRowUmsatzReDetail("KdnFirma") = tr.iKdnFirma
                    dRowUmsatzReDetail("KdnAnrede") = tr.iKdnAnrede
                    dRowUmsatzReDetail("KdnName") = tr.iKdnName
                    dRowUmsatzReDetail("KdnVorname") = tr.iKdnVorname
                    dRowUmsatzReDetail("KdnStrasse") = tr.iKdnStrasse
                    dRowUmsatzReDetail("KdnPLZ") = tr.iKdnPLZ
                    dRowUmsatzReDetail("KdnOrt") = tr.iKdnOrt
                    dRowUmsatzReDetail("KdnCountry") = tr.iKdnCountry
                    dRowUmsatzReDetail("KundenTyp") = tr.iKundentyp
                    dRowUmsatzReDetail("KdnAdressZusatz") = tr.iKdnAdressZusatz
                End If
                dtUmsatzReDetail.Rows.Add(dRowUmsatzReDetail)
            Next
            'Datenbankupdate!
            DaUmsatzReDetail.Update(DsUmsatzReDetail, "DT_UmsatzReDetail")
            Umsatz_ReDetailSave = True
            ' Logs the rows written (bSaveArt 2).
            CDatenasTextfile(DsUmsatzReDetail, 2, False)
            'ENDE UmsatzReDetail
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - Umsatz_ReDetailSave")
        End Try
    End Function
    ''' <summary>
    ''' Builds the receipt string returned through OutZahlung: "Beleg^", five rate amounts joined by
    ''' "_", then "^", then the total and the payment type. Example: VollMwSt 11.90, RedMwSt 5.35,
    ''' NullMwSt 0 and BarUnbar 1 give "Beleg^11.90_5.35_0.00_0.00_0.00^17.25:Bar". With no header
    ''' the function returns False and leaves OutZahlung untouched.
    ''' </summary>
    Public Function TSE_KassenBeleg(ByRef OutZahlung As String) As Boolean
        'TSE_Belegsignatur
        TSE_KassenBeleg = False
        Dim sTSE_Beleg As String = Nothing
        Dim iTSE_Zahlungsart As String = Nothing
        Dim cGesamtBetrag As Decimal = 0
        Dim sTSEZahlungswerte As String = Nothing

        Try
            If colUmsatzStamm.Count > 0 Then
                'Beleg
                'Umsatz inclusive Steuern z.Z. Mehrwertsteuer
                For Each tr As InitUmsatzClass In colUmsatzStamm
                    sTSE_Beleg = "Beleg^"
                    'Steuerliche Daten inclusive
                    If tr.iUmBruttoVollMwSt = 0 Then
                        sTSE_Beleg = sTSE_Beleg & "0.00"
                    Else
                        sTSE_Beleg = sTSE_Beleg & tr.iUmBruttoVollMwSt.ToString("#0.00")
                    End If
                    sTSE_Beleg = sTSE_Beleg & "_"
                    If tr.iUmBruttoRedMwSt = 0 Then
                        sTSE_Beleg = sTSE_Beleg & "0.00"
                    Else
                        sTSE_Beleg = sTSE_Beleg & tr.iUmBruttoRedMwSt.ToString("#0.00")
                    End If
                    sTSE_Beleg = sTSE_Beleg & "_"
                    'Diese Einträge werden bei CashPro nicht benötigt - aber die Lage im String ist wichtig!
                    sTSE_Beleg = sTSE_Beleg & "0.00_0.00_"
                    'ENDE
                    If tr.iUmsatzNullMwSt = 0 Then
                        sTSE_Beleg = sTSE_Beleg & "0.00"
                    Else
                        sTSE_Beleg = sTSE_Beleg & tr.iUmsatzNullMwSt.ToString("#0.00")
                    End If
                    ' Turns a culture's decimal comma into a point, e.g. "11,90" into "11.90".
                    sTSE_Beleg = Replace(sTSE_Beleg, ",", ".")
                    'Zahlungswerte
                    cGesamtBetrag = tr.iUmBruttoVollMwSt + tr.iUmBruttoRedMwSt + tr.iUmsatzNullMwSt
                    If tr.iBarUnbar = 1 Then
                        iTSE_Zahlungsart = "Bar"
                    Else
                        iTSE_Zahlungsart = "Unbar"
                    End If
                    ' A zero total is sent as "0.00" without a payment type.
                    If cGesamtBetrag = 0 Then
                        sTSEZahlungswerte = "0.00"
                    Else
                        sTSEZahlungswerte = cGesamtBetrag.ToString("#0.00") & ":" & iTSE_Zahlungsart
                    End If
                Next
                ' Each pass starts sTSE_Beleg anew and replaces sTSEZahlungswerte, so only the
                ' amounts and the payment value of the last header end up in the string.
                sTSE_Beleg = sTSE_Beleg & "^"
                OutZahlung = sTSE_Beleg
                ' Applies the same comma-to-point replacement to the total, e.g. "17,25:Bar"
                ' becomes "17.25:Bar".
                OutZahlung = OutZahlung & Replace(sTSEZahlungswerte, ",", ".")
            Else
                ' No header: the function returns False.
                Exit Try
            End If
            TSE_KassenBeleg = True
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - TSE_Belegdaten")
        End Try
    End Function
    ''' <summary>
    ''' Appends one block to the daily log DatLogs\UmsatzLog&lt;ddMMyyyy&gt;.txt under ProgPath.
    ''' With bolSuccess it writes a success marker. Otherwise bSaveArt 0 dumps the header records
    ''' from colUmsatzStamm, and 1 or 2 dump every column of the rows in the dataset's detail or
    ''' invoice table. A missing DatLogs folder shows a message and writes nothing; write errors are
    ''' only shown, so logging never fails a save.
    ''' </summary>
    Private Sub CDatenasTextfile(ds As DataSet, bSaveArt As Byte, bolSuccess As Boolean)
        '
        Dim sLogDate, sPFadDir, sPfadDDatei As String
        Dim sLogLine As String
        sLogLine = Nothing
        Dim oStreamWriter As StreamWriter
        Dim iRecordCount, iCounter As Integer

        Try
            If Not Directory.Exists(My.Settings.ProgPath & "\DatLogs") Then
                MsgBox("Das Windows-Verzeichnis \DatLogs existiert nicht im Installationspfad von CashPro." & vbNewLine &
                    "Bitte legen Sie dieses Verzeichnis an, ansonsten können die Logdateien nicht gespeichert werden!",
                    MsgBoxStyle.Critical, "Speicherung von UmsatzLogDaten in Textdatei")
                Exit Sub
            End If

            If bSaveArt = 0 And Not bolSuccess Then
                'Umsatzdaten sind zur Speicherung übergeben worden - tblUmsatzStamm
                If colUmsatzStamm.Count > 0 Then
                    sLogLine = "Datentabelle - tblUmsatzStamm" & vbNewLine
                    For Each tr As InitUmsatzClass In colUmsatzStamm
                        sLogLine = sLogLine & "UmsatzID:  " & tr.iUmsatzID
                        ' The number printed is the caller-set RechnungsNr, not the number drawn
                        ' by CreateBelegNr.
                        sLogLine = sLogLine & " - BelegNr: " & sRechnungsNr_
                        sLogLine = sLogLine & " - KundenID: " & tr.iKundenID
                        sLogLine = sLogLine & " - ReDatum: " & tr.iReDatum
                        sLogLine = sLogLine & " - UmsatzZeit: " & tr.iUmsatzzeit
                        sLogLine = sLogLine & " - PCID: " & tr.iPCID
                        sLogLine = sLogLine & " - Storno: " & tr.iStorno
                        sLogLine = sLogLine & " - A4: " & tr.iA4
                        sLogLine = sLogLine & " - BruttoNetto: " & tr.iBruttoNetto
                        sLogLine = sLogLine & " - UserID: " & tr.iUserID
                        sLogLine = sLogLine & " - ReJahr: " & tr.iReJahr
                        sLogLine = sLogLine & " - MwStKennung: " & tr.iMwStKennung
                        ' The printed signature is the one UmsatzSave computed last; every header
                        ' line in this block shows that same value.
                        sLogLine = sLogLine & " - UmsatzSignatur: " & sUmsatzSignatur_
                        sLogLine = sLogLine & " - UmBruttoVollMwSt: " & tr.iUmBruttoVollMwSt
                        sLogLine = sLogLine & " - UmBruttoRedMwSt: " & tr.iUmBruttoRedMwSt
                        sLogLine = sLogLine & " - UmsatzNullMwSt: " & tr.iUmsatzNullMwSt
                        sLogLine = sLogLine & " - UmsatzArt: " & tr.iUmsatzArt
                        sLogLine = sLogLine & " - KassenID: " & tr.iKassenID
                        sLogLine = sLogLine & " - UmsatzZählerSignatur: "
                        sLogLine = sLogLine & " - SignArt: " & tr.iSignArt
                        ' The due date is printed only when later than the threshold literal;
                        ' unset dates print as an empty value.
                        If tr.iFaelligDatum > #1/1/2000# Then sLogLine = sLogLine & " - FälligDatum: " & tr.iFaelligDatum Else sLogLine = sLogLine & " - FälligDatum: "
                        ' Called from UmsatzSave, this is already the new save time, because
                        ' DBTresorSaveDateTime_ is set before the log call.
                        sLogLine = sLogLine & " - UmsatzTresorSaveTime: " & DBTresorSaveDateTime
                        sLogLine = sLogLine & " - Softwareversion: " & tr.iProgVersion
                    Next
                End If
            ElseIf bSaveArt > 0 And Not bolSuccess Then
                Dim dtUmsatzDT As New DataTable
                iRecordCount = 0
                iCounter = 0
                ' Any other bSaveArt above 0 leaves the empty table, so only an empty line is
                ' written.
                Select Case bSaveArt
                    Case 1
                        dtUmsatzDT = ds.Tables("DT_UmsatzDetail")
                        sLogLine = "Datentabelle - tblUmsatzDetail" & vbNewLine
                    Case 2
                        dtUmsatzDT = ds.Tables("DT_UmsatzReDetail")
                        sLogLine = "Datentabelle - tblUmsatzReDetail" & vbNewLine
                End Select

                ' One line per row in the form "Column: value - Column: value", with separators
                ' only between columns and newlines only between rows.
                For Each rr As DataRow In dtUmsatzDT.Rows
                    iCounter = 0
                    For Each col As DataColumn In dtUmsatzDT.Columns
                        sLogLine = sLogLine & col.ColumnName & ": " & rr(col.Ordinal).ToString
                        iCounter += 1
                        If iCounter <> dtUmsatzDT.Columns.Count Then
                            sLogLine = sLogLine & " - "
                        End If
                    Next
                    iRecordCount += 1
                    If iRecordCount <> dtUmsatzDT.Rows.Count Then
                        sLogLine = sLogLine & vbNewLine
                    End If
                Next
            End If

            ' Success replaces anything built above with the marker line and a separator rule.
            If bolSuccess Then
                sLogLine = "Umsatzdaten erfolgreich verarbeitet - " & Date.Now
                sLogLine = sLogLine & vbNewLine & "---------------------------------------------------------"
            End If

            ' One file per calendar day, named after today's date as ddMMyyyy.
            sLogDate = Format(Now.Date(), "ddMMyyyy")

            sPFadDir = My.Settings.ProgPath
            sPfadDDatei = sPFadDir & "\DatLogs\UmsatzLog" & sLogDate & ".txt"
            ' Opened in append mode; the file is created if it does not exist yet.
            oStreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sPfadDDatei, True)
            oStreamWriter.BaseStream.Seek(0, System.IO.SeekOrigin.End)

            oStreamWriter.WriteLine(sLogLine)
            oStreamWriter.Close()
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - CDatenasTextfile")
        End Try
    End Sub

    ''' <summary>
    ''' Joins total, receipt number, time stamp and till ID with semicolons and returns the SHA-1
    ''' hex of that text. Changing the formatting of any input, such as the total's separators,
    ''' changes the whole signature.
    ''' </summary>
    Private Function BonSignatur(ByVal sTotal As String, ByVal sBonNr As String, ByVal sBonDate As String, ByVal sKassenID As String) As String
        Dim sSig As String
        sSig = sTotal & ";" & sBonNr & ";" & sBonDate & ";" & sKassenID
        BonSignatur = GetSHA1FromString(sSig)
    End Function
    ''' <summary>
    ''' Flags two sales as cancelled: first the sale in the current UmsatzID property, then the
    ''' original sale given by ID. It opens the connection itself, and a missing backend skips both
    ''' updates silently.
    ''' </summary>
    Private Sub Umsatz_StornoVermerk(ByVal sUmsatzIDOldRe As String)
        Try
            Dim DataComm As New OleDb.OleDbCommand
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                DataComm.CommandText = "UPDATE tblUmsatz SET tblUmsatz.Storno = @Storno " &
                "WHERE (((tblUmsatz.Umsatz_ID)=@UmsatzID));"

                ' Storno 1 marks a sale as cancelled, both for the new sale and for the original
                ' it reverses.
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@Storno", 1))
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", sUmsatzID_))
                DataComm.Connection = conTresor
                DataComm.ExecuteNonQuery()
                'Nun vermerken der Storno im originalen Beleg
                DataComm.Parameters.Clear()
                DataComm.CommandText = "UPDATE tblUmsatz SET tblUmsatz.Storno = @Storno " &
                "WHERE (((tblUmsatz.Umsatz_ID)=@UmsatzID));"
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@Storno", 1))
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", sUmsatzIDOldRe))
                DataComm.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Umsatz_StornoVermerk")
        End Try
    End Sub
    ''' <summary>
    ''' Stores raw TSE process data on the closing row with the given TID. Because AccConnectionOpen
    ''' keeps a connection that is already open, sDBPath takes effect only when no connection is
    ''' open yet. It returns True once the update ran, even if no row matched.
    ''' </summary>
    Public Function SaveLogTSE_ProcessData(sDBPath As String, sTAID As String, sProcessData As String) As Boolean
        'Speicherung der TSE_Rohdaten aus der Abschluss TA - Diese Function wird nur bei Bedarf verwendet (optional)
        SaveLogTSE_ProcessData = False
        Try
            Dim DataComm As New OleDb.OleDbCommand
            Dim strCmd As String
            If AccConnectionOpen(sDBPath) Then
                strCmd = "UPDATE tblTageabschluss SET tblTageabschluss.TSE_ProcessData = @ProcessData WHERE (((tblTageabschluss.TID)=@TID));"

                DataComm.CommandText = strCmd
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@ProcessData", sProcessData))
                ' OleDb binds by position, so this parameter's unusual name does not affect which
                ' placeholder it fills.
                DataComm.Parameters.Add(New OleDb.OleDbParameter("=@TID", sTAID))
                DataComm.Connection = conTresor
                DataComm.ExecuteNonQuery()
                SaveLogTSE_ProcessData = True
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Fehler In - SaveLogTSE_ProcessData")
        End Try
    End Function

    '####################################################
    'TA-Hash Funktionen
    Private Function UmsatzSig_Check(ByVal sTotal As String, ByVal sBonNr As String,
                                 ByVal sBonDate As String, ByVal sKassenID As String) As String
        ' Same concatenation and hash as BonSignatur, so for identical inputs it reproduces a
        ' stored UmsatzSignatur for comparison.
        Dim sSig As String
        sSig = sTotal & ";" & sBonNr & ";" & sBonDate & ";" & sKassenID
        UmsatzSig_Check = GetSHA1FromString(sSig)
    End Function

    ''' <summary>
    ''' Discards earlier check results, so each TAHashCheck run starts its keys at "1" again.
    ''' </summary>
    Private Sub ColTAHashCheck_New()
        colTAHashCheck = New Collection
    End Sub

    ''' <summary>
    ''' Starts a new header list and resets the header properties, so values of the previous sale do
    ''' not carry into the next ColUmsatzStamm_Fill. The line, invoice and TSE lists need their own
    ''' _Anlegen calls.
    ''' </summary>
    Public Sub ColUmsatzStamm_Anlegen()
        colUmsatzStamm = New Collection
        ResetInitUmsatz()
    End Sub
    ''' <summary>
    ''' Only the list is replaced; the line-item properties keep their last values.
    ''' </summary>
    Public Sub ColUmsatzDetail_Anlegen()
        colUmsatzDetail = New Collection
    End Sub
    ''' <summary>
    ''' Only the list is replaced. ResetInitUmsatzReDetailClass clears the invoice properties
    ''' separately.
    ''' </summary>
    Public Sub ColUmsatzReDetail_Anlegen()
        colUmsatzReDetails = New Collection
    End Sub
    Public Sub ColTagesabschluss_Anlegen()
        colTagesabschluss = New Collection
    End Sub
    Public Sub ColUmsatzAVCheck_Anlegen()
        colUmsatzAVCheck = New Collection
    End Sub
    ''' <summary>
    ''' Must be called for each sale. Otherwise the TSE records of the previous sale remain, and the
    ''' last of them still supplies the TSE columns.
    ''' </summary>
    Public Sub ColTSE_Anlegen()
        colTSE = New Collection
    End Sub
    ''' <summary>
    ''' Queues the current UmsatzID for UmsatzAVCheck_Execute, with the UmsatzSignatur property as
    ''' the text to store. The record's transaction type stays at its default of 0. A duplicate key
    ''' makes Collection.Add throw, so the function returns False.
    ''' </summary>
    Public Function ColUmsatzAVCheck_Fill(sID As String) As Boolean
        ColUmsatzAVCheck_Fill = False
        Try 'Collection initialisieren
            Dim tr As New InitUmsatzClass With {
                    .iUmsatzID = sUmsatzID_,
                    .iUmsatzSignatur = sUmsatzSignatur_,
                    .iUmsatzArt = intUmsatzArt_
                }
            colUmsatzAVCheck.Add(tr, sID)
            ColUmsatzAVCheck_Fill = True
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - colUmsatzAVCheck_Fill")
        End Try

    End Function
    ''' <summary>
    ''' Rewrites the stored header of each queued sale as failed: signature replaced by the queued
    ''' text, UmsatzArt 0, transaction type 0, DBSaveErr True. The receipt number is cut after its
    ''' first "-" and gets "Err" appended, so "42-yy-3" becomes "42-Err". A second pass sets
    ''' Zahlungsart 0 on all lines of those sales. The queue is not cleared here.
    ''' </summary>
    Public Sub UmsatzAVCheck_Execute()
        Try

            If colUmsatzAVCheck.Count > 0 Then
                Dim DataComm As New OleDb.OleDbCommand
                If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                    'Schleifendurchlauf  - startet mit einem Beleg - bei mehreren Belegsätzen pro Transaktion wird die Schleife durchlaufen
                    For Each tr As InitUmsatzClass In colUmsatzAVCheck
                        DataComm.Parameters.Clear()
                        ' Left([Bon_ReNr], InStr([Bon_ReNr],'-')) keeps the text up to and
                        ' including the first hyphen, so a number without a hyphen becomes just
                        ' "Err".
                        DataComm.CommandText = "UPDATE tblUmsatz Set tblUmsatz.UmsatzSignatur = @AbbruchText, " &
                            "tblUmsatz.UmsatzArt = 0, " &
                            "tblUmsatz.TransaktionstypID = @TransaktType, " &
                            "tblUmsatz.Bon_ReNr = Left([Bon_ReNr],InStr([Bon_ReNr],'-')) & 'Err', " &
                            "tblUmsatz.DBSaveErr = True " &
                            "WHERE (((tblUmsatz.Umsatz_ID)=@UmsatzID));"

                        DataComm.Parameters.Add(New OleDb.OleDbParameter("@AbbruchText", tr.iUmsatzSignatur))
                        ' Always 0, because ColUmsatzAVCheck_Fill never sets the record's
                        ' transaction type.
                        DataComm.Parameters.Add(New OleDb.OleDbParameter("@TransaktType", tr.iTransaktionsTypID)) 'TSE-Art
                        DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", tr.iUmsatzID))
                        DataComm.Connection = conTresor
                        DataComm.ExecuteNonQuery()
                    Next
                    DataComm.Parameters.Clear()
                    For Each tr As InitUmsatzClass In colUmsatzAVCheck
                        DataComm.Parameters.Clear()
                        DataComm.CommandText = "UPDATE tblUmsatz_Detail Set tblUmsatz_Detail.Zahlungsart = 0 " &
                            "WHERE (((tblUmsatz_Detail.U_ID)=@UmsatzID));"

                        DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", tr.iUmsatzID))
                        DataComm.Connection = conTresor
                        DataComm.ExecuteNonQuery()
                    Next
                End If
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - UmsatzAVCheck_Execute")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the TSE properties into a record under key sID. ColUmsatzStamm_Read fetches the TSE
    ''' record with the same index as the header, so TSE keys must match the header keys.
    ''' </summary>
    Public Sub ColTSE_Fill(ByVal sID As String)
        Try
            'TSE-Ausgliederung
            Dim trTSE As New InitTSEClass With {
                    .iTSEID = TSEID_,
                    .iTSEStartTrans = TSEStartTrans_,
                    .iTSEFinishTrans = TSEFinishTrans_,
                    .iTSESignatur = TSESignatur_,
                    .iTSESignaturCounter = TSESignaturCounter_,
                    .iTSETransactionNo = TSETransactionNo_,
                    .iTSEError = TSEError_,
                    .iTSESerialNo = TSESerialNo_,
                    .iTSEProcessTypID = TSEProcessTypeID_,
                    .iTSEProcessData = TSEProcessData_
                }
            colTSE.Add(trTSE, sID)
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - ColTSE_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the header properties into a record under key sID. ColUmsatzStamm_Read looks records
    ''' up by CStr(index), so keys "1", "2" and so on are needed to read them back. A duplicate key
    ''' makes Collection.Add throw, which is reported and sets the error flag.
    ''' </summary>
    Public Sub ColUmsatzStamm_Fill(ByVal sID As String)
        Try
            Dim tr As InitUmsatzClass
            tr = New InitUmsatzClass
            tr.iUmsatzID = sUmsatzID_
            tr.iRechnungsNr = sRechnungsNr_
            tr.iKundenID = intKunden_ID_
            tr.iReDatum = dReDatum_
            tr.iUmsatzzeit = dUmsatzzeit_
            tr.iPCID = sPCID_
            tr.iStorno = bStorno_
            tr.iFaelligDatum = dFaelligDatum_
            tr.iA4 = bolA4_
            tr.iBruttoNetto = bBruttoNetto_
            tr.iUserID = intUserID_
            tr.iReJahr = intReJahr_
            tr.iMwStKennung = sMwStKennung_
            tr.iUmsatzSignatur = sUmsatzSignatur_
            ' Double to Decimal at this point, keeping at most 15 significant digits.
            tr.iUmBruttoVollMwSt = cUmBruttoVollMwSt_
            tr.iUmBruttoRedMwSt = cUmBruttoRedMwSt_
            tr.iUmsatzNullMwSt = cUmsatzNullMwSt_
            tr.iUmsatzArt = intUmsatzArt_
            tr.iKassenID = sKassenID_
            tr.iUmZaehlerSignatur = sUmZaehlerSignatur_
            tr.iSignArt = bSignArt_
            tr.iProgVersion = sProgVersion_
            tr.iTaxTresBelegID = lTaxUmID_
            tr.iTransaktionsTypID = bTransaktionsTypID_
            tr.iStammID = lStammID_
            tr.iBarUnbar = bBarUnbar_
            colUmsatzStamm.Add(tr, sID)
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - colUmsatzStamm_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the line-item properties into a record under key sID. For ColUmsatzDetail_Read the
    ''' keys must be "1", "2" and so on, and UmDetailID must already hold the header's UmsatzID.
    ''' </summary>
    Public Sub ColUmsatzDetail_Fill(ByVal sID As String)
        Try
            Dim trDetail As New InitUmsatzDetailClass
            trDetail.iUmDetailID = sUmDetailID_
            trDetail.iDetailGuid = sDetailGuid_
            trDetail.iArtikelNr = sArtikelNr_
            trDetail.iArtikelbezeichnung = sArtikelbezeichnung_
            trDetail.iMenge = dMenge_
            trDetail.iMwStID = iMwStID_
            trDetail.iEPBrutto = cEPBrutto_
            trDetail.iArtikelID = iArtikelID_
            trDetail.iGesamtNetto = cGesamtNetto_
            trDetail.iGesamtBrutto = cGesamtBrutto_
            trDetail.iRabattBetrag = cRabattBetrag_
            trDetail.iSonderpreis = bolSonderpreis_
            trDetail.iSonderposten = bSonderposten_
            trDetail.iWarengruppe = intWarengruppe_
            trDetail.iSonderpreisDiff = cSonderpreisDiff_
            trDetail.iMemoText = sMemoText_
            trDetail.iZahlungsart = intZahlungsart_
            trDetail.iEinheit = sEinheit_
            trDetail.iLieferscheinNr = sLieferscheinNr_
            trDetail.iUZA = intUZA_
            trDetail.iKontoNr = sKontoNr_
            trDetail.iGegenkonto = sGegenkonto_
            trDetail.iRabattSatz = dRabattSatz_
            trDetail.iInfoZusatz = sInfoZusatz_
            trDetail.iAGroesse = sAGroesse_
            trDetail.iAZusatz = sAZusatz_
            ' CDec into a Double field: the value passes through Decimal and back, which rounds to
            ' 15 significant digits.
            trDetail.iEK = CDec(cEK_)
            trDetail.iBestellNr = sBestellNr_
            trDetail.iErlaeuterungen = sErlaeuterungen_
            trDetail.iEPNetto = CDec(cEPNetto_)
            trDetail.iVMPAddOn = sVMPAddOn_
            trDetail.iVMPArtikel = bolVMPArtikel_
            trDetail.iDatevBuSchluessel = sDatevBuSchluessel_
            trDetail.iDatevKostStell1 = sDatevKostStell1_
            trDetail.iAutoRoundBu = bolAutoRoundBu_
            trDetail.iRetour = bolRetour_
            trDetail.lSetID = lSetID_
            trDetail.iSortField = iSortField_
            trDetail.iTaxTresDetailID = lTaxUmDetailID_
            trDetail.iProcessID = ProcessID_
            colUmsatzDetail.Add(trDetail, sID)
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - colUmsatzDetail_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the invoice properties into a record under key sID; ColUmsatzReInfo_Read reads them
    ''' back by CStr(index).
    ''' </summary>
    Public Sub ColUmsatzReDetail_Fill(ByVal sID As String)
        Try
            Dim trReDetail As New InitUmsatzReDetailClass
            ' The link to the header is the current UmsatzID, so it must be set to the sale's ID
            ' before this call. ResetInitUmsatzReDetailClass clears it.
            trReDetail.iReUID = sUmsatzID_
            trReDetail.iReAdresse = sReAdresse_
            trReDetail.iAufbewahrHinweis = bolAufbewahrHinweis_
            trReDetail.iKdnUIDNummer = sKdnUIDNummer_
            trReDetail.iSkonto = dSkonto_
            trReDetail.iSkontoTageA = intSkontoTageA_
            trReDetail.iSkontoTageB = intSkontoTageB_
            trReDetail.iZahlungsinfo = sZahlungsinfo_
            trReDetail.iKdnInfoText = sKdnInfoText_
            trReDetail.iBetragErhalten = bolBetragErhalten_
            trReDetail.iEKRechnung = bEKRechnung_
            trReDetail.iKdnNr = sKdnNr_
            trReDetail.iVATReversed = bolVATReversed_
            trReDetail.iLiefDatum = dLiefDatum_
            trReDetail.iProjektnummer = sProjektnummer_
            trReDetail.iBestelltDurch = sBestelltDurch_
            trReDetail.iKdnAnrede = KdnAnrede_
            trReDetail.iKdnFirma = KdnFirma_
            trReDetail.iKdnName = KdnName_
            trReDetail.iKdnVorname = KdnVorname_
            trReDetail.iKdnStrasse = KdnStrasse_
            trReDetail.iKdnPLZ = KdnPLZ_
            trReDetail.iKdnOrt = KdnOrt_
            trReDetail.iKdnCountry = KdnCountry_
            trReDetail.iKundentyp = Kundentyp_
            trReDetail.iKdnAdressZusatz = KdnAdressZusatz_
            colUmsatzReDetails.Add(trReDetail, sID)
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - colUmsatzDetail_Fill")
        End Try

    End Sub
    ''' <summary>
    ''' Copies the closing properties into a record under key sID. The coin and note counts are
    ''' Integer and become Double here.
    ''' </summary>
    Public Sub ColTagesabschluss_Fill(ByVal sID As String)
        Try
            Dim tr As InitTagesabschlussClass
            tr = New InitTagesabschlussClass
            ' PCID, UserID, KassenID, ProgVersion, StammID and TransaktionsTypID use the same
            ' fields as the header properties, so set them for the closing right before this call.
            tr.iPCID = sPCID_
            tr.iUserID = intUserID_
            tr.iKBestandAlt = CDec(cKBestandAlt_)
            tr.iKBestandNeu = CDec(cKBestandNeu_)
            tr.iTagesDatum = dTagesDatum_
            tr.iErledigt = bErledigt_
            tr.iTID = sTID_
            tr.iBarverkauf = CDec(cBarverkauf_)
            tr.iBezahlteRechnung = CDec(cBezahlteRechnung_)
            tr.iSonstBareinnahmen = CDec(cSonstBareinnahmen_)
            tr.iBarentnahme = CDec(cBarentnahme_)
            tr.iKassenentnahme = CDec(cKassenentnahme_)
            tr.iSollBestand = CDec(cSollBestand_)
            tr.iIstBestand = CDec(cIstBestand_)
            tr.iKassendifferenz = CDec(cKassendifferenz_)
            tr.iEntnahmeBank = CDec(cEntnahmeBank_)
            tr.iKartenzahlung = CDec(cKartenzahlung_)
            tr.iTAHash = sTAHash_
            tr.iMuenze1 = CDec(cMuenze1_)
            tr.iMuenze2 = CDec(cMuenze2_)
            tr.iMuenze3 = CDec(cMuenze3_)
            tr.iMuenze4 = CDec(cMuenze4_)
            tr.iMuenze5 = CDec(cMuenze5_)
            tr.iMuenze6 = CDec(cMuenze6_)
            tr.iMuenze7 = CDec(cMuenze7_)
            tr.iMuenze8 = CDec(cMuenze8_)
            tr.iSchein1 = CDec(cSchein1_)
            tr.iSchein2 = CDec(cSchein2_)
            tr.iSchein3 = CDec(cSchein3_)
            tr.iSchein4 = CDec(cSchein4_)
            tr.iSchein5 = CDec(cSchein5_)
            tr.iSchein6 = CDec(cSchein6_)
            tr.iSchein7 = CDec(cSchein7_)
            tr.iTANr = intTANr_
            tr.iVerified = VerifiedValue_
            tr.iErstellArt = ErstellArtValue_
            tr.iKassenID = sKassenID_
            tr.iProgVersion = sProgVersion_
            tr.iTaxPCModel = sTAXPCModel_
            tr.iTaxPCSerialNo = sTaxPCSerienNo_
            tr.iStammID = lStammID_
            tr.iTransaktionsTypID = bTransaktionsTypID_
            tr.iUmsatzFll = CUmsatzFll_
            tr.iZahlEingangFll = CFLLEingang_
            tr.iTATimeStamp = dTATimestamp_
            colTagesabschluss.Add(tr, sID)
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler In - colTagesabschluss_Fill")
        End Try
    End Sub
    ''' <summary>
    ''' Marks every sale as demo data, and every number row whose status does not start with
    ''' "Datenüber" as demo. The numbering queries skip demo rows, so the next number is derived
    ''' only from the remaining rows, or from lNrnKreis if none remain.
    ''' </summary>
    Public Sub DBTresor_DemoVermerk()
        Try
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                Dim DataComm As New OleDb.OleDbCommand
                DataComm.CommandText = "UPDATE tblUmsatz Set DemoDaten = True"
                DataComm.Connection = conTresor
                DataComm.ExecuteNonQuery()
                DataComm.CommandText = "UPDATE tblBelegNr Set tblBelegNr.Demo = True " &
                    "WHERE (((tblBelegNr.Status) Not Like 'Datenüber*'));"
                DataComm.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - DBTresor_DemoVermerk")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Marks one stored sale as failed in the same way as UmsatzAVCheck_Execute and also copies the
    ''' text into TSE_Error. When lLfdIDBeleg &gt; 0, it writes the text plus the current time into
    ''' that number row's Status. It uses the connection as it is, so the connection must already be
    ''' open.
    ''' </summary>
    Public Sub UmsatzDBErr_Mark(sUmsatzID As String, sAbbruchText As String, Optional lLfdIDBeleg As Integer = 0)
        '
        Try
            Dim DataComm As New OleDb.OleDbCommand
            DataComm.CommandText = "UPDATE tblUmsatz SET tblUmsatz.Bon_ReNr = Left([Bon_ReNr],InStr([Bon_ReNr],'-')) & 'Err', " &
                "tblUmsatz.UmsatzArt = 0, " &
                "tblUmsatz.UmsatzSignatur = @ErrorText, " &
                "tblUmsatz.TSE_Error = @ErrorText, " &
                "tblUmsatz.DBSaveErr = True " &
                "WHERE (((tblUmsatz.Umsatz_ID)=@Umsatz_ID));"
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@ErrorText", sAbbruchText))
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", sUmsatzID))
            DataComm.Connection = conTresor
            DataComm.ExecuteNonQuery()
            DataComm.Parameters.Clear()
            ' Zahlungsart 0 on every line of the failed sale.
            DataComm.CommandText = "UPDATE tblUmsatz_Detail SET tblUmsatz_Detail.Zahlungsart = 0 " &
                "WHERE (((tblUmsatz_Detail.U_ID)=@Umsatz_ID));"
            DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", sUmsatzID))
            DataComm.ExecuteNonQuery()
            DataComm.Parameters.Clear()
            'TresorBelegNr STATUS prüfen und fehlerhaft vermerken!
            If lLfdIDBeleg > 0 Then
                DataComm.CommandText = "UPDATE tblBelegNr SET tblBelegNr.Status = @ErrorText " &
                    "WHERE (((tblBelegNr.LfdID)=@LfdID));"
                ' The Status gets the abort text followed by " - " and the current date and time.
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@ErrorText", sAbbruchText & " - " & Now))
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@LfdID", lLfdIDBeleg))
                DataComm.Connection = conTresor
                DataComm.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - UmsatzDBErr_Mark")
        End Try
    End Sub
    ''' <summary>
    ''' Appends one row with the current time to tblUmsatzErrorLog. Nothing is written when the
    ''' backend cannot be opened.
    ''' </summary>
    Public Sub DBTresor_UmsatzErrorLog(sBelegNr As String, sErrorText As String, sErrorTable As String)
        Try
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                Dim DsUmsatzError = New DataSet()
                ' Daten Adapter erstellen()
                Dim DaUmsatzError As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter _
                    ("SELECT * FROM tblUmsatzErrorLog where LfdID = 0", conTresor)
                ' Command Builder erlauben das Datenbank und DataSet gleichzeitig Updates
                Dim command_builderUmsatzError As OleDb.OleDbCommandBuilder =
                    New OleDb.OleDbCommandBuilder(DaUmsatzError)
                ' Daten adapter füllen
                DaUmsatzError.Fill(DsUmsatzError, "DT_UmsatzError")
                ' DataTable holen
                Dim dtat As DataTable = DsUmsatzError.Tables("DT_UmsatzError")
                ' Von dem DataTable neue Zeile holen
                Dim dRowTAError As DataRow = dtat.NewRow()
                dRowTAError("BelegNr") = sBelegNr
                dRowTAError("ErrorDescription") = sErrorText
                dRowTAError("ErrorTime") = DateTime.Now
                dRowTAError("ErrorTable") = sErrorTable
                dtat.Rows.Add(dRowTAError)
                'Datenbankupdate DT
                DaUmsatzError.Update(DsUmsatzError, "DT_UmsatzError")
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - DBTresor_UmsatzErrorLog")
        End Try
    End Sub
    ''' <summary>
    ''' Appends one row with the current time to tblBelegReNr_Error, recording the number read from
    ''' the tables (iBelegRe_Tresor) and a second number supplied by the caller (iBelegRe_DB).
    ''' </summary>
    Public Sub DBTresor_BelegReErrorLog(sUserName As String, sFehlerGrund As String, sBelegArt As String, iBelegRe_Tresor As Integer, iBelegRe_DB As Integer)
        Try
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                Dim DsReBelgError = New DataSet()
                ' Daten Adapter erstellen()
                Dim DaBelgReError As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter _
                    ("SELECT * FROM tblBelegReNr_Error where LfdID = 0", conTresor)
                ' Command Builder erlauben das Datenbank und DataSet gleichzeitig Updates
                Dim command_builderReBelegError As OleDb.OleDbCommandBuilder =
                    New OleDb.OleDbCommandBuilder(DaBelgReError)
                ' Daten adapter füllen
                DaBelgReError.Fill(DsReBelgError, "DT_BelegReError")
                ' DataTable holen
                Dim dtat As DataTable = DsReBelgError.Tables("DT_BelegReError")
                ' Von dem DataTable neue Zeile holen
                Dim dRowTAError As DataRow = dtat.NewRow()
                dRowTAError("UserName") = sUserName
                dRowTAError("FehlerGrund") = sFehlerGrund
                dRowTAError("Zeitstempel") = DateTime.Now
                dRowTAError("BelegRe_Tresor") = iBelegRe_Tresor
                dRowTAError("BelegRe_DB") = iBelegRe_DB
                dRowTAError("BelegArt") = sBelegArt
                dtat.Rows.Add(dRowTAError)
                'Datenbankupdate DT
                DaBelgReError.Update(DsReBelgError, "DT_BelegReError")
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - DBTresor_BelegReErrorLog")
        End Try
    End Sub

    ''' <summary>
    ''' Sets UZA on every line of the given sale.
    ''' </summary>
    Public Sub DBTresor_KartenArt(ByVal sUmID As String, iUZA As Integer)
        '
        Try
            Dim DataComm As New OleDb.OleDbCommand
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                DataComm.CommandText = "UPDATE tblUmsatz_Detail SET tblUmsatz_Detail.UZA = @UZA " &
                    "WHERE (((tblUmsatz_Detail.U_ID)=@UmsatzID));"
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@UZA", iUZA))
                DataComm.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", sUmID))
                DataComm.Connection = conTresor
                DataComm.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - DBTresor_KartenArt")
        End Try
    End Sub
    ''' <summary>
    ''' Loads the invoice-detail row of the current UmsatzID and overwrites ReAdresse plus the
    ''' customer name and address fields with the current property values. Only the first matching
    ''' row changes. When no row matches, Rows(0) throws and the change is reported as an error.
    ''' </summary>
    Public Sub DBTresor_ReAdresseChange()
        'Diese Function ändert die ReAdresse, nachdem die Rechnung bereits gespeichert worden ist! Dies ist möglich durch eine nachträgliche Umparametrierung
        Try
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                Dim sSelectCommand As String = "SELECT * FROM tblUmsatz_ReDetails where U_ID = @UmsatzID"
                ' Dataset erstellen()
                Dim DsReDetail = New DataSet()
                ' Daten Adapter erstellen()
                Dim DaReDetail As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter _
                    (sSelectCommand, conTresor)
                DaReDetail.SelectCommand.Parameters.Add(New OleDb.OleDbParameter("@UmsatzID", sUmsatzID_))

                ' Command Builder erlauben das Datenbank und DataSet gleichzeitig Updates
                Dim command_builderMA As OleDb.OleDbCommandBuilder =
                    New OleDb.OleDbCommandBuilder(DaReDetail)
                ' Daten adapter füllen
                DaReDetail.Fill(DsReDetail, "DT_UmsatzReDetails")
                ' DataTable holen
                Dim dt As DataTable = DsReDetail.Tables("DT_UmsatzReDetails")
                Dim dRowReDetails As DataRow = dt.Rows(0)
                dRowReDetails("ReAdresse") = sReAdresse_
                dRowReDetails("KdnFirma") = KdnFirma_
                dRowReDetails("KdnAdressZusatz") = KdnAdressZusatz_
                dRowReDetails("KdnAnrede") = KdnAnrede_
                dRowReDetails("KdnName") = KdnName_
                dRowReDetails("KdnVorname") = KdnVorname_
                dRowReDetails("KdnStrasse") = KdnStrasse_
                dRowReDetails("KdnPLZ") = KdnPLZ_
                dRowReDetails("KdnOrt") = KdnOrt_
                dRowReDetails("KdnCountry") = KdnCountry_
                DaReDetail.Update(DsReDetail, "DT_UmsatzReDetails")
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - ReAdresseChange")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the header properties through their setters. ReStatus clears the BruttoNetto field.
    ''' UmsatzID, PCID, UserID, KassenID, StammID and TransaktionsTypID are shared with line,
    ''' invoice or closing data, so those are cleared as well.
    ''' </summary>
    Private Sub ResetInitUmsatz()
        UmsatzID = Nothing
        RechnungsNr = Nothing
        KundenID = Nothing
        ReDatum = Nothing
        Umsatzzeit = Nothing
        PCID = Nothing
        Storno = Nothing
        FaelligDatum = Nothing
        A4 = Nothing
        ReStatus = Nothing
        UserID = Nothing
        ReJahr = Nothing
        MwStKennung = Nothing
        UmsatzSignatur = Nothing
        UmBruttoVollMwSt = Nothing
        UmBruttoRedMwSt = Nothing
        UmsatzNullMwSt = Nothing
        UmsatzArt = Nothing
        KassenID = Nothing
        UmZaehlerSignatur = Nothing
        SignArt = Nothing
        CashProProgVersion = Nothing
        TaxTresorUmID = Nothing
        TransaktionsTypID = Nothing
        StammID = Nothing
        BarUnbar = Nothing
    End Sub
    ''' <summary>
    ''' Clears the invoice properties, including the shared UmsatzID. KundenTyp is reset to 1, not
    ''' 0.
    ''' </summary>
    Public Sub ResetInitUmsatzReDetailClass()
        '
        Try
            UmsatzID = Nothing
            ReAdresse = Nothing
            AufbewahrHinweis = Nothing
            KdnUIDNummer = Nothing
            Skonto = Nothing
            SkontoTageA = Nothing
            SkontoTageB = Nothing
            Zahlungsinfo = Nothing
            KdnInfoText = Nothing
            BetragErhalten = Nothing
            EKRechnung = Nothing
            KdnNr = Nothing
            VATReversed = Nothing
            LiefDatum = Nothing
            Projektnummer = Nothing
            Bestelltdurch = Nothing
            KdnAnrede = Nothing
            KdnFirma = Nothing
            KdnName = Nothing
            KdnVorname = Nothing
            KdnStrasse = Nothing
            KdnPLZ = Nothing
            KdnOrt = Nothing
            KdnCountry = Nothing
            KundenTyp = 1 'NEU FÜR ALTE ADAPTER Korrektur v20221004.CashPro
            KdnAdressZusatz = Nothing 'NEU FÜR ALTE ADAPTER Korrektur v20221004.CashPro
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "ResetInitUmsatzReDetailClass")
        End Try
    End Sub
    ''' <summary>
    ''' Also clears TransaktionsTypID, which header and closing records take. Call it before, not
    ''' after, setting a transaction type for the next record.
    ''' </summary>
    Public Sub ResetInitTSE()
        TSEID = Nothing
        TSEStartTrans = Nothing
        TSEFinishTrans = Nothing
        TSESignatur = Nothing
        TSESignaturCounter = Nothing
        TSETransactionNo = Nothing
        TSEError = Nothing
        TransaktionsTypID = Nothing
        TSEProcessTypeID = Nothing
        TSESerialNo = Nothing
        TSEProcessData = Nothing
    End Sub
    ''' <summary>
    ''' Writes one tblTageabschluss row per closing record in a single Update and fills the TSE
    ''' columns from colTSE, where the last record wins. Below version 50 it also writes
    ''' ProgVersion, PCModell and PCSeriennr; from version 53 on, Zeitstempel and TSE_ProcessData.
    ''' Failures only set the error flag and show a message, since the method returns nothing.
    ''' </summary>
    Public Sub Tresor_TagesabschlussDatenAdd(Optional ByVal iCashProVersion As Integer = 0)
        '
        Try
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                'Abschlussdaten - Speicherung
                Dim DsTagesabschluss = New DataSet()
                ' Daten Adapter erstellen()
                Dim DaTagesabschluss As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter _
                 ("SELECT * FROM tblTageabschluss WHERE TAIndex = 0", conTresor)
                ' Command Builder erlauben das Datenbank und DataSet gleichzeitig Updates
                Dim command_builderUmsatz As OleDb.OleDbCommandBuilder =
                    New OleDb.OleDbCommandBuilder(DaTagesabschluss)

                ' Daten adapter füllen
                DaTagesabschluss.Fill(DsTagesabschluss, "DT_Tagesabschluss")
                ' DataTable holen
                Dim dtat As DataTable = DsTagesabschluss.Tables("DT_Tagesabschluss")

                For Each trrr As InitTagesabschlussClass In colTagesabschluss
                    ' Von dem DataTable neue Zeile holen
                    Dim dRowTA As DataRow = dtat.NewRow()
                    dRowTA("TID") = trrr.iTID
                    dRowTA("PCID") = trrr.iPCID
                    dRowTA("KBestandAlt") = trrr.iKBestandAlt
                    dRowTA("KBestandNeu") = trrr.iKBestandNeu
                    dRowTA("Tagesdatum") = trrr.iTagesDatum
                    dRowTA("Erledigt") = trrr.iErledigt
                    dRowTA("Barverkauf") = trrr.iBarverkauf
                    dRowTA("BezahlteRechnung") = trrr.iBezahlteRechnung
                    dRowTA("SonstBareinnahmen") = trrr.iSonstBareinnahmen
                    dRowTA("Barentnahme") = trrr.iBarentnahme
                    dRowTA("Kassenentnahme") = trrr.iKassenentnahme
                    dRowTA("Sollbestand") = trrr.iSollBestand
                    dRowTA("IstBestand") = trrr.iIstBestand
                    dRowTA("Kassendifferenz") = trrr.iKassendifferenz
                    dRowTA("EntnahmeBank") = trrr.iEntnahmeBank
                    dRowTA("UserID") = trrr.iUserID
                    dRowTA("Muenze1") = trrr.iMuenze1
                    dRowTA("Muenze2") = trrr.iMuenze2
                    dRowTA("Muenze3") = trrr.iMuenze3
                    dRowTA("Muenze4") = trrr.iMuenze4
                    dRowTA("Muenze5") = trrr.iMuenze5
                    dRowTA("Muenze6") = trrr.iMuenze6
                    dRowTA("Muenze7") = trrr.iMuenze7
                    dRowTA("Muenze8") = trrr.iMuenze8
                    dRowTA("Schein1") = trrr.iSchein1
                    dRowTA("Schein2") = trrr.iSchein2
                    dRowTA("Schein3") = trrr.iSchein3
                    dRowTA("Schein4") = trrr.iSchein4
                    dRowTA("Schein5") = trrr.iSchein5
                    dRowTA("Schein6") = trrr.iSchein6
                    dRowTA("Schein7") = trrr.iSchein7
                    dRowTA("Kartenzahlungen") = trrr.iKartenzahlung
                    dRowTA("TAHash") = trrr.iTAHash
                    dRowTA("TANr") = trrr.iTANr
                    'Achtung ein Verified- Eintrag muss bereit sein, wenn die Übergabe in die Datenbank Wirksamkeit erhalten soll! Wird verwendet für die TA-Hash Integritätsüberwachung (Manipulationssicherheit)
                    dRowTA("Verified") = trrr.iVerified
                    dRowTA("ErstellArt") = trrr.iErstellArt
                    dRowTA("KassenID") = trrr.iKassenID

                    If iCashProVersion < 50 Then
                        dRowTA("ProgVersion") = trrr.iProgVersion
                        dRowTA("PCModell") = trrr.iTaxPCModel
                        dRowTA("PCSeriennr") = trrr.iTaxPCSerialNo
                    End If

                    dRowTA("StammID") = trrr.iStammID
                    dRowTA("TransaktionstypID") = trrr.iTransaktionsTypID
                    dRowTA("UmsatzFLL") = trrr.iUmsatzFll
                    dRowTA("ZahleingangFLL") = trrr.iZahlEingangFll
                    If iCashProVersion >= 53 Then dRowTA("Zeitstempel") = trrr.iTATimeStamp
                    '
                    'TSE-Ausgliederung
                    For Each trrr1 As InitTSEClass In colTSE
                        dRowTA("TSE_ID") = trrr1.iTSEID
                        dRowTA("TSE_Signatur") = trrr1.iTSESignatur
                        ' Start and finish are stored only when later than the threshold date
                        ' literal.
                        If trrr1.iTSEStartTrans > #1/1/2000# Then dRowTA("TSE_StartTrans") = trrr1.iTSEStartTrans
                        If trrr1.iTSEFinishTrans > #1/1/2000# Then dRowTA("TSE_FinishTrans") = trrr1.iTSEFinishTrans
                        dRowTA("TSE_SignaturCounter") = trrr1.iTSESignaturCounter
                        dRowTA("TSE_TransaktionsNr") = trrr1.iTSETransactionNo
                        dRowTA("TSE_Error") = trrr1.iTSEError
                        dRowTA("TSE_ProcessTypeID") = trrr1.iTSEProcessTypID
                        If iCashProVersion >= 53 Then dRowTA("TSE_ProcessData") = trrr1.iTSEProcessData
                    Next
                    dtat.Rows.Add(dRowTA)
                Next
                'Datenbankupdate!
                DaTagesabschluss.Update(DsTagesabschluss, "DT_Tagesabschluss")
            End If
        Catch ex As Exception
            DBTresorSaveString_ = "Error"
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Tresor_TagesabschlussDatenAdd")
        End Try
    End Sub
    ''' <summary>
    ''' Loads per-sale, per-payment-type totals of all tills for one invoice date into
    ''' colTAHashCheck and returns the number of groups found (0 also on failure). For example, a
    ''' sale with cash lines of 10.00 and 5.00 and a card line of 4.00 yields two groups: (cash,
    ''' 15.00, 2) and (card, 4.00, 1). Read them with ColTACheck_Read(1) up to
    ''' ColTACheck_Read(count).
    ''' </summary>
    Public Function TAHashCheck(ByVal dReDate As Date) As Integer
        'Hash-Kontrolle
        TAHashCheck = 0
        Dim sCol_Select As String = Nothing
        Dim datCheckDate As String
        Dim iCounter As Long = 1
        Try
            'Funktion des Tresor-Hashwertesvergleiches vorbereiten
            ColTAHashCheck_New()
            ' The date is inlined as a #yyyy-MM-dd# literal into the HAVING clause.
            datCheckDate = "#" & Format(dReDate, "yyyy-MM-dd") & "#"
            ' Grouping by sale and payment type means a sale paid partly in cash and partly by
            ' card shows up as two groups.
            sCol_Select = "SELECT Sum(tblUmsatz_Detail.GesamtBrutto) AS GesamtB, " &
                    "Count(tblUmsatz_Detail.U_ID) AS AnzahlArtikel, " &
                    "tblUmsatz.Umsatz_ID, " &
                    "tblUmsatz.Rechnungsdatum, " &
                    "tblUmsatz.PCID, " &
                    "tblUmsatz_Detail.Zahlungsart, " &
                    "tblUmsatz.UserID " &
                    "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                    "GROUP BY tblUmsatz.Umsatz_ID, tblUmsatz.Rechnungsdatum, tblUmsatz.PCID, tblUmsatz_Detail.Zahlungsart, tblUmsatz.UserID " &
                    "HAVING (((tblUmsatz.Rechnungsdatum)=" & datCheckDate & ")) " &
                    "ORDER BY tblUmsatz_Detail.Zahlungsart, tblUmsatz.Umsatz_ID;"
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                Dim DataCmd As New OleDb.OleDbCommand(sCol_Select, conTresor)
                Dim DaTresorCol As New OleDb.OleDbDataAdapter(DataCmd)
                Dim DataRead As OleDb.OleDbDataReader = DataCmd.ExecuteReader
                'fülle ein Initobjekt und füge es der Kollektion TAHashColCheck hinzu!
                While DataRead.Read
                    If DataRead.HasRows Then
                        Dim trTACheck As New InitColTACheck With {
                        .iGesamtBrutto = CDec(DataRead.Item("GesamtB")),
                        .iPCID = CStr(DataRead.Item("PCID")),
                        .iReDatum = CDate(DataRead.Item("Rechnungsdatum")),
                        .iTAZahlArt = CInt(DataRead.Item("Zahlungsart")),
                        .iUmsatzID = CStr(DataRead.Item("Umsatz_ID")),
                        .iUserID = CInt(DataRead.Item("UserID")),
                        .iAnzahl = CInt(DataRead.Item("AnzahlArtikel"))
                        }
                        ' Keys are the decimal strings of a 1-based counter, matching CStr(index)
                        ' in ColTACheck_Read.
                        colTAHashCheck.Add(trTACheck, CStr(iCounter))
                        iCounter = iCounter + 1
                    End If
                End While
                DataRead.Close()
                TAHashCheck = colTAHashCheck.Count
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - TAHashCheck")
        End Try

    End Function
    ''' <summary>
    ''' Same grouping as TAHashCheck, limited to one till and, when bErstellArt &gt; 0, to one user.
    ''' It returns the number of groups, or 0 when nothing matched or an error occurred.
    ''' </summary>
    Public Function TAHashCheck_KassenID(bErstellArt As Byte, dReDate As Date, lUserID As Integer, sKassenID As String) As Integer
        'Hash-Kontrolle für eine Kasse
        TAHashCheck_KassenID = 0
        Dim sCol_Select As String = Nothing
        Dim iCounter As Long = 1
        Try
            'Funktion des Tresor-Hashwertesvergleiches vorbereiten
            ColTAHashCheck_New()
            Dim datCheckDate As String = "#" & Format(dReDate, "yyyy-MM-dd") & "#"
            sCol_Select = "SELECT Sum(tblUmsatz_Detail.GesamtBrutto) AS GesamtB, " &
                    "Count(tblUmsatz_Detail.U_ID) AS AnzahlArtikel, " &
                    "tblUmsatz.Umsatz_ID, " &
                    "tblUmsatz.Rechnungsdatum, " &
                    "tblUmsatz.PCID, " &
                    "tblUmsatz_Detail.Zahlungsart, " &
                    "tblUmsatz.UserID " &
                    "FROM tblUmsatz INNER JOIN tblUmsatz_Detail ON tblUmsatz.Umsatz_ID = tblUmsatz_Detail.U_ID " &
                    "GROUP BY tblUmsatz.Umsatz_ID, tblUmsatz.Rechnungsdatum, tblUmsatz.PCID, tblUmsatz_Detail.Zahlungsart, tblUmsatz.UserID, tblUmsatz.KassenID " &
                    "HAVING ((tblUmsatz.Rechnungsdatum)= @TADatum) AND ((tblUmsatz.KassenID)= @KassenID)"
            'Abschlussart ERST/ZWISCHENABSCHLUSS ist wichtig, da der User bei der Zwischenfinanzansicht bereit steht!
            'Somit wird der UserID erst dazugenommen, wenn AbschlussArt = 1 --> Erstabschluss
            If bErstellArt > 0 Then sCol_Select = sCol_Select & " And ((tblUmsatz.UserID)= @UserID)"
            'Sortierung und Abschluss
            sCol_Select = sCol_Select & " ORDER BY tblUmsatz_Detail.Zahlungsart, tblUmsatz.Umsatz_ID;"
            'ENDE
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then
                Dim DataCmd As New OleDb.OleDbCommand(sCol_Select, conTresor)
                ' Added in placeholder order (@TADatum, @KassenID, then @UserID) because OleDb
                ' binds by position. The date goes in as a "yyyy-MM-dd" string.
                DataCmd.Parameters.Add(New OleDb.OleDbParameter("@TADatum", Format(dReDate, "yyyy-MM-dd")))
                DataCmd.Parameters.Add(New OleDb.OleDbParameter("@KassenID", sKassenID))
                If bErstellArt > 0 Then DataCmd.Parameters.Add(New OleDb.OleDbParameter("@UserID", lUserID))
                Dim DaTresorCol As New OleDb.OleDbDataAdapter(DataCmd)
                Dim DataRead As OleDb.OleDbDataReader = DataCmd.ExecuteReader
                'fülle ein Initobjekt und füge es der Kollektion TAHashColCheck hinzu!
                While DataRead.Read
                    If DataRead.HasRows Then
                        Dim trTACheck As New InitColTACheck With {
                            .iGesamtBrutto = CDec(DataRead.Item("GesamtB")),
                            .iPCID = CStr(DataRead.Item("PCID")),
                            .iReDatum = CDate(DataRead.Item("Rechnungsdatum")),
                            .iTAZahlArt = CInt(DataRead.Item("Zahlungsart")),
                            .iUmsatzID = CStr(DataRead.Item("Umsatz_ID")),
                            .iUserID = CInt(DataRead.Item("UserID")),
                            .iAnzahl = CInt(DataRead.Item("AnzahlArtikel"))
                        }
                        colTAHashCheck.Add(trTACheck, CStr(iCounter))
                        iCounter = iCounter + 1
                    End If
                End While
                DataRead.Close()
                TAHashCheck_KassenID = colTAHashCheck.Count
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - TAHashCheck_KassenID")
        End Try

    End Function

    ''' <summary>
    ''' Returns the stored TAHash of the closing with the given TID; if several rows match, the last
    ''' one read wins. It returns "Error" when none matches, when the backend is missing, or when
    ''' the value is null, because CStr of DBNull throws.
    ''' </summary>
    Public Function TAHashWert_InTable(sTAID As String) As String
        TAHashWert_InTable = "Error"
        Dim sCol_Select As String = Nothing
        Try
            sCol_Select = "SELECT tblTageabschluss.TID, tblTageabschluss.TAHash " &
                    "FROM tblTageabschluss " &
                    "WHERE (((tblTageabschluss.TID)=@TAID));"
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then

                Dim DataCmd As New OleDb.OleDbCommand(sCol_Select, conTresor)
                DataCmd.Parameters.Add(New OleDb.OleDbParameter("@TAID", sTAID))
                Dim DaTresorCol As New OleDb.OleDbDataAdapter(DataCmd)
                Dim DataRead As OleDb.OleDbDataReader = DataCmd.ExecuteReader
                While DataRead.Read
                    If DataRead.HasRows Then
                        TAHashWert_InTable = CStr(DataRead.Item("TAHash"))
                    End If
                End While
                DataRead.Close()
            End If
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - TAHashWert_InTable")
        End Try
    End Function

    'ENDE TA-Hash Funktionen
    '####################################################
    Public Function DBUmsatz_KonsistCheck(sPCID As String) As Boolean
        'Selektion ob dieser PC hier bekannt ist - eintrag im UmsatzTresor - tblDBKonsistenz_Check
        DBUmsatz_KonsistCheck = False
        ' Records that a PC uses the backend: on first sight it inserts a row with PCID and
        ' timestamp, otherwise it updates the timestamp. It returns True whenever no exception
        ' occurs, including when the backend could not be opened.
        Dim strSelect As String = Nothing
        Dim bolUpdateAddNew As Boolean
        Try
            strSelect = "SELECT tblDBKonsistenz_Check.PCID, tblDBKonsistenz_Check.LfdID " &
                    "FROM tblDBKonsistenz_Check " &
                    "WHERE (((tblDBKonsistenz_Check.PCID)=@PCID));"
            If AccConnectionOpen(My.Settings.glDBUmsEndPath) Then

                Dim DataCmd As New OleDb.OleDbCommand(strSelect, conTresor)
                DataCmd.Parameters.Add(New OleDb.OleDbParameter("@PCID", sPCID))
                Dim DaTresorCol As New OleDb.OleDbDataAdapter(DataCmd)
                Dim DataRead As OleDb.OleDbDataReader = DataCmd.ExecuteReader
                ' Only whether any row exists matters.
                If Not DataRead.HasRows Then bolUpdateAddNew = True
                DataRead.Close()
                'Timestamp Datum
                Dim dDateTime As String = CDate(Format(Date.Now, "yyyy-MM-dd")) & " " & TimeOfDay
                If bolUpdateAddNew Then
                    strSelect = "INSERT INTO tblDBKonsistenz_Check (PCID, dTimeStamp) " &
                        "Values (@PCID, @dTimeStamp)"
                    DataCmd.CommandText = strSelect
                    ' The @PCID parameter added for the SELECT stays first, so positional binding
                    ' matches the INSERT's (PCID, dTimeStamp) order.
                    DataCmd.Parameters.Add(New OleDb.OleDbParameter("@dTimeStamp", dDateTime))
                    DataCmd.ExecuteNonQuery()
                Else
                    ' Cleared and re-added in the UPDATE's placeholder order: timestamp first,
                    ' then PCID.
                    DataCmd.Parameters.Clear()
                    strSelect = "UPDATE tblDBKonsistenz_Check SET tblDBKonsistenz_Check.dTimeStamp = @dTimeStamp " &
                        "WHERE (((tblDBKonsistenz_Check.PCID)=@PCID));"
                    DataCmd.CommandText = strSelect
                    DataCmd.Parameters.Add(New OleDb.OleDbParameter("@dTimeStamp", dDateTime))
                    DataCmd.Parameters.Add(New OleDb.OleDbParameter("@PCID", sPCID))
                    DataCmd.ExecuteNonQuery()
                End If
            End If
            DBUmsatz_KonsistCheck = True
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - DBUmsatz_KonsistCheck")
        End Try
    End Function
    ''' <summary>
    ''' Checks the backend structure before a save. Each of the five listed tables must report at
    ''' least its expected number of rows in the OLE DB Indexes schema, and the database must have
    ''' at least two referential constraints. Any shortfall shows a message, writes the text error
    ''' log and returns False.
    ''' </summary>
    Public Function TresorDB_StatusOK(Optional ByVal iCashProVersion As Integer = 0) As Boolean
        'Zielsetzung - prüfung auf Defekt innerhalb der Umsatz-DB durch dritte (Manipulationssicherheit)
        'Zu prüfen sind die Anzahl der Indizies je Tabelle
        'und Tabellenbeziehungen, die im BackEnd vorhanden sein müssen.
        TresorDB_StatusOK = False
        Dim bolDBInteg_Abbruch As Byte '= 1 - Abbruch durch DB-Defekt
        Dim sDBDefect As String = Nothing
        '
        Try
            'Array für die Tabellenabfrage aufbauen (Namentliche Einträge)
            Dim arrTablen() As String = {"tblBelegNr",
                                         "tblTageabschluss",
                                         "tblUmsatz",
                                         "tblUmsatz_Detail",
                                         "tblUmsatz_ReDetails"}
            'Konstante Array - Indexanzahl der einzelnen Tabellen! - wichtig!
            Dim arrTableIndex(,) As Object = {{"tblBelegNr", 4},
                                              {"tblTageabschluss", 5},
                                              {"tblUmsatz", 11},
                                              {"tblUmsatz_Detail", 5},
                                              {"tblUmsatz_ReDetails", 4}}
            ' Versions 42 to 49 expect fewer index rows on tblTageabschluss (5 instead of 6) and
            ' tblUmsatz_Detail (4 instead of 5) than all other versions. tblUmsatz needs 10 in
            ' both cases.
            If iCashProVersion >= 42 And iCashProVersion < 50 Then
                arrTableIndex = {{"tblBelegNr", 6},
                                 {"tblTageabschluss", 5},
                                 {"tblUmsatz", 10},
                                 {"tblUmsatz_Detail", 4},
                                 {"tblUmsatz_ReDetails", 4}}
            Else
                arrTableIndex = {{"tblBelegNr", 6},
                                 {"tblTageabschluss", 6},
                                 {"tblUmsatz", 10},
                                 {"tblUmsatz_Detail", 5},
                                 {"tblUmsatz_ReDetails", 4}}
            End If
            'Vergleich Tabellen - Indizies
            Dim i As Integer = 0
            Dim dt As DataTable
            For Each strTab As String In arrTablen
                ' Restrictions for the Indexes schema are catalog, schema, index name, type and
                ' table name; only the table name is set here.
                Dim arrRefConstr() As String = {Nothing, Nothing, Nothing, Nothing, strTab.ToString}
                Dim dtIndex As DataTable = conTresor.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Indexes, arrRefConstr)
                ' The schema lists one row per indexed column, so the count covers index columns
                ' rather than indexes. For example, 9 rows against an expected 10 fail the check.
                If dtIndex.Rows.Count >= arrTableIndex(i, 1) Then
                    ' Set for each passing table; a later failure resets it through the abort
                    ' flag.
                    TresorDB_StatusOK = True
                Else
                    sDBDefect = "\Fehler in Tabellen-Indizies "
                    bolDBInteg_Abbruch = 1
                    Exit For
                End If
                i = i + 1
            Next
            'Vergleich Tabellen - Beziehungen @ Fehler Abbruch
            dt = conTresor.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Referential_Constraints, Nothing)
            ' Counts the constraints of the whole database, not per table. Two or more pass, and
            ' fewer add the relation error text.
            If dt.Rows.Count >= 2 Then
            Else
                sDBDefect = sDBDefect & "\Fehler in Tabellen-Beziehungen"
                bolDBInteg_Abbruch = 1
            End If
            '
            'Abbruch und Datenbankstatus vermerken
            If bolDBInteg_Abbruch = 1 Then
                MsgBox("Die Datenbankintegrität der UmsatzTresor.accdb ist defekt. Eine weitere Datenspeicherung ist nicht möglich",
                       vbCritical, "Defekt in Tresor-UmsatzDB")
                TresorDB_StatusOK = False
                ErrorLogTextfile_Write("Prüfung der Datenintegrität im Modul: TresorDB_StatusOK hat einen DB-Defekt festgestellt! - " & sDBDefect)
            End If

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Funktion Datebankintregrität - TresorDB_StatusOK")
        End Try
    End Function
    ''' <summary>
    ''' Appends a timestamped, tab-separated line to DBError.txt in the folder of the backend file
    ''' named in glDBUmsEndPath.
    ''' </summary>
    Private Sub ErrorLogTextfile_Write(sErrorLog As String)
        'Schreibt Einträge in das Filesystem des Servers - diese Function liegt in allen Klassenmodule mit DB-Zugriff vor! Unterschiedlich nur der Name des Textfiles.
        Try
            Dim oFileNameSource As String = Path.GetDirectoryName(My.Settings.glDBUmsEndPath)
            Dim sPfadDDatei As String = oFileNameSource & "\DBError.txt"
            Dim oStreamWriter As StreamWriter
            oStreamWriter = My.Computer.FileSystem.OpenTextFileWriter(sPfadDDatei, True)
            oStreamWriter.WriteLine(Now & vbTab & sErrorLog)
            oStreamWriter.Close()
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - Funktion: ErrorLogTextfile_Write")
        End Try
    End Sub
    ''' <summary>
    ''' Copies group iColIndex (1-based) into the backing fields behind the TA… properties. Those
    ''' fields are shared with the header and line properties (Zahlungsart, GesamtBrutto, PCID,
    ''' UserID, UmsatzID), so reading check results overwrites values prepared for a sale.
    ''' </summary>
    Public Sub ColTACheck_Read(iColIndex As Integer)
        Try
            Dim tr As InitColTACheck = CType(colTAHashCheck.Item(CStr(iColIndex)), InitColTACheck)
            intZahlungsart_ = tr.iTAZahlArt
            cGesamtBrutto_ = tr.iGesamtBrutto
            sPCID_ = tr.iPCID
            intUserID_ = tr.iUserID
            sUmsatzID_ = tr.iUmsatzID
            'Anzahl der Artikel - Ergebnis für die Beleganzahl weiterleiten!
            CountArtikelValue_ = tr.iAnzahl
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colTACheck_Read")
        End Try
    End Sub
    Public Function TSE_ColCountReturn() As Integer
        TSE_ColCountReturn = 0
        TSE_ColCountReturn = colTSE.Count
        Try
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - TSE_ColCountReturn")
        End Try
    End Function
    Public Function UmsatzStamm_ColCountReturn() As Integer
        UmsatzStamm_ColCountReturn = 0
        Try
            UmsatzStamm_ColCountReturn = colUmsatzStamm.Count
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - UmsatzStamm_ColCountReturn")
        End Try
    End Function
    Public Function UmsatzDetail_ColCountReturn() As Integer
        UmsatzDetail_ColCountReturn = 0
        Try
            UmsatzDetail_ColCountReturn = colUmsatzDetail.Count
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - UmsatzDetail_ColCountReturn")
        End Try
    End Function
    Public Function UmsatzReInfo_ColCountReturn() As Integer
        UmsatzReInfo_ColCountReturn = 0
        Try
            UmsatzReInfo_ColCountReturn = colUmsatzReDetails.Count
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - UmsatzReInfo_ColCountReturn")
        End Try
    End Function
    ''' <summary>
    ''' Restores a header record by its 1-based index into the properties. When bTSEUse is 1 and TSE
    ''' records exist, it also restores the TSE record under the same key. RechnungsNr, Umsatzzeit,
    ''' Storno, UmsatzSignatur, ProgVersion and BarUnbar keep their current values.
    ''' </summary>
    Public Sub ColUmsatzStamm_Read(iColIndex As Integer, bTSEUse As Byte)
        Try
            Dim tr As InitUmsatzClass = CType(colUmsatzStamm.Item(CStr(iColIndex)), InitUmsatzClass)
            sUmsatzID_ = tr.iUmsatzID
            intKunden_ID_ = tr.iKundenID
            dReDatum_ = tr.iReDatum
            sPCID_ = tr.iPCID
            dFaelligDatum_ = tr.iFaelligDatum
            bolA4_ = tr.iA4
            bBruttoNetto_ = tr.iBruttoNetto
            intUserID_ = tr.iUserID
            intReJahr_ = tr.iReJahr
            sMwStKennung_ = tr.iMwStKennung
            'Erster Eintrag von Initobjekt Decimal auf Double wandeln!
            cUmBruttoVollMwSt_ = tr.iUmBruttoVollMwSt
            cUmBruttoRedMwSt_ = tr.iUmBruttoRedMwSt
            cUmsatzNullMwSt_ = tr.iUmsatzNullMwSt
            intUmsatzArt_ = tr.iUmsatzArt
            sKassenID_ = tr.iKassenID
            bSignArt_ = tr.iSignArt
            'TaxReady
            lTaxUmID_ = tr.iTaxTresBelegID
            bTransaktionsTypID_ = tr.iTransaktionsTypID
            lStammID_ = tr.iStammID
            'ENDE
            If bTSEUse = 1 And colTSE.Count > 0 Then ColTSE_Read(iColIndex)

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colUmsatzStamm_Read")
        End Try
    End Sub
    ''' <summary>
    ''' Restores the TSE record with the given 1-based key into the TSE properties.
    ''' </summary>
    Private Sub ColTSE_Read(iColIndex As Integer)
        Try
            Dim tr As InitTSEClass = CType(colTSE.Item(CStr(iColIndex)), InitTSEClass)
            TSEID_ = tr.iTSEID
            TSESignatur_ = tr.iTSESignatur
            TSEStartTrans_ = tr.iTSEStartTrans
            TSEFinishTrans_ = tr.iTSEFinishTrans
            TSESignaturCounter_ = tr.iTSESignaturCounter
            TSETransactionNo_ = tr.iTSETransactionNo
            TSEError_ = tr.iTSEError
            TSESerialNo_ = tr.iTSESerialNo
            TSEProcessTypeID_ = tr.iTSEProcessTypID
            TSEProcessData_ = tr.iTSEProcessData

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - ColTSE_Read")
        End Try
    End Sub
    ''' <summary>
    ''' Restores a line record by its 1-based index. UmDetailID, Sonderposten and VMPAddOn keep
    ''' their current values.
    ''' </summary>
    Public Sub ColUmsatzDetail_Read(iColIndex As Integer)
        Try
            '
            Dim tr As InitUmsatzDetailClass = CType(colUmsatzDetail.Item(CStr(iColIndex)), InitUmsatzDetailClass)
            sDetailGuid_ = tr.iDetailGuid
            sArtikelNr_ = tr.iArtikelNr
            sArtikelbezeichnung_ = tr.iArtikelbezeichnung
            dMenge_ = tr.iMenge
            iMwStID_ = tr.iMwStID
            cEPBrutto_ = tr.iEPBrutto
            iArtikelID_ = tr.iArtikelID
            cGesamtNetto_ = tr.iGesamtNetto
            cGesamtBrutto_ = tr.iGesamtBrutto
            cRabattBetrag_ = tr.iRabattBetrag
            bolSonderpreis_ = tr.iSonderpreis
            intWarengruppe_ = tr.iWarengruppe
            cSonderpreisDiff_ = tr.iSonderpreisDiff
            sMemoText_ = tr.iMemoText
            intZahlungsart_ = tr.iZahlungsart
            sEinheit_ = tr.iEinheit
            sLieferscheinNr_ = tr.iLieferscheinNr
            intUZA_ = tr.iUZA
            sKontoNr_ = tr.iKontoNr
            sGegenkonto_ = tr.iGegenkonto
            dRabattSatz_ = tr.iRabattSatz
            sInfoZusatz_ = tr.iInfoZusatz
            sAGroesse_ = tr.iAGroesse
            sAZusatz_ = tr.iAZusatz
            cEK_ = tr.iEK
            sBestellNr_ = tr.iBestellNr
            sErlaeuterungen_ = tr.iErlaeuterungen
            cEPNetto_ = tr.iEPNetto
            bolVMPArtikel_ = tr.iVMPArtikel
            sDatevBuSchluessel_ = tr.iDatevBuSchluessel
            sDatevKostStell1_ = tr.iDatevKostStell1
            bolAutoRoundBu_ = tr.iAutoRoundBu
            bolRetour_ = tr.iRetour
            'NB 15.06.2023 Erweiterte CashPro Felder - SetID, SortField
            lSetID_ = tr.lSetID
            iSortField_ = tr.iSortField
            lTaxUmDetailID_ = tr.iTaxTresDetailID
            ProcessID_ = tr.iProcessID
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colUmsatzDetail_Read")
        End Try
    End Sub
    ''' <summary>
    ''' Restores the invoice fields up to Bestelltdurch by index. The customer name and address
    ''' fields and UmsatzID keep their current values.
    ''' </summary>
    Public Sub ColUmsatzReInfo_Read(iColIndex As Integer)
        '
        Try
            Dim tr As InitUmsatzReDetailClass = CType(colUmsatzReDetails.Item(CStr(iColIndex)), InitUmsatzReDetailClass)
            sReAdresse_ = tr.iReAdresse
            bolAufbewahrHinweis_ = tr.iAufbewahrHinweis
            sKdnUIDNummer_ = tr.iKdnUIDNummer
            dSkonto_ = tr.iSkonto
            intSkontoTageA_ = tr.iSkontoTageA
            intSkontoTageB_ = tr.iSkontoTageB
            sZahlungsinfo_ = tr.iZahlungsinfo
            sKdnInfoText_ = tr.iKdnInfoText
            bolBetragErhalten_ = tr.iBetragErhalten
            bEKRechnung_ = tr.iEKRechnung
            sKdnNr_ = tr.iKdnNr
            bolVATReversed_ = tr.iVATReversed
            dLiefDatum_ = tr.iLiefDatum
            sProjektnummer_ = tr.iProjektnummer
            sBestelltDurch_ = tr.iBestelltDurch

        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colUmsatzReInfo_Read")
        End Try
    End Sub
    ''' <summary>
    ''' Makes sure a named foreign-key relation exists in the file sBackendPath &amp; sDBName, using
    ''' its own connection that Finally closes. The two parts are joined directly, so sBackendPath
    ''' must end with a path separator. If no constraint has that name, it adds one from
    ''' sDetailTabelle(sFremdKeyField) to sMasterTabelle(sPrimaerKeyField) with cascading delete and
    ''' update. A constraint that already has the name stays as it is.
    ''' </summary>
    Public Function Relationships_TresorReNew(sBackendPath As String, lRelationAttribut As Integer, sDBName As String, sRelationName As String, sMasterTabelle As String,
                                              sDetailTabelle As String, sPrimaerKeyField As String, sFremdKeyField As String) As Boolean
        Relationships_TresorReNew = False
        Dim BeConnection As New OleDb.OleDbConnection
        Try
            Dim strBEStamm As String = sBackendPath & sDBName
            BeConnection = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;" &
                            "Data Source=" & strBEStamm & ";" & "Jet OLEDB:Database Password=" & My.Settings.TresorPassword & "")
            Dim cmd As New OleDb.OleDbCommand
            cmd.Connection = BeConnection
            BeConnection.Open()
            Dim dt As DataTable
            Dim bolRelationExist As Byte
            dt = BeConnection.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Referential_Constraints, Nothing)
            For Each col As DataColumn In dt.Columns
            Next
            'Ermittlung ob die Relation bereits vorhanden ist - wenn nicht, dann wird der Wert 1 ausgelöst und die Relation angelegt.
            bolRelationExist = 1
            For Each tr As DataRow In dt.Rows
                ' Compares with CONSTRAINT_NAME; the first match ends the search.
                If tr.Item("CONSTRAINT_NAME") = sRelationName Then
                    'Es folgt wenn die Relation existiert keine Änderung - die Relation ist bereits vorhanden
                    bolRelationExist = 0
                    Exit For
                End If
            Next
            'Relationen anlegen (Beziehungen zwischen den Tabellen herstellen - auf Backend - Ebene)
            If bolRelationExist = 1 Then
                ' Table, relation and field names are placed into the SQL text as given, so they
                ' must be valid identifiers for the backend.
                cmd.CommandText = "ALTER TABLE [" & sDetailTabelle & "]" &
                  "  ADD CONSTRAINT [" & sRelationName & "] FOREIGN KEY (" & sFremdKeyField & ") REFERENCES [" &
                  sMasterTabelle & "](" & sPrimaerKeyField & ")" & " On DELETE CASCADE On UPDATE CASCADE;"
                cmd.ExecuteNonQuery()
            End If
            Relationships_TresorReNew = True
        Catch ex As Exception
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Fehler in - colUmsatzReInfo_Read")
        Finally
            BeConnection.Close()
        End Try
    End Function
    ''' <summary>
    ''' Read by ColUmsatzStamm_Fill and ColTagesabschluss_Fill. It reaches the ProgVersion columns
    ''' only for versions below 50.
    ''' </summary>
    Public Property CashProProgVersion As String
        Get
            CashProProgVersion = sProgVersion_
        End Get
        Set(ByVal Value As String)
            sProgVersion_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Reports "Error" once any failure path has run; otherwise it returns the field's initial
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property DBTresorSaveString As String
        Get
            DBTresorSaveString = DBTresorSaveString_
        End Get
    End Property
    ''' <summary>
    ''' Save time of the last successful UmsatzSave, or the Date default when the latest
    ''' TresorUmsatzSave failed before that step.
    ''' </summary>
    Public ReadOnly Property DBTresorSaveDateTime As Date
        Get
            DBTresorSaveDateTime = DBTresorSaveDateTime_
        End Get
    End Property
    ''' <summary>
    ''' Umsatzzeit of the last header that UmsatzSave wrote.
    ''' </summary>
    Public ReadOnly Property DBUmsatzTime As Date
        Get
            DBUmsatzTime = DBUmsatzTime_
        End Get
    End Property
    Public ReadOnly Property DBTresorBelegID As Integer
        Get
            DBTresorBelegID = DBTresorBelegID_
        End Get
    End Property

    Public Property UmsatzID As String
        Get
            UmsatzID = sUmsatzID_
        End Get
        Set(ByVal Value As String)
            sUmsatzID_ = Value
        End Set
    End Property
    Public Property RechnungsNr As String
        Get
            RechnungsNr = sRechnungsNr_
        End Get
        Set(ByVal Value As String)
            sRechnungsNr_ = Value
        End Set
    End Property
    Public Property KundenID As Integer
        Get
            KundenID = intKunden_ID_
        End Get
        Set(ByVal value As Integer)
            intKunden_ID_ = value
        End Set
    End Property

    Public Property ReDatum As Date
        Set(ByVal Value As Date)
            dReDatum_ = Value
        End Set
        Get
            ReDatum = dReDatum_
        End Get
    End Property
    Public Property Umsatzzeit As Date
        Set(ByVal Value As Date)
            dUmsatzzeit_ = Value
        End Set
        Get
            Umsatzzeit = dUmsatzzeit_
        End Get
    End Property
    Public Property PCID As String
        Set(ByVal Value As String)
            sPCID_ = Value
        End Set
        Get
            PCID = sPCID_
        End Get
    End Property
    Public Property Storno As Byte
        Set(ByVal Value As Byte)
            bStorno_ = Value
        End Set
        Get
            Storno = bStorno_
        End Get
    End Property
    Public Property FaelligDatum As Date
        Set(ByVal Value As Date)
            dFaelligDatum_ = Value
        End Set
        Get
            FaelligDatum = dFaelligDatum_
        End Get
    End Property
    Public Property A4 As Boolean
        Set(ByVal Value As Boolean)
            bolA4_ = Value
        End Set
        Get
            A4 = bolA4_
        End Get
    End Property
    ''' <summary>
    ''' Reads and writes the BruttoNetto backing field. There is no separate BruttoNetto property,
    ''' so this value lands in the BruttoNetto column.
    ''' </summary>
    Public Property ReStatus As Byte
        Set(ByVal Value As Byte)
            bBruttoNetto_ = Value
        End Set
        Get
            ReStatus = bBruttoNetto_
        End Get
    End Property
    Public Property UserID As Integer
        Set(ByVal Value As Integer)
            intUserID_ = Value
        End Set
        Get
            UserID = intUserID_
        End Get
    End Property
    Public Property ReJahr As Integer
        Set(ByVal Value As Integer)
            intReJahr_ = Value
        End Set
        Get
            ReJahr = intReJahr_
        End Get
    End Property
    Public Property MwStKennung As String
        Set(ByVal Value As String)
            sMwStKennung_ = Value
        End Set
        Get
            MwStKennung = sMwStKennung_
        End Get
    End Property
    Public Property UmsatzSignatur As String
        Set(ByVal Value As String)
            sUmsatzSignatur_ = Value
        End Set
        Get
            UmsatzSignatur = sUmsatzSignatur_
        End Get
    End Property
    ''' <summary>
    ''' The setter and the getter both pass the value through Decimal, so it is rounded to at most
    ''' 15 significant digits; 0.1 + 0.2 reads back as 0.3. The other two amount properties convert
    ''' only when read.
    ''' </summary>
    Public Property UmBruttoVollMwSt As Double
        Set(ByVal Value As Double)
            cUmBruttoVollMwSt_ = CDec(Value)
        End Set
        Get
            UmBruttoVollMwSt = CDec(cUmBruttoVollMwSt_)
        End Get
    End Property
    Public Property UmBruttoRedMwSt As Double
        Set(ByVal Value As Double)
            cUmBruttoRedMwSt_ = Value
        End Set
        Get
            UmBruttoRedMwSt = CDec(cUmBruttoRedMwSt_)
        End Get
    End Property
    Public Property UmsatzNullMwSt As Double
        Set(ByVal Value As Double)
            cUmsatzNullMwSt_ = Value
        End Set
        Get
            UmsatzNullMwSt = CDec(cUmsatzNullMwSt_)
        End Get
    End Property
    Public Property UmsatzArt As Integer
        Set(ByVal Value As Integer)
            intUmsatzArt_ = Value
        End Set
        Get
            UmsatzArt = intUmsatzArt_
        End Get
    End Property
    Public Property KassenID As String
        Set(ByVal Value As String)
            sKassenID_ = Value
        End Set
        Get
            KassenID = sKassenID_
        End Get
    End Property
    Public Property UmZaehlerSignatur As String
        Set(ByVal Value As String)
            sUmZaehlerSignatur_ = Value
        End Set
        Get
            UmZaehlerSignatur = sUmZaehlerSignatur_
        End Get
    End Property
    Public Property SignArt As Byte
        Set(ByVal Value As Byte)
            bSignArt_ = Value
        End Set
        Get
            SignArt = bSignArt_
        End Get
    End Property
    ''' <summary>
    ''' Base number; the TaxBelegID written adds the header's 1-based position.
    ''' </summary>
    Public Property TaxTresorUmID As Integer
        Set(value As Integer)
            lTaxUmID_ = value
        End Set
        Get
            TaxTresorUmID = lTaxUmID_
        End Get
    End Property
    Public Property TSEID As Integer
        Set(value As Integer)
            TSEID_ = value
        End Set
        Get
            TSEID = TSEID_
        End Get
    End Property
    Public Property TSEStartTrans As Date
        Set(ByVal Value As Date)
            TSEStartTrans_ = Value
        End Set
        Get
            TSEStartTrans = TSEStartTrans_
        End Get
    End Property
    Public Property TSEFinishTrans As Date
        Set(ByVal Value As Date)
            TSEFinishTrans_ = Value
        End Set
        Get
            TSEFinishTrans = TSEFinishTrans_
        End Get
    End Property
    Public Property TSESignatur As String
        Set(ByVal Value As String)
            TSESignatur_ = Value
        End Set
        Get
            TSESignatur = TSESignatur_
        End Get
    End Property
    Public Property TSESignaturCounter As Integer
        Set(ByVal Value As Integer)
            TSESignaturCounter_ = Value
        End Set
        Get
            TSESignaturCounter = TSESignaturCounter_
        End Get
    End Property
    Public Property TSETransactionNo As Integer
        Set(ByVal Value As Integer)
            TSETransactionNo_ = Value
        End Set
        Get
            TSETransactionNo = TSETransactionNo_
        End Get
    End Property
    Public Property TSEError As String
        Set(ByVal Value As String)
            TSEError_ = Value
        End Set
        Get
            TSEError = TSEError_
        End Get
    End Property
    ''' <summary>
    ''' Shared by header and closing records, and cleared by both ResetInitTSE and ResetInitUmsatz.
    ''' </summary>
    Public Property TransaktionsTypID As Byte
        Set(value As Byte)
            bTransaktionsTypID_ = value
        End Set
        Get
            TransaktionsTypID = bTransaktionsTypID_
        End Get
    End Property
    Public Property TSEProcessTypeID As Byte
        Set(ByVal Value As Byte)
            TSEProcessTypeID_ = Value
        End Set
        Get
            TSEProcessTypeID = TSEProcessTypeID_
        End Get
    End Property
    Public Property TSESerialNo As String
        Set(ByVal Value As String)
            TSESerialNo_ = Value
        End Set
        Get
            TSESerialNo = TSESerialNo_
        End Get
    End Property
    Public Property TSEProcessData As String
        Set(ByVal Value As String)
            TSEProcessData_ = Value
        End Set
        Get
            TSEProcessData = TSEProcessData_
        End Get
    End Property
    Public Property BarUnbar As Byte
        Set(value As Byte)
            bBarUnbar_ = value
        End Set
        Get
            BarUnbar = bBarUnbar_
        End Get
    End Property
    ''' <summary>
    ''' Must equal the header's UmsatzID, since it is written to U_ID.
    ''' </summary>
    Public Property UmDetailID As String
        Set(ByVal Value As String)
            sUmDetailID_ = Value
        End Set
        Get
            UmDetailID = sUmDetailID_
        End Get
    End Property
    Public Property UmDetailGuid As String
        Set(ByVal Value As String)
            sDetailGuid_ = Value
        End Set
        Get
            UmDetailGuid = sDetailGuid_
        End Get
    End Property
    Public Property ArtikelNr As String
        Set(ByVal Value As String)
            sArtikelNr_ = Value
        End Set
        Get
            ArtikelNr = sArtikelNr_
        End Get
    End Property
    Public Property Artikelbezeichnung As String
        Set(ByVal Value As String)
            sArtikelbezeichnung_ = Value
        End Set
        Get
            Artikelbezeichnung = sArtikelbezeichnung_
        End Get
    End Property
    Public Property Menge As Double
        Set(ByVal Value As Double)
            dMenge_ = Value
        End Set
        Get
            Menge = dMenge_
        End Get
    End Property
    Public Property MwStID As Integer
        Set(ByVal Value As Integer)
            iMwStID_ = Value
        End Set
        Get
            MwStID = iMwStID_
        End Get
    End Property
    Public Property EPBrutto As Double
        Set(ByVal Value As Double)
            cEPBrutto_ = CDec(Value)
        End Set
        Get
            EPBrutto = CDec(cEPBrutto_)
        End Get
    End Property
    Public Property ArtikelID As Integer
        Set(ByVal Value As Integer)
            iArtikelID_ = Value
        End Set
        Get
            ArtikelID = iArtikelID_
        End Get
    End Property
    Public Property GesamtNetto As Double
        Set(ByVal Value As Double)
            cGesamtNetto_ = CDec(Value)
        End Set
        Get
            GesamtNetto = CDec(cGesamtNetto_)
        End Get
    End Property
    ''' <summary>
    ''' Same field as TAGesamtBetrag, so ColTACheck_Read overwrites it.
    ''' </summary>
    Public Property GesamtBrutto As Double
        Set(ByVal Value As Double)
            cGesamtBrutto_ = CDec(Value)
        End Set
        Get
            GesamtBrutto = CDec(cGesamtBrutto_)
        End Get
    End Property
    Public Property RabattBetrag As Double
        Set(ByVal Value As Double)
            cRabattBetrag_ = CDec(Value)
        End Set
        Get
            RabattBetrag = CDec(cRabattBetrag_)
        End Get
    End Property
    Public Property Sonderpreis As Boolean
        Set(ByVal Value As Boolean)
            bolSonderpreis_ = Value
        End Set
        Get
            Sonderpreis = bolSonderpreis_
        End Get
    End Property
    Public Property Sonderposten As Byte
        Set(ByVal Value As Byte)
            bSonderposten_ = Value
        End Set
        Get
            Sonderposten = bSonderposten_
        End Get
    End Property
    Public Property Warengruppe As Integer
        Set(ByVal Value As Integer)
            intWarengruppe_ = Value
        End Set
        Get
            Warengruppe = intWarengruppe_
        End Get
    End Property
    Public Property SonderpreisDiff As Double
        Set(ByVal Value As Double)
            cSonderpreisDiff_ = CDec(Value)
        End Set
        Get
            SonderpreisDiff = CDec(cSonderpreisDiff_)
        End Get
    End Property
    Public Property MemoText As String
        Set(ByVal Value As String)
            sMemoText_ = Value
        End Set
        Get
            MemoText = sMemoText_
        End Get
    End Property
    ''' <summary>
    ''' Same field as TAZahlungsart, so ColTACheck_Read overwrites it.
    ''' </summary>
    Public Property Zahlungsart As Integer
        Set(ByVal Value As Integer)
            intZahlungsart_ = Value
        End Set
        Get
            Zahlungsart = intZahlungsart_
        End Get
    End Property
    Public Property Einheit As String
        Set(ByVal Value As String)
            sEinheit_ = Value
        End Set
        Get
            Einheit = sEinheit_
        End Get
    End Property
    Public Property LieferscheinNr As String
        Set(ByVal Value As String)
            sLieferscheinNr_ = Value
        End Set
        Get
            LieferscheinNr = sLieferscheinNr_
        End Get
    End Property
    Public Property UZA As Integer
        Set(ByVal Value As Integer)
            intUZA_ = Value
        End Set
        Get
            UZA = intUZA_
        End Get
    End Property
    Public Property KontoNr As String
        Set(ByVal Value As String)
            sKontoNr_ = Value
        End Set
        Get
            KontoNr = sKontoNr_
        End Get
    End Property
    Public Property Gegenkonto As String
        Set(ByVal Value As String)
            sGegenkonto_ = Value
        End Set
        Get
            Gegenkonto = sGegenkonto_
        End Get
    End Property
    Public Property RabattSatz As Double
        Set(ByVal Value As Double)
            dRabattSatz_ = Value
        End Set
        Get
            RabattSatz = dRabattSatz_
        End Get
    End Property
    Public Property InfoZusatz As String
        Set(ByVal Value As String)
            sInfoZusatz_ = Value
        End Set
        Get
            InfoZusatz = sInfoZusatz_
        End Get
    End Property
    Public Property AGroesse As String
        Set(ByVal Value As String)
            sAGroesse_ = Value
        End Set
        Get
            AGroesse = sAGroesse_
        End Get
    End Property
    Public Property AZusatz As String
        Set(ByVal Value As String)
            sAZusatz_ = Value
        End Set
        Get
            AZusatz = sAZusatz_
        End Get
    End Property
    ''' <summary>
    ''' Stored in the EK column. The value passes through Decimal in both directions.
    ''' </summary>
    Public Property EKPreis As Double
        Set(ByVal Value As Double)
            cEK_ = CDec(Value)
        End Set
        Get
            EKPreis = CDec(cEK_)
        End Get
    End Property
    Public Property BestellNr As String
        Set(ByVal Value As String)
            sBestellNr_ = Value
        End Set
        Get
            BestellNr = sBestellNr_
        End Get
    End Property
    Public Property Erlaeuterungen As String
        Set(ByVal Value As String)
            sErlaeuterungen_ = Value
        End Set
        Get
            Erlaeuterungen = sErlaeuterungen_
        End Get
    End Property
    Public Property EPNetto As Double
        Set(ByVal Value As Double)
            cEPNetto_ = CDec(Value)
        End Set
        Get
            EPNetto = CDec(cEPNetto_)
        End Get
    End Property
    ''' <summary>
    ''' Write-only; ColUmsatzDetail_Read does not restore it.
    ''' </summary>
    Public WriteOnly Property VMPAddOn As String
        Set(ByVal Value As String)
            sVMPAddOn_ = Value
        End Set
    End Property
    Public Property VMPArtikel As Boolean
        Set(ByVal Value As Boolean)
            bolVMPArtikel_ = Value
        End Set
        Get
            VMPArtikel = bolVMPArtikel_
        End Get
    End Property
    Public Property DatevBuSchluessel As String
        Set(ByVal Value As String)
            sDatevBuSchluessel_ = Value
        End Set
        Get
            DatevBuSchluessel = sDatevBuSchluessel_
        End Get
    End Property
    Public Property DatevKostStell1 As String
        Set(ByVal Value As String)
            sDatevKostStell1_ = Value
        End Set
        Get
            DatevKostStell1 = sDatevKostStell1_
        End Get
    End Property
    Public Property AutoRoundBu As Boolean
        Set(ByVal Value As Boolean)
            bolAutoRoundBu_ = Value
        End Set
        Get
            AutoRoundBu = bolAutoRoundBu_
        End Get
    End Property
    Public Property Retour As Boolean
        Set(ByVal Value As Boolean)
            bolRetour_ = Value
        End Set
        Get
            Retour = bolRetour_
        End Get
    End Property
    Public Property SetID As Integer
        Set(ByVal Value As Integer)
            lSetID_ = Value
        End Set
        Get
            SetID = lSetID_
        End Get
    End Property
    Public Property SortField As Integer
        Set(ByVal Value As Integer)
            iSortField_ = Value
        End Set
        Get
            SortField = iSortField_
        End Get
    End Property
    ''' <summary>
    ''' Base number; the TaxDetailID written adds the line's 1-based position.
    ''' </summary>
    Public Property TaxTresorDetailID As Integer
        Set(value As Integer)
            lTaxUmDetailID_ = value
        End Set
        Get
            TaxTresorDetailID = lTaxUmDetailID_
        End Get
    End Property
    Public Property ProcessID As Integer
        Set(value As Integer)
            ProcessID_ = value
        End Set
        Get
            ProcessID = ProcessID_
        End Get
    End Property
    Public Property ReAdresse As String
        Set(value As String)
            sReAdresse_ = value
        End Set
        Get
            ReAdresse = sReAdresse_
        End Get
    End Property
    Public Property AufbewahrHinweis As Boolean
        Set(ByVal Value As Boolean)
            bolAufbewahrHinweis_ = Value
        End Set
        Get
            AufbewahrHinweis = bolAufbewahrHinweis_
        End Get
    End Property
    Public Property KdnUIDNummer As String
        Set(ByVal Value As String)
            sKdnUIDNummer_ = Value
        End Set
        Get
            KdnUIDNummer = sKdnUIDNummer_
        End Get
    End Property
    Public Property Skonto As Double
        Set(ByVal Value As Double)
            dSkonto_ = Value
        End Set
        Get
            Skonto = dSkonto_
        End Get
    End Property
    Public Property SkontoTageA As Integer
        Set(ByVal Value As Integer)
            intSkontoTageA_ = Value
        End Set
        Get
            SkontoTageA = intSkontoTageA_
        End Get
    End Property
    Public Property SkontoTageB As Integer
        Set(ByVal Value As Integer)
            intSkontoTageB_ = Value
        End Set
        Get
            SkontoTageB = intSkontoTageB_
        End Get
    End Property
    Public Property Zahlungsinfo As String
        Set(ByVal Value As String)
            sZahlungsinfo_ = Value
        End Set
        Get
            Zahlungsinfo = sZahlungsinfo_
        End Get
    End Property
    Public Property KdnInfoText As String
        Set(ByVal Value As String)
            sKdnInfoText_ = Value
        End Set
        Get
            KdnInfoText = sKdnInfoText_
        End Get
    End Property
    Public Property BetragErhalten As Boolean
        Set(ByVal Value As Boolean)
            bolBetragErhalten_ = Value
        End Set
        Get
            BetragErhalten = bolBetragErhalten_
        End Get
    End Property
    Public Property EKRechnung As Byte
        Set(ByVal Value As Byte)
            bEKRechnung_ = Value
        End Set
        Get
            EKRechnung = bEKRechnung_
        End Get
    End Property
    Public Property KdnNr As String
        Set(ByVal Value As String)
            sKdnNr_ = Value
        End Set
        Get
            KdnNr = sKdnNr_
        End Get
    End Property
    Public Property VATReversed As Boolean
        Set(ByVal Value As Boolean)
            bolVATReversed_ = Value
        End Set
        Get
            VATReversed = bolVATReversed_
        End Get
    End Property
    Public Property LiefDatum As Date
        Set(ByVal Value As Date)
            dLiefDatum_ = Value
        End Set
        Get
            LiefDatum = dLiefDatum_
        End Get
    End Property
    Public Property Projektnummer As String
        Set(ByVal Value As String)
            sProjektnummer_ = Value
        End Set
        Get
            Projektnummer = sProjektnummer_
        End Get
    End Property
    Public Property Bestelltdurch As String
        Set(ByVal Value As String)
            sBestelltDurch_ = Value
        End Set
        Get
            Bestelltdurch = sBestelltDurch_
        End Get
    End Property
    Public Property KdnAnrede() As String
        Get
            KdnAnrede = KdnAnrede_
        End Get
        Set(ByVal Value As String)
            KdnAnrede_ = Value
        End Set
    End Property
    Public Property KdnFirma() As String
        Get
            KdnFirma = KdnFirma_
        End Get
        Set(ByVal Value As String)
            KdnFirma_ = Value
        End Set
    End Property
    Public Property KdnName() As String
        Get
            KdnName = KdnName_
        End Get
        Set(ByVal Value As String)
            KdnName_ = Value
        End Set
    End Property
    Public Property KdnVorname() As String
        Get
            KdnVorname = KdnVorname_
        End Get
        Set(ByVal Value As String)
            KdnVorname_ = Value
        End Set
    End Property
    Public Property KdnStrasse() As String
        Get
            KdnStrasse = KdnStrasse_
        End Get
        Set(ByVal Value As String)
            KdnStrasse_ = Value
        End Set
    End Property
    Public Property KdnPLZ() As String
        Get
            KdnPLZ = KdnPLZ_
        End Get
        Set(ByVal Value As String)
            KdnPLZ_ = Value
        End Set
    End Property
    Public Property KdnOrt() As String
        Get
            KdnOrt = KdnOrt_
        End Get
        Set(ByVal Value As String)
            KdnOrt_ = Value
        End Set
    End Property
    Public Property KdnCountry() As String
        Get
            KdnCountry = KdnCountry_
        End Get
        Set(ByVal Value As String)
            KdnCountry_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Reset to 1 by ResetInitUmsatzReDetailClass. Written to the KundenTyp column only for version
    ''' 102 and above.
    ''' </summary>
    Public Property KundenTyp() As Short
        Get
            KundenTyp = Kundentyp_
        End Get
        Set(ByVal Value As Short)
            Kundentyp_ = Value
        End Set
    End Property
    Public Property KdnAdressZusatz() As String
        Get
            KdnAdressZusatz = KdnAdressZusatz_
        End Get
        Set(ByVal Value As String)
            KdnAdressZusatz_ = Value
        End Set
    End Property

    WriteOnly Property TANr As Integer
        Set(ByVal Value As Integer)
            intTANr_ = Value
        End Set
    End Property
    Public WriteOnly Property KassenBestandAlt As Double
        Set(ByVal Value As Double)
            cKBestandAlt_ = Value
        End Set
    End Property
    Public WriteOnly Property KassenBestandNeu As Double
        Set(ByVal Value As Double)
            cKBestandNeu_ = Value
        End Set
    End Property
    Public WriteOnly Property TagesDatum As Date
        Set(ByVal Value As Date)
            dTagesDatum_ = Value
        End Set
    End Property
    Public WriteOnly Property Erledigt As Byte
        Set(ByVal Value As Byte)
            bErledigt_ = Value
        End Set
    End Property
    Public WriteOnly Property TID As String
        Set(ByVal Value As String)
            sTID_ = Value
        End Set
    End Property
    Public WriteOnly Property Barverkauf As Double
        Set(ByVal Value As Double)
            cBarverkauf_ = Value
        End Set
    End Property
    Public WriteOnly Property BezahlteRechnung As Double
        Set(ByVal Value As Double)
            cBezahlteRechnung_ = Value
        End Set
    End Property
    Public WriteOnly Property SonstBareinnahmen As Double
        Set(ByVal Value As Double)
            cSonstBareinnahmen_ = Value
        End Set
    End Property
    Public WriteOnly Property Barentnahme As Double
        Set(ByVal Value As Double)
            cBarentnahme_ = Value
        End Set
    End Property
    Public WriteOnly Property Kassenentnahme As Double
        Set(ByVal Value As Double)
            cKassenentnahme_ = Value
        End Set
    End Property
    Public WriteOnly Property SollBestand As Double
        Set(ByVal Value As Double)
            cSollBestand_ = Value
        End Set
    End Property
    Public WriteOnly Property IstBestand As Double
        Set(ByVal Value As Double)
            cIstBestand_ = Value
        End Set
    End Property
    Public WriteOnly Property Kassendifferenz As Double
        Set(ByVal Value As Double)
            cKassendifferenz_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Fills the EntnahmeBank column of the closing record.
    ''' </summary>
    Public WriteOnly Property Entnahme As Double
        Set(ByVal Value As Double)
            cEntnahmeBank_ = Value
        End Set
    End Property
    Public WriteOnly Property Kartenzahlung As Double
        Set(ByVal Value As Double)
            cKartenzahlung_ = Value
        End Set
    End Property
    Public WriteOnly Property TAHash As String
        Set(ByVal Value As String)
            sTAHash_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Counts are Integer; ColTagesabschluss_Fill converts them to Double for the record.
    ''' </summary>
    Public WriteOnly Property Muenze1 As Integer
        Set(ByVal Value As Integer)
            cMuenze1_ = Value
        End Set
    End Property
    Public WriteOnly Property Muenze2 As Integer
        Set(ByVal Value As Integer)
            cMuenze2_ = Value
        End Set
    End Property
    Public WriteOnly Property Muenze3 As Integer
        Set(ByVal Value As Integer)
            cMuenze3_ = Value
        End Set
    End Property
    Public WriteOnly Property Muenze4 As Integer
        Set(ByVal Value As Integer)
            cMuenze4_ = Value
        End Set
    End Property
    Public WriteOnly Property Muenze5 As Integer
        Set(ByVal Value As Integer)
            cMuenze5_ = Value
        End Set
    End Property
    Public WriteOnly Property Muenze6 As Integer
        Set(ByVal Value As Integer)
            cMuenze6_ = Value
        End Set
    End Property
    Public WriteOnly Property Muenze7 As Integer
        Set(ByVal Value As Integer)
            cMuenze7_ = Value
        End Set
    End Property
    Public WriteOnly Property Muenze8 As Integer
        Set(ByVal Value As Integer)
            cMuenze8_ = Value
        End Set
    End Property
    Public WriteOnly Property Schein1 As Integer
        Set(ByVal Value As Integer)
            cSchein1_ = Value
        End Set
    End Property
    Public WriteOnly Property Schein2 As Integer
        Set(ByVal Value As Integer)
            cSchein2_ = Value
        End Set
    End Property
    Public WriteOnly Property Schein3 As Integer
        Set(ByVal Value As Integer)
            cSchein3_ = Value
        End Set
    End Property
    Public WriteOnly Property Schein4 As Integer
        Set(ByVal Value As Integer)
            cSchein4_ = Value
        End Set
    End Property
    Public WriteOnly Property Schein5 As Integer
        Set(ByVal Value As Integer)
            cSchein5_ = Value
        End Set
    End Property
    Public WriteOnly Property Schein6 As Integer
        Set(ByVal Value As Integer)
            cSchein6_ = Value
        End Set
    End Property
    Public WriteOnly Property Schein7 As Integer
        Set(ByVal Value As Integer)
            cSchein7_ = Value
        End Set
    End Property
    Public WriteOnly Property Verified As String
        Set(ByVal Value As String)
            VerifiedValue_ = Value
        End Set
    End Property
    Public WriteOnly Property ErstellArt As Byte
        Set(ByVal Value As Byte)
            ErstellArtValue_ = Value
        End Set
    End Property
    Public WriteOnly Property TaxPCModel As String
        Set(ByVal Value As String)
            sTAXPCModel_ = Value
        End Set
    End Property
    Public WriteOnly Property TaxPCSerialNo As String
        Set(ByVal Value As String)
            sTaxPCSerienNo_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Shared by header and closing records. UmsatzSave writes it only from version 50 on.
    ''' </summary>
    Public Property StammID As Integer
        Set(value As Integer)
            lStammID_ = value
        End Set
        Get
            StammID = lStammID_
        End Get
    End Property
    ''' <summary>
    ''' Stored as Decimal and later written to the UmsatzFLL column as Double.
    ''' </summary>
    WriteOnly Property UmsatzFLL As Double
        Set(ByVal Value As Double)
            CUmsatzFll_ = Value
        End Set
    End Property
    WriteOnly Property ZahlEingangFll As Double
        Set(ByVal Value As Double)
            CFLLEingang_ = Value
        End Set
    End Property
    WriteOnly Property TATimeStamp As Date
        Set(ByVal Value As Date)
            dTATimestamp_ = Value
        End Set
    End Property
    ''' <summary>
    ''' Valid after ColTACheck_Read; otherwise it returns whatever the line-item Zahlungsart
    ''' property last set.
    ''' </summary>
    Public ReadOnly Property TAZahlungsart As Integer
        Get
            TAZahlungsart = intZahlungsart_
        End Get
    End Property
    Public ReadOnly Property TAGesamtBetrag As Double
        Get
            TAGesamtBetrag = cGesamtBrutto_
        End Get
    End Property
    Public ReadOnly Property TAPCID As String
        Get
            TAPCID = sPCID_
        End Get
    End Property
    Public ReadOnly Property TAUserID As Integer
        Get
            TAUserID = intUserID_
        End Get
    End Property
    Public ReadOnly Property TAUmsatzID As String
        Get
            TAUmsatzID = sUmsatzID_
        End Get
    End Property
    ''' <summary>
    ''' Number of detail lines in the group last read by ColTACheck_Read.
    ''' </summary>
    Public ReadOnly Property TACountAritkel As Integer
        Get
            TACountAritkel = CountArtikelValue_
        End Get
    End Property
    ''' <summary>
    ''' Carries the auto-number of the inserted number row from CreateBelegNr to TresorUmsatzSave.
    ''' </summary>
    Private Property TaxErrBelegLfdNr As Integer
        Set(ByVal Value As Integer)
            lTaxErBelegLfdNr_ = Value
        End Set
        Get
            TaxErrBelegLfdNr = lTaxErBelegLfdNr_
        End Get
    End Property
End Class

' Stand-in for the lock file that the Microsoft Access database engine keeps beside an open
' database (.ldb for .mdb, .laccdb for .accdb): 64 bytes per holder, the machine name and the
' user name in 32 bytes each (null-padded). A process writes its entry when it opens its first
' connection to the file and takes it out again when it closes its last one; the lock file is
' deleted when no holder is left.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace Global.System.Data.OleDb

    Friend Module AccessSperrdatei

        Private ReadOnly _Offen As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

        ''' <summary>The lock file beside the database sDatei.</summary>
        Public Function Sperrdatei(sDatei As String) As String
            Dim sEndung As String = If(Path.GetExtension(sDatei).ToLowerInvariant() = ".accdb", ".laccdb", ".ldb")
            Return Path.ChangeExtension(Path.GetFullPath(OleDbConnection.LocalPath(sDatei)), sEndung)
        End Function

        Private Function Eintrag() As Byte()
            Dim b(63) As Byte
            Dim bRechner As Byte() = Encoding.Default.GetBytes(Environment.MachineName)
            Dim bUser As Byte() = Encoding.Default.GetBytes(Environment.UserName)
            Array.Copy(bRechner, 0, b, 0, Math.Min(32, bRechner.Length))
            Array.Copy(bUser, 0, b, 32, Math.Min(32, bUser.Length))
            Return b
        End Function

        ''' <summary>A connection to sDatei was opened.</summary>
        Public Sub Belegen(sDatei As String)
            If String.IsNullOrEmpty(sDatei) Then Return
            Dim sLdb As String = Sperrdatei(sDatei)
            SyncLock _Offen
                Dim n As Integer = 0
                _Offen.TryGetValue(sLdb, n)
                If _Offen.Count = 0 Then
                    RemoveHandler AppDomain.CurrentDomain.ProcessExit, AddressOf AllesFreigeben
                    AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf AllesFreigeben
                End If
                If n = 0 Then
                    Using fs As New FileStream(sLdb, FileMode.Append, FileAccess.Write, FileShare.ReadWrite Or FileShare.Delete)
                        fs.Write(Eintrag(), 0, 64)
                    End Using
                End If
                _Offen(sLdb) = n + 1
            End SyncLock
        End Sub

        ''' <summary>A connection to sDatei was closed.</summary>
        Public Sub Freigeben(sDatei As String)
            If String.IsNullOrEmpty(sDatei) Then Return
            Dim sLdb As String = Sperrdatei(sDatei)
            SyncLock _Offen
                Dim n As Integer = 0
                If Not _Offen.TryGetValue(sLdb, n) Then Return
                If n > 1 Then
                    _Offen(sLdb) = n - 1
                    Return
                End If
                _Offen.Remove(sLdb)
                If Not File.Exists(sLdb) Then Return
                ' Den eigenen Eintrag herausnehmen, die der anderen Halter bleiben.
                Dim bAlt As Byte() = File.ReadAllBytes(sLdb)
                Dim bEigen As Byte() = Eintrag()
                Dim lNeu As New List(Of Byte)
                Dim bEntfernt As Boolean = False
                For i As Integer = 0 To bAlt.Length - 64 Step 64
                    Dim bBlock(63) As Byte
                    Array.Copy(bAlt, i, bBlock, 0, 64)
                    If Not bEntfernt AndAlso StructuralComparisons.StructuralEqualityComparer.Equals(bBlock, bEigen) Then
                        bEntfernt = True
                    Else
                        lNeu.AddRange(bBlock)
                    End If
                Next
                If lNeu.Count = 0 Then
                    File.Delete(sLdb)
                Else
                    File.WriteAllBytes(sLdb, lNeu.ToArray())
                End If
            End SyncLock
        End Sub

        ' Am Prozessende werden die Verbindungen geschlossen: die Einträge dieses Prozesses gehen.
        Private Sub AllesFreigeben(sender As Object, e As EventArgs)
            SyncLock _Offen
                For Each sLdb As String In New List(Of String)(_Offen.Keys)
                    _Offen(sLdb) = 1
                    Freigeben(Path.ChangeExtension(sLdb, If(sLdb.EndsWith(".laccdb"), ".accdb", ".mdb")))
                Next
            End SyncLock
        End Sub

    End Module

End Namespace

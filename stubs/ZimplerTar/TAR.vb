' Stand-in for Zimpler.TAR (commercial tar component): the members FenlaVex calls,
' over the tar reader of the package SharpZipLib.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Tar

Namespace Zimpler.TAR

    Public Class TARItemInfo
        Public Property Name As String
    End Class

    ''' <summary>A tar archive on disk: lists its entries and extracts them.</summary>
    Public Class TAR
        Implements IDisposable

        Private ReadOnly fileName As String
        Private ReadOnly items As New List(Of TARItemInfo)

        Public Sub New(ByVal fileName As String)
            Me.fileName = fileName
            Using input As New TarInputStream(File.OpenRead(fileName), Text.Encoding.UTF8)
                Dim entry As TarEntry = input.GetNextEntry()
                While entry IsNot Nothing
                    If Not entry.IsDirectory Then items.Add(New TARItemInfo With {.Name = entry.Name})
                    entry = input.GetNextEntry()
                End While
            End Using
        End Sub

        Public ReadOnly Property ItemInfos As IEnumerable(Of TARItemInfo)
            Get
                Return items
            End Get
        End Property

        Public Sub ExportAll(ByVal directory As String)
            Using input As Stream = File.OpenRead(fileName)
                Using archive As TarArchive = TarArchive.CreateInputTarArchive(input, Text.Encoding.UTF8)
                    archive.ExtractContents(directory)
                End Using
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

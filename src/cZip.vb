Imports System.IO
Imports Ionic.Zip 'https://www.nuget.org/packages/DotNetZip/
Public Class cZip
    Public Shared Sub ExtractZip(ByVal vPathZip As String, ByVal vPathDestino As String)
        ' The ".zip" check ignores case, and a failed check returns silently.
        If Not IO.File.Exists(vPathZip) Or Not vPathZip.ToLower.Contains(".zip") Then Exit Sub
        Using ZipToUnpack As ZipFile = ZipFile.Read(vPathZip)
            ' Files already in the destination are replaced.
            ZipToUnpack.ExtractAll(vPathDestino, ExtractExistingFileAction.OverwriteSilently)
        End Using
    End Sub

    Public Shared Sub AddFile(ByVal vPathZip As String, ByVal vPathFile As String, Optional vFolderInfo As String = "")
        ' An existing archive keeps its entries; an entry of the same name is replaced.
        Using Zipper2 As ZipFile = If(IO.File.Exists(vPathZip), ZipFile.Read(vPathZip), New ZipFile)
            Zipper2.UpdateFile(vPathFile, vFolderInfo)
            Zipper2.Save(vPathZip)
        End Using
    End Sub

    Public Shared Sub AddDirectory(ByVal vPathZip As String, ByVal vPathFolder As String, Optional vFolderInfo As String = "")
        Using Zipper2 As ZipFile = If(IO.File.Exists(vPathZip), ZipFile.Read(vPathZip), New ZipFile)
            Zipper2.UpdateDirectory(vPathFolder, vFolderInfo) ' Caminho do sub-diretório que estão os arquivos
            Zipper2.Save(vPathZip)
        End Using
    End Sub

End Class

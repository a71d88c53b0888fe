Imports System.IO
Imports Ionic.Zip 'https://www.nuget.org/packages/DotNetZip/
Public Class cZip
    Public Shared Sub ExtractZip(ByVal vPathZip As String, ByVal vPathDestino As String)
        Dim ZipToUnpack As New Ionic.Zip.ZipFile
        ' The ".zip" check is case-sensitive, and a failed check returns silently.
        If Not IO.File.Exists(vPathZip) Or Not vPathZip.Contains(".zip") Then Exit Sub
        ZipToUnpack = ZipFile.Read(vPathZip)
        ' By default, extraction throws when a target file already exists.
        ZipToUnpack.ExtractAll(vPathDestino)
        ZipToUnpack.Dispose()
    End Sub

    Public Shared Sub AddFile(ByVal vPathZip As String, ByVal vPathFile As String, Optional vFolderInfo As String = "")
        Dim Zipper2 As New Ionic.Zip.ZipFile
        Zipper2.AddFile(vPathFile, vFolderInfo)
        ' Each call writes a new single-entry archive over any existing file.
        Zipper2.Save(vPathZip)
    End Sub

    Public Shared Sub AddDirectory(ByVal vPathZip As String, ByVal vPathFolder As String, Optional vFolderInfo As String = "")
        Dim Zipper2 As New Ionic.Zip.ZipFile
        Zipper2.AddDirectory(vPathFolder, vFolderInfo) ' Caminho do sub-diretório que estão os arquivos
        Zipper2.Save(vPathZip)
    End Sub

End Class

' Provides file and folder helpers over System.IO and the Visual Basic runtime: writing and
' searching text lines, reading and writing text, bytes and Base64, listing, searching, creating
' and deleting files and folders. AddLogArqTXT is the logging path used elsewhere: it makes sure
' the Logs folder exists with MKDirSub, then appends a time-stamped line through GravaTXT. Several
' helpers catch errors and report them as False, "" or Nothing, while ReadLines, ReadBinario,
' ReadtoBase64, SearchAll and the directory modes of DirList let exceptions propagate, so callers
' must handle both styles.
Imports System.IO
Public Class cFile
    Public Shared Function GravaTXT(ByVal varArquivoTXT As String, ByVal varLinhaTXT As String, Optional varOutput As Boolean = False, Optional varCriarPasta As Boolean = False) As Boolean
        Dim vArquivotxt As String
        ' A path with no "\\", no ':' and no leading '/' is taken as relative to App_Path. Example:
        ' "Logs\a.txt" becomes App_Path & "\Logs\a.txt".
        If InStr(varArquivoTXT, "\\") = 0 And InStr(varArquivoTXT, ":") = 0 And Not varArquivoTXT.StartsWith("/") Then
            vArquivotxt = Funcoes.App_Path() & "\" & varArquivoTXT
        Else
            vArquivotxt = varArquivoTXT
        End If
        ' MKDirSub gets the full file path with varTrataPontos False, so a segment with a dot,
        ' such as "a.txt", is never made a folder. For "C:\Logs\a.txt", only C:\Logs\ is created.
        If varCriarPasta = True Then MKDirSub(vArquivotxt, False)
        ' With varOutput the file is deleted first, so the line replaces the old content instead
        ' of being appended.
        If varOutput = True And Exists(vArquivotxt) = True Then Apaga_Arquivo(vArquivotxt)
        Try
            ' Opens and closes the file for each line, also when the write fails, and adds CRLF.
            ' File.AppendText writes UTF-8 and creates the file if it is missing.
            Using vTexto As StreamWriter = File.AppendText(vArquivotxt)
                vTexto.Write(varLinhaTXT & vbCrLf)
                vTexto.Flush()
                vTexto.Close()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function Procura_LinhaTXT(ByVal vArquivoTXT As String, ByVal varSearch As String, Optional varPos As Integer = -1) As String
        If IO.File.Exists(vArquivoTXT) = False Then Return ""
        Dim v() As String = IO.File.ReadAllLines(vArquivoTXT)
        Dim vRet As String = ""
        Dim vI As Integer = -1
        For vX As Integer = 0 To v.Count - 1
            If v(vX).Contains(varSearch) = True Then
                vRet = v(vX)
                vI += 1
                If varPos = vI Then Exit For
            End If
        Next
        Return vRet
    End Function
    Public Shared Sub AddLogArqTXT(ByVal varLog As String, Optional varNomeArqLog As String = "")
        ' Creates the Logs folder under App_Path if it is missing.
        MKDirSub(Funcoes.App_Path() & "\Logs\")
        If varNomeArqLog <> "" Then varNomeArqLog = varNomeArqLog & "-"
        ' One file per day and per optional name. For example, a name of "Email" gives
        ' Logs\Log-Email-yyyyMMdd.TXT, and no name gives Logs\Log-yyyyMMdd.TXT.
        Dim vArquivoLogTXT As String = Funcoes.App_Path() & "\Logs\Log-" & varNomeArqLog & Format(Date.Now, "yyyyMMdd") & ".TXT"
        ' The line starts with Date.Now in the current culture's format. A failed write is
        ' ignored, because GravaTXT's False is not checked.
        cFile.GravaTXT(vArquivoLogTXT, Date.Now & " - " & varLog)
    End Sub

    ''' <summary>
    ''' Chooses whether DirList returns files or subfolders, and as bare names or as full paths.
    ''' </summary>
    Enum TipoRet
        FileName
        FileFullName
        Directory
        DirectoryFullName
    End Enum

    Public Shared Function ReadAll(ByVal varArquivoTXT As String, Optional varEncoding As System.Text.Encoding = Nothing) As String
        Dim vRet As String = Nothing
        Try
            ' Encoding.Default is used when none is given, unlike ReadLines, which uses UTF-8.
            If IsNothing(varEncoding) = True Then varEncoding = System.Text.Encoding.Default
            ' Any failure, including a missing file, leaves vRet as Nothing, so callers must check
            ' for Nothing before using the text.
            vRet = System.IO.File.ReadAllText(varArquivoTXT, varEncoding)
        Catch ex As Exception
        End Try
        Return vRet
    End Function

    Public Shared Function RenameFile(ByVal varArquivoO As String, ByVal varArquivoD As String) As Boolean
        Try
            Rename(varArquivoO, varArquivoD)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function FileInfo(ByVal varArquivo As String) As IO.FileInfo
        Return New System.IO.FileInfo(varArquivo)
    End Function

    Public Shared Function DirInfo(ByVal varPasta As String) As System.IO.DirectoryInfo
        Return New System.IO.DirectoryInfo(varPasta)
    End Function

    ''' <summary>
    ''' varArquivo is a GetFiles pattern such as "*.xml" and is ignored in the two directory modes.
    ''' A missing folder gives Nothing in the file modes, while the directory modes let
    ''' GetDirectories throw. Only the top level is listed.
    ''' </summary>
    Public Shared Function DirList(ByVal varPath As String, ByVal varArquivo As String, vTipoRet As TipoRet) As List(Of String)
        Dim vRet As New List(Of String)
        Dim vDirInfo As New System.IO.DirectoryInfo(varPath)
        If vTipoRet = TipoRet.Directory Or vTipoRet = TipoRet.DirectoryFullName Then
            Dim vDirectorys As System.IO.DirectoryInfo() = vDirInfo.GetDirectories()
            For Each vDiretorio As System.IO.DirectoryInfo In vDirectorys
                If vTipoRet = TipoRet.Directory Then vRet.Add(vDiretorio.Name)
                If vTipoRet = TipoRet.DirectoryFullName Then vRet.Add(vDiretorio.FullName)
            Next
        Else
            If System.IO.Directory.Exists(varPath) = False Then Return Nothing
            Dim vFileInfo As System.IO.FileInfo() = vDirInfo.GetFiles(varArquivo)
            For Each vFile As System.IO.FileInfo In vFileInfo
                If vTipoRet = TipoRet.FileName Then vRet.Add(vFile.Name)
                If vTipoRet = TipoRet.FileFullName Then vRet.Add(vFile.FullName)
            Next
        End If
        Return vRet
    End Function
    Public Shared Function ReadLines(ByVal varArquivoTXT As String, Optional varEncoding As System.Text.Encoding = Nothing) As List(Of String)
        Dim vRet As New List(Of String)
        ' Without an encoding the file is read as UTF-8.
        If IsNothing(varEncoding) = True Then varEncoding = System.Text.Encoding.UTF8
        ' File.ReadLines reads lazily, but the loop copies every line, so the file is closed
        ' before the list is returned.
        For Each vLinha As String In System.IO.File.ReadLines(varArquivoTXT, varEncoding)
            vRet.Add(vLinha)
        Next
        Return vRet
    End Function

    Public Shared Function ReadBinario(ByVal varPath As String) As Byte()
        Return System.IO.File.ReadAllBytes(varPath)
    End Function

    Public Shared Function ReadtoBase64(ByVal varPath As String) As String
        Return Convert.ToBase64String(System.IO.File.ReadAllBytes(varPath))
    End Function

    Public Shared Function SaveBinariofromBase64(ByVal varPath As String, ByVal varDadosB64 As String) As Boolean
        ' FromBase64String throws on invalid Base64 before the write, so bad input raises an
        ' exception instead of returning False.
        Dim vDadosB() As Byte = Convert.FromBase64String(varDadosB64)
        Return SaveBinario(varPath, vDadosB)

    End Function

    Public Shared Function SaveText(ByVal varPath As String, ByVal varDados As String) As Boolean
        Try
            ' Overwrites any existing file.
            System.IO.File.WriteAllText(varPath, varDados)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function SaveBinario(ByVal varPath As String, ByVal varDados As Byte()) As Boolean
        Try
            System.IO.File.WriteAllBytes(varPath, varDados)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the last path segment after turning '/' into '\'. For example, "C:\dir\sub\file.txt"
    ''' gives "file.txt", and "C:\dir\sub\" loses its trailing '\' first and gives "sub".
    ''' </summary>
    Public Shared Function NomeArquivo(ByVal varPath As String) As String
        If Right(varPath, 1) = "\" Then varPath = cFormat.Left(varPath, varPath.Length - 1)
        varPath = varPath.Replace("/", "\")
        varPath = varPath.Replace("\\", "\")
        Do While InStr(varPath, "\") <> 0
            varPath = Mid(varPath, InStr(varPath, "\") + 1, varPath.Length)
        Loop
        Return varPath
    End Function

    Public Shared Function Exists(ByVal varArquivo As String) As Boolean
        Return System.IO.File.Exists(varArquivo)
    End Function

    Public Shared Function MKDirSub(ByVal varPathCriar As String, Optional ByVal varTrataPontos As Boolean = False) As Boolean
        Dim vPathCriar As String
        ' An existing folder returns True at once, without any checks.
        If System.IO.Directory.Exists(varPathCriar) = True Then Return True
        ' The trailing '\' ends the last segment, so the loop below reaches a prefix equal to the
        ' whole path and stops.
        If Right(varPathCriar, 1) <> "\" Then varPathCriar = varPathCriar & "\"
        ' Only drive-letter paths are normalized, so the leading "\\" of a UNC path is kept. For
        ' example, "C:/a//b" becomes "C:\a\b\".
        If Mid(varPathCriar, 2, 1) = ":" Then
            varPathCriar = varPathCriar.Replace("/", "\")
            varPathCriar = varPathCriar.Replace("\\", "\")
        End If
        vPathCriar = ""
        Do While vPathCriar <> varPathCriar
            ' Each pass extends the prefix to the next '\'. "C:\a\b\" gives "C:\", then "C:\a\",
            ' then "C:\a\b\".
            vPathCriar = Mid(varPathCriar, 1, InStr(Len(vPathCriar) + 1, varPathCriar, "\"))

            Dim vTESTA As String
            ' For paths without ':', prefixes holding only the first segment, such as "\\srv\",
            ' are skipped and never created.
            If InStr(vPathCriar, ":") = 0 Then
                vTESTA = vPathCriar.Replace("\\", "")
                If InStr(vTESTA, "\") Then
                    vTESTA = Mid(vTESTA, InStr(vTESTA, "\") + 1, 999)
                    If vTESTA = "" Then Continue Do
                Else
                    Continue Do
                End If
            End If

            If System.IO.Directory.Exists(vPathCriar) = False Then
                If vPathCriar.Replace("\", "") = "" Then Continue Do
                Try
                    ' The dot test covers the whole prefix, so once an earlier folder has a dot,
                    ' deeper folders are skipped too. For example, in "C:\v1.2\x\" neither folder
                    ' is created unless varTrataPontos is True.
                    If InStr(vPathCriar, ".") = 0 Or varTrataPontos = True Then
                        MkDir(vPathCriar)
                    End If
                Catch ex As Exception
                    ' Folders created before the failure remain.
                    Return False
                End Try
            End If
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Deletes the contents first, ignoring errors item by item. If a locked file remains, the
    ''' final non-recursive Directory.Delete also fails quietly, and the folder stays.
    ''' </summary>
    Public Shared Sub Apaga_Pasta(ByVal varPath As String, Optional varApagaDiretorio As Boolean = False)
        If System.IO.Directory.Exists(varPath) = False Then Exit Sub
        Dim vDirInfo As New System.IO.DirectoryInfo(varPath)
        For Each varfile As System.IO.FileInfo In vDirInfo.GetFiles()
            Try : varfile.Delete() : Catch ex As Exception : End Try
        Next varfile
        For Each vDiretorio As System.IO.DirectoryInfo In vDirInfo.GetDirectories()
            Try : vDiretorio.Delete(True) : Catch ex As Exception : End Try
        Next vDiretorio
        If varApagaDiretorio = True Then
            Try : System.IO.Directory.Delete(varPath) : Catch ex As Exception : End Try
        End If
    End Sub

    Public Shared Function Apaga_Arquivo(ByVal varPath As String) As Boolean
        Try
            ' Kill accepts wildcards, so a pattern such as "*.tmp" deletes every matching file.
            Kill(varPath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only top-level files whose LastWriteTime is strictly before varData are deleted. The
    ''' returned count includes only deletions that succeeded, and a missing folder makes GetFiles
    ''' throw.
    ''' </summary>
    Public Shared Function Apaga_ArquivosAntigos(ByVal varPathDir As String, ByVal varData As Date) As Long
        Dim vQtd As Long = 0
        Dim vDirInfo As New System.IO.DirectoryInfo(varPathDir)
        For Each varfile As System.IO.FileInfo In vDirInfo.GetFiles()
            If varfile.LastWriteTime < varData Then
                Try
                    varfile.Delete()
                    vQtd += 1
                Catch ex As Exception
                End Try
            End If
        Next varfile
        Return vQtd
    End Function

    Public Shared Function SearchAll(ByVal varArquivo As String, ByVal varPath As String) As List(Of String)
        Dim vRet As New List(Of String)
        Dim vDirInfo As New System.IO.DirectoryInfo(varPath)
        ' Searches the folder and all its subfolders, returning full paths.
        For Each varfile As System.IO.FileInfo In vDirInfo.GetFiles(varArquivo, IO.SearchOption.AllDirectories)
            vRet.Add(varfile.FullName)
        Next varfile
        Return vRet
    End Function


    ''' <summary>
    ''' varArquivo can hold several patterns separated by '|', searched in order. vPosition is a
    ''' zero-based index over the combined results. For "*.xml|*.pdf" with two XML files, position 2
    ''' gives the first PDF. A file matching two patterns is counted twice, and "" means there are
    ''' not enough matches or the folder is missing.
    ''' </summary>
    Public Shared Function Search(ByVal varArquivo As String, ByVal varPath As String, Optional vPosition As Integer = 0) As String
        Dim vRet As String = ""
        If System.IO.Directory.Exists(varPath) = False Then Return ""
        Dim vDirInfo As New System.IO.DirectoryInfo(varPath)
        Dim vArquivos() As String = varArquivo.Split("|")
        Dim vI As Integer = 0
        For vA As Integer = 0 To vArquivos.Count - 1
            For Each varfile As System.IO.FileInfo In vDirInfo.GetFiles(vArquivos(vA), IO.SearchOption.AllDirectories)
                vRet = varfile.FullName
                If vI = vPosition Then Return vRet
                vI += 1
            Next varfile
        Next
        Return ""
    End Function


End Class

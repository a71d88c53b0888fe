Imports System.IO

Module mSistema

    ''' <summary>
    ''' Asks the version web service for the build registered under vgVersaoNome. When that build
    ''' differs from vgVersaoBuild and is not the "Err" reply, it runs the executable update. Any
    ''' exception ends the check quietly, so startup continues with the current build.
    ''' </summary>
    Public Sub Verifica_Atualizacoes(Optional ByRef vlblStatus As Label = Nothing)

        Try
            Dim Webserver As New pWSVersao.WSVersaoSoapClient
            Dim varVersaoBD As String = Webserver.VersaoExe(vgVersaoNome)
            Webserver.Close()

            ' Both conditions must hold: a reply equal to the running build, or the "Err" reply,
            ' skips the update.
            If varVersaoBD <> vgVersaoBuild And varVersaoBD <> "Err" Then
                Atualiza_Versao_EXE(vlblStatus)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fetches helpers that are missing at startup: unrar.dll beside the application, which
    ''' RAR_Descompacta needs for extraction, and the mysqldump tool in its fixed auxiliary folder.
    ''' </summary>
    Public Sub Autoexec(ByRef vlblStatus As Label)

        If Not File.Exists(App_Path() & "/unrar.dll") Then
            Dim varURLBase_au As String = "https://www.updates-server.example/Downs/DLLs/unrar.dll"
            With New cDown
                .Web_Down(varURLBase_au, App_Path() & "/unrar.dll", Nothing)
            End With
        End If

        If Not File.Exists("C:\VeltaTia\P.Auxiliares\mysqldump.exe") Then
            Baixa_Dump(vlblStatus)
        End If

    End Sub

    ''' <summary>
    ''' Downloads vgVersaoNome &amp; ".rar" (a name of App gives App.rar) into the Atualizacoes
    ''' subfolder and passes it to DownloadCompleto, which swaps and relaunches the executable. If
    ''' Web_Down reports failure, only a message is shown.
    ''' </summary>
    Private Sub Atualiza_Versao_EXE(Optional ByRef vlblStatus As Label = Nothing)
        Dim varArquivoRAR As String = vgVersaoNome & ".rar" '-----> seta o nome do arquivo que sera feito o download
        Dim varURL As String = "https://www.updates-server.example/Downs/Executaveis/" & varArquivoRAR ' -----> Endereco do arquivo a ser baixado
        Dim varArquivoDestino As String = App_Path() & "\Atualizacoes\" & varArquivoRAR ' -----> Arquivo que sera criado depois do download
        cFile.MKDirSub(App_Path() & "\Atualizacoes", False)

        ' Removes an earlier archive of the same name so the download starts fresh; if no file
        ' exists, Kill raises an error, which is ignored.
        Try
            Kill(varArquivoDestino)
        Catch ex As Exception
        End Try

        ' unrar.dll must be present before DownloadCompleto extracts the archive.
        If Not File.Exists(App_Path() & "/unrar.dll") Then
            Dim varURLBase_au As String = "https://www.updates-server.example/Downs/DLLs/unrar.dll"
            With New cDown
                .Web_Down(varURLBase_au, App_Path() & "/unrar.dll", Nothing)
            End With
        End If

        Dim varObj As New cDown
        If varObj.Web_Down(varURL, varArquivoDestino, vlblStatus) Then
            DownloadCompleto(varArquivoRAR)
        Else
            MsgBox("Não foi possível atualizar o sistema.", vbInformation, "Aviso")
        End If
    End Sub

    ''' <summary>
    ''' Extracts only when Web_Down reports success. The target folder is the same path Autoexec
    ''' checks, so the tool is not fetched again on the next start.
    ''' </summary>
    Private Sub Baixa_Dump(Optional ByRef vlblStatus As Label = Nothing)
        Dim varArquivoRAR As String = "mysqldump.rar" '-----> seta o nome do arquivo que sera feito o download
        Dim varURL As String = "https://www.updates-server.example/Downs/App/" & varArquivoRAR ' -----> Endereco do arquivo a ser baixado
        Dim varArquivoDestino As String = App_Path() & "\Atualizacoes\" & varArquivoRAR ' -----> Arquivo que sera criado depois do download

        Dim varObj As New cDown
        If varObj.Web_Down(varURL, varArquivoDestino, vlblStatus) Then
            RAR_Descompacta(varArquivoDestino, "C:\VeltaTia\P.Auxiliares\")
        End If
    End Sub

    ''' <summary>
    ''' Derives the executable name by replacing ".rar" with ".exe" (App.rar becomes App.exe) and
    ''' extracts into Atualizacoes. It then moves the current copy aside, copies the new executable
    ''' and its .config into the application folder, starts it and ends this process.
    ''' </summary>
    Private Sub DownloadCompleto(ByVal varArquivoRAR As String)
        Dim varCaminhoRAR As String = App_Path() & "\Atualizacoes\" & varArquivoRAR
        Dim varArquivoExecutavel As String = varArquivoRAR.Replace(".rar", ".exe")
        If varArquivoRAR = "rar" Then varArquivoExecutavel = "exe"
        ' Removing any stale extracted executable first means the copy below can only pick up a
        ' file produced by this extraction.
        If File.Exists(App_Path() & "\Atualizacoes\" & varArquivoExecutavel) Then Kill(App_Path() & "\Atualizacoes\" & varArquivoExecutavel)

        RAR_Descompacta(varCaminhoRAR, App_Path() & "\Atualizacoes\")

        On Error Resume Next
        ' Deletes backups left by earlier updates; errors, such as there being no match, are
        ' ignored.
        Kill(App_Path() & "\*.old")
        On Error GoTo 0
        ' The current executable is moved aside before the copy. Its dots become dashes and the
        ' yyyyMMdd day is appended, so App.exe becomes App-exe followed by the eight-digit date
        ' and .old.
        If File.Exists(App_Path() & "\" & varArquivoExecutavel) Then My.Computer.FileSystem.RenameFile(App_Path() & "\" & varArquivoExecutavel, varArquivoExecutavel.Replace(".", "-") & Format(Now, "yyyyMMdd") & ".old")

        My.Computer.FileSystem.CopyFile(App_Path() & "\Atualizacoes\" & varArquivoExecutavel, App_Path() & "\" & varArquivoExecutavel, True)

        ' The .config copy and the deletion of the extracted executable may fail, for example when
        ' the archive had no .config, without stopping the relaunch.
        On Error Resume Next
        My.Computer.FileSystem.CopyFile(App_Path() & "\Atualizacoes\" & varArquivoExecutavel & ".config", App_Path() & "\" & varArquivoExecutavel & ".config", True)
        Kill(App_Path() & "\Atualizacoes\" & varArquivoExecutavel)
        On Error GoTo 0

        ' Relaunches only if the new executable is in place. End follows Application.Exit to stop
        ' this process at once, leaving the new copy running.
        If File.Exists(App_Path() & "\" & varArquivoExecutavel) Then
            Process.Start(IO.Path.Combine(App_Path(), varArquivoExecutavel))
            Application.Exit()
            End
        End If
    End Sub

    ''' <summary>
    ''' Reads the app-files version from the web API, passing 10000 to SendRequestGET. The JSON
    ''' string reply must match the whole of Info.ini: a reply of 2.5 matches only the text "Versão:
    ''' 2.5". A Nothing reply or "Error" stops the check.
    ''' </summary>
    Public Sub Verifica_Versao_ArquivosApp(Optional ByRef vlblStatus As Label = Nothing)
        Dim varobjConsomeWS As New cConsomeWSAPI
        varobjConsomeWS.URLWSDL = "http://wsi.updates-server.example/api/versao/GetValue?Sistema=" & vgVersaoNome & "&Tipo=app"
        Dim varResultWebserver As String = varobjConsomeWS.SendRequestGET(10000)

        If IsNothing(varResultWebserver) Then Exit Sub
        Dim varVersao As String = Newtonsoft.Json.JsonConvert.DeserializeObject(Of String)(varResultWebserver)
        If IsNothing(varVersao) OrElse varVersao = "Error" Then Exit Sub

        Dim varInfoLocal As String = cFile.ReadAll(App_Path() & "\Info.ini", System.Text.Encoding.UTF8)
        ' A Nothing result from reading Info.ini also triggers the update.
        If IsNothing(varInfoLocal) OrElse "Versão: " & varVersao <> varInfoLocal Then
            Atualiza_Versao_ArquivosApp(vlblStatus)
        End If
    End Sub

    ''' <summary>
    ''' Downloads the fixed application-files archive into Atualizacoes. DownloadCompletoApp
    ''' extracts it and copies its tree over the application folder, and then Apaga_Pasta is called
    ''' on Atualizacoes.
    ''' </summary>
    Public Sub Atualiza_Versao_ArquivosApp(Optional ByRef vlblStatus As Label = Nothing)
        '-----NOME DO ARQUIVO RAR
        Dim varArquivoRAR As String = "Raldevel2-PI.rar" '-----> seta o nome do arquivo que sera feito o download
        Dim varURL As String = "https://www.updates-server.example/Downs/App/" & varArquivoRAR ' -----> Endereco do arquivo a ser baixado
        Dim varArquivoDestino As String = App_Path() & "\Atualizacoes\" & varArquivoRAR ' -----> Arquivo que sera criado depois do download

        cFile.MKDirSub(App_Path() & "\Atualizacoes", False)
        cFile.Apaga_Pasta(App_Path() & "\Atualizacoes", False)

        If Not File.Exists(App_Path() & "/unrar.dll") Then
            Dim varURLBase_au As String = "https://www.updates-server.example/Downs/DLLs/unrar.dll"
            With New cDown
                .Web_Down(varURLBase_au, Funcoes.App_Path() & "/unrar.dll", Nothing)
            End With
        End If
        Dim varObj As New cDown
        If varObj.Web_Down(varURL, varArquivoDestino, vlblStatus) Then
            DownloadCompletoApp(varArquivoRAR)
            Limpa_Pasta_App(App_Path())
            cFile.Apaga_Pasta(App_Path() & "\Atualizacoes", False)
        Else
            MsgBox("Não foi possível atualizar a pasta sistema.", vbInformation, "Aviso")
        End If
    End Sub

    ''' <summary>
    ''' The archive is deleted after extraction so that Copia_Arquivos does not copy it into the
    ''' application folder.
    ''' </summary>
    Private Sub DownloadCompletoApp(ByVal varArquivoRAR As String)
        Dim varCaminhoRAR As String = App_Path() & "\Atualizacoes\" & varArquivoRAR

        RAR_Descompacta(varCaminhoRAR, App_Path() & "\Atualizacoes\")
        Try
            Kill(varCaminhoRAR)
        Catch ex As Exception
        End Try

        Copia_Arquivos(App_Path() & "\Atualizacoes")
    End Sub

    Private Sub Limpa_Pasta_App(ByVal varPasta As String)

    End Sub

    ''' <summary>
    ''' Mirrors the tree recursively, taking each target by removing "\Atualizacoes" from the source
    ''' path: App\Atualizacoes\img\a.png goes to App\img\a.png. Target folders are created before
    ''' descending, so file copies have somewhere to land.
    ''' </summary>
    Private Sub Copia_Arquivos(ByVal varPasta As String)
        Dim varDir As New DirectoryInfo(varPasta)
        For Each varSubDir As DirectoryInfo In varDir.GetDirectories
            cFile.MKDirSub(varSubDir.FullName.Replace("\Atualizacoes", ""), False)
            Copia_Arquivos(varSubDir.FullName)
        Next
        For Each varFile As FileInfo In varDir.GetFiles()
            Try
                My.Computer.FileSystem.CopyFile(varFile.FullName, varFile.FullName.Replace("\Atualizacoes", ""), True)
            Catch ex As Exception
                ' Stops the update, which keeps its folder, and tells the caller which file failed.
                Throw New IOException("Não foi possível atualizar " & varFile.FullName.Replace("\Atualizacoes", "") & " : " & ex.Message, ex)
            End Try
        Next

    End Sub

End Module

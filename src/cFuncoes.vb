''' <summary>
''' Shared helpers: waits, month bounds, random keys, the INI credential encoding and RAR unpacking.
''' </summary>
Public Class cFuncoes
    Friend Shared vRandom As New Random()
    Private Const CriptoChave As String = "Veltatia Sync"

    ''' <summary>Waits varMilisec milliseconds, pumping the message loop when varDoEvents is True.</summary>
    Public Shared Sub TempoMilisec(ByVal varMilisec As Integer, ByVal varDoEvents As Boolean)
        If varDoEvents = False Then
            Threading.Thread.Sleep(varMilisec)
            Exit Sub
        End If
        Dim vFim As Date = Date.Now.AddMilliseconds(varMilisec)
        Do While Date.Now < vFim
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Public Shared Function Data_MesIni(ByVal varData As Date) As Date
        Return New Date(varData.Year, varData.Month, 1)
    End Function

    Public Shared Function Data_MesFim(ByVal varData As Date) As Date
        Return New Date(varData.Year, varData.Month, Date.DaysInMonth(varData.Year, varData.Month))
    End Function

    ''' <summary>
    ''' A 22-character key: the time to the millisecond (15 digits) and 7 random characters.
    ''' </summary>
    Public Shared Function GeraBigKey() As String
        Return Format(Date.Now, "yyMMddHHmmssfff") & GeraBigKeyString(7, True)
    End Function

    ''' <summary>varQtd random characters: upper-case letters, and digits too when varNumeros is True.</summary>
    Public Shared Function GeraBigKeyString(ByVal varQtd As Integer, ByVal varNumeros As Boolean) As String
        Dim vLetras As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        If varNumeros = True Then vLetras &= "0123456789"
        Dim vRet As New Text.StringBuilder()
        For I = 1 To varQtd
            vRet.Append(vLetras(vRandom.Next(vLetras.Length)))
        Next
        Return vRet.ToString()
    End Function

    ''' <summary>Encodes the INI credentials: UTF-8 bytes mixed with a fixed key, in Base64.</summary>
    Public Shared Function Cripto(ByVal varTexto As String) As String
        Return Convert.ToBase64String(MisturaChave(Text.Encoding.UTF8.GetBytes(varTexto)))
    End Function

    ''' <summary>Reverses Cripto; text that is not its output gives "".</summary>
    Public Shared Function DesCripto(ByVal varTexto As String) As String
        Try
            Return Text.Encoding.UTF8.GetString(MisturaChave(Convert.FromBase64String(varTexto)))
        Catch ex As FormatException
            Return ""
        End Try
    End Function

    Private Shared Function MisturaChave(ByVal varDados As Byte()) As Byte()
        For I = 0 To varDados.Length - 1
            varDados(I) = varDados(I) Xor AscW(CriptoChave(I Mod CriptoChave.Length))
        Next
        Return varDados
    End Function

    ''' <summary>
    ''' Unpacks every entry of the RAR file into varPasta, made when missing, overwriting what is
    ''' there. Returns False instead of raising when the file is missing or can't be read.
    ''' </summary>
    Public Shared Function RAR_Descompacta(ByVal varArquivo As String, ByVal varPasta As String) As Boolean
        Try
            IO.Directory.CreateDirectory(varPasta)
            Using vRar = SharpCompress.Archives.Rar.RarArchive.Open(varArquivo)
                For Each vEntrada In vRar.Entries
                    If vEntrada.IsDirectory Then Continue For
                    SharpCompress.Archives.IArchiveEntryExtensions.WriteToDirectory(vEntrada, varPasta,
                        New SharpCompress.Common.ExtractionOptions With {.ExtractFullPath = True, .Overwrite = True})
                Next
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

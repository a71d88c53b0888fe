' Shared helpers that clean up and format text typed by users: dates, money, codes, phone and
' postal numbers, identity numbers, time spans and Base64. Many routines first reduce their input
' to digits with Somente_Numero and then rebuild it from fixed Mid slices, so that function is the
' common first step. The private check-digit routines (Confere_CPF, Confere_CNPJ, DVCIUruguai,
' DVEAN13) are reached through the public Format_ and Confere_ wrappers. Those wrappers validate
' first, then return either punctuated text or bare digits. No state is shared and every public
' member is Shared, so calls can be made in any order without an instance.
Imports System.Text

Public Class cFormat

    ''' <summary>
    ''' Wraps Strings.Left. Because the class declares its own Left and Right, unqualified
    ''' Left/Right calls elsewhere in this class (NCM, Converte1Maiuscula, Confere_CIUruguai,
    ''' Format_Telefone) resolve here. A length beyond the text returns the whole text.
    ''' </summary>
    Public Shared Function Left(varTexto As String, varComp As Integer) As String
        Return Strings.Left(varTexto, varComp)
    End Function

    Public Shared Function Right(varTexto As String, varComp As Integer) As String
        Return Strings.Right(varTexto, varComp)
    End Function

    ''' <summary>
    ''' Gives the ratio as a percentage with one decimal, formatted with the current culture, e.g.
    ''' 25 of 200 gives 12.5. The value comes back as an Object holding the formatted string.
    ''' </summary>
    Public Shared Function Percentual(varValorAtual As Double, varValorTotal As Double) As Object
        Percentual = Format((varValorAtual / varValorTotal) * 100, "0.0")
    End Function

    ''' <summary>
    ''' Turns a checkbox state into 1 or 0 so it can be stored or compared as a number.
    ''' </summary>
    Public Shared Function chkTo01(ByRef varChk As CheckBox) As Integer

        If varChk.Checked Then
            Return 1
        Else
            Return 0
        End If

    End Function


    ''' <summary>
    ''' -1 is a marker meaning "use the default of two decimals", so callers can still pass 0
    ''' explicitly. Input that is not numeric returns vReturn untouched.
    ''' </summary>
    Public Shared Function Moeda(varValor As String, Optional vReturn As String = "", Optional varDigitos As Integer = -1) As String

        If varDigitos = -1 Then
            varDigitos = 2
        End If

        If Not IsNumeric(varValor) Then Return vReturn

        ' FormatCurrency adds the current culture's symbol and grouping, e.g. "1234.5" becomes "R$
        ' 1.234,50" under a culture that uses a comma for decimals.
        Moeda = FormatCurrency(varValor, varDigitos, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

        ' The order matters: removing "R$ " first also takes the space after the symbol, and the
        ' later passes catch a symbol with no space or a bare "$". Only the grouped number is
        ' left, e.g. "1.234,50".
        Moeda = Moeda.Replace("R$ ", "")
        Moeda = Moeda.Replace("R$", "")
        Moeda = Moeda.Replace("$", "")
    End Function

    ''' <summary>
    ''' Assumes Moeda produced "." for grouping and "," for decimals: dots are dropped, then the
    ''' comma becomes a dot, so "1.234,50" gives "1234.50". The same replacements also apply to
    ''' vReturn when the input is not numeric.
    ''' </summary>
    Public Shared Function MoedaMySQL(varValor As String, Optional vReturn As String = "") As String
        Return Moeda(varValor, vReturn).Replace(".", "").Replace(",", ".")
    End Function

    ' retorna formato para data
    Public Shared Function Data(vDataTXT As String) As String

        ' Blank or whitespace-only input gives an empty string rather than "erro".
        If Trim(vDataTXT) = "" Then Return ""

        ' Text the current culture can already parse as a date is simply reformatted.
        If IsDate(vDataTXT) Then  ' para caso da gravação padrão .net
            Return Format(CDate(vDataTXT), "dd/MM/yyyy")
        End If

        ' Otherwise only the digits are kept and read as ddMMyyyy, e.g. "25-12-2023 " gives
        ' "25122023" and then "25/12/2023".
        vDataTXT = Somente_Numero(vDataTXT, "")
        vDataTXT = Mid(vDataTXT, 1, 2) + "/" + Mid(vDataTXT, 3, 2) + "/" + Mid(vDataTXT, 5, 4)

        If IsDate(vDataTXT) Then  ' para caso da gravação padrão .net
            Return Format(CDate(vDataTXT), "dd/MM/yyyy")
        End If

        If IsDate(Format(vDataTXT, "##/##/##")) Then
            Return Format(Format(vDataTXT, "##/##/##"), "dd/mm/yyyy")
        End If

        If IsDate(Format(vDataTXT, "##/##/####")) Then
            Return Format(Format(vDataTXT, "##/##/####"), "dd/mm/yyyy")
        End If

        ' Callers detect failure by this literal result, not by an exception.
        Return "erro"

    End Function

    ''' <summary>
    ''' Returns the month name with its first letter capitalised, cut to vDigitosM characters, plus
    ''' "/yyyy". For example, "15/03/2024" with 3 gives "Mar/2024" under an English culture; the
    ''' month name follows the current culture.
    ''' </summary>
    Public Shared Function DataMmYYYY(vDataTXT As String, vDigitosM As Integer) As String

        Dim varData As Date

        If Trim(vDataTXT) = "" Then Return ""

        ' 1 January 1500 marks "nothing parsed". It is tested later by comparing the yyyyMMdd
        ' text, so a real input of that date also ends in "erro".
        varData = CDate("01/01/1500")

        If IsDate(vDataTXT) Then  ' para caso da gravação padrão .net
            varData = CDate(vDataTXT)
        Else

            ' Same digit-only fallback as Data: the first eight digits are read as ddMMyyyy.
            vDataTXT = Somente_Numero(vDataTXT, "")
            vDataTXT = Mid(vDataTXT, 1, 2) + "/" + Mid(vDataTXT, 3, 2) + "/" + Mid(vDataTXT, 5, 4)

            If IsDate(vDataTXT) Then  ' para caso da gravação padrão .net
                varData = CDate(vDataTXT)
            Else
                If IsDate(Format(vDataTXT, "##/##/##")) Then
                    varData = CDate(Format(vDataTXT, "##/##/##"))
                Else
                    If IsDate(Format(vDataTXT, "##/##/####")) Then
                        varData = CDate(Format(vDataTXT, "##/##/####"))
                    End If
                End If

            End If

        End If

        ' Any date that changed the marker reaches here. Mid with vDigitosM larger than the month
        ' name returns the whole name.
        If Format(varData, "yyyyMMdd") <> "15000101" Then
            Return Mid(Converte1Maiuscula(Format(varData, "MMMM")), 1, vDigitosM) + Format(varData, "/yyyy")
        End If

        Return "erro"

    End Function

    ' retorna formato para data
    Public Shared Function DataHora(vDataTXT As String) As String

        ' Blank input gives an empty string.
        If Trim(vDataTXT) = "" Then Return ""

        ' Keeps the parsed time part; a date without a time formats as 00:00:00.
        If IsDate(vDataTXT) Then  ' para caso da gravação padrão .net
            Return Format(CDate(vDataTXT), "dd/MM/yyyy HH:mm:ss")
        End If

        ' The digit-only fallback has no time part, so "25122023" gives "25/12/2023 00:00:00".
        vDataTXT = Somente_Numero(vDataTXT, "")
        vDataTXT = Mid(vDataTXT, 1, 2) + "/" + Mid(vDataTXT, 3, 2) + "/" + Mid(vDataTXT, 5, 4)

        If IsDate(vDataTXT) Then  ' para caso da gravação padrão .net
            Return Format(CDate(vDataTXT), "dd/MM/yyyy HH:mm:ss")
        End If

        If IsDate(Format(vDataTXT, "##/##/##")) Then
            Return Format(Format(vDataTXT, "##/##/##"), "dd/mm/yyyy HH:mm:ss")
        End If

        If IsDate(Format(vDataTXT, "##/##/####")) Then
            Return Format(Format(vDataTXT, "##/##/####"), "dd/mm/yyyy HH:mm:ss")
        End If

        ' "erro" means no attempt parsed.
        Return "erro"

    End Function

    ' retorna formato padrao para MySql
    Public Shared Function DataMySQL(vData As DateTime) As String
        ' The fixed pattern gives year-month-day with dashes, e.g. "2024-03-15", whatever the
        ' culture's date order.
        Return Format(vData, "yyyy-MM-dd")
    End Function
    Public Shared Function DataHoraMySQL(vData As DateTime) As String
        ' HH is the 24-hour clock, e.g. 15:04:05, so afternoon times are not confused with morning
        ' ones.
        Return Format(vData, "yyyy-MM-dd HH:mm:ss")
    End Function


    Public Shared Function NCM(varTXT As String) As String

        ' Only text with exactly eight digits is reshaped; anything else comes back exactly as
        ' given, punctuation included. For example, "8471-3012" gives "8471.30.12".
        If Len(Somente_Numero(varTXT, "")) <> 8 Then Return varTXT

        varTXT = Right("00000000" + Somente_Numero(varTXT, ""), 8)

        Return Mid(varTXT, 1, 4) + "." + Mid(varTXT, 5, 2) + "." + Mid(varTXT, 7, 2)

    End Function


    Public Shared Function Somente_Letras(vPalavra As String, Optional vReturn As String = "") As String
        ' Extrai somente alfabeticos

        vPalavra = vPalavra.ToUpper

        ' vReturn is used as a prefix that the kept letters are appended to, not as a fallback.
        Somente_Letras = vReturn

        For i = 1 To Len(vPalavra)
            Dim vLetra As String
            vLetra = Mid(vPalavra, i, 1)
            ' Uppercasing first means only A to Z (codes 65 to 90) survive. Accented letters,
            ' spaces and digits are dropped, e.g. "São Paulo 1" gives "SOPAULO".
            If Asc(vLetra) > 64 And Asc(vLetra) < 91 Then
                Somente_Letras = Somente_Letras + vLetra
            End If
        Next

    End Function


    Public Shared Function Somente_Numero(vNumero As String, Optional vReturn As String = "") As String

        ' As in Somente_Letras, vReturn is a prefix: input without digits, including Nothing or
        ' "", returns just vReturn.
        Somente_Numero = vReturn

        For i = 1 To Len(vNumero)
            Dim vLetra As String
            vLetra = Mid(vNumero, i, 1)
            ' Keeps only characters 0 to 9 (codes 48 to 57), e.g. "12-3a" gives "123".
            If Asc(vLetra) > 47 And Asc(vLetra) < 58 Then
                Somente_Numero = Somente_Numero + vLetra
            End If
        Next i

    End Function

    Public Shared Function Converte1Maiuscula(varTexto As String) As String

        Dim varPalavra As String
        Dim varAux As String = ""
        Dim varComp As Integer
        Dim varPos As Integer

        varComp = 1
        ' The text is lowercased and a trailing space is added so the last word also ends in a
        ' space and is found by InStr.
        varTexto = LCase(varTexto) + " "

        ' InStr returns 0 once no space is left after varComp, which ends the loop. Each pass
        ' takes the word between varComp and the next space.
        While InStr(varComp, varTexto, " ")

            varPos = InStr(varComp, varTexto, " ")
            varPalavra = Mid(varTexto, varComp, varPos - varComp)
            varComp = varPos + 1

            ' The listed short linking words stay lowercase; every other word gets an uppercase
            ' first letter, e.g. "JOSÉ DA SILVA" gives "José da Silva".
            If varPalavra <> "de" And
               varPalavra <> "da" And
               varPalavra <> "do" And
               varPalavra <> "das" And
               varPalavra <> "dos" And
               varPalavra <> "a" And
               varPalavra <> "e" _
            Then

                varPalavra = UCase(Left(varPalavra, 1)) & LCase(Mid(varPalavra, 2))

            End If

            ' Words are rejoined with one leading space each, which the final Trim removes. Runs
            ' of spaces yield empty words, so extra spaces are kept.
            varAux = varAux & " " & varPalavra

        End While

        Return Trim(varAux)

    End Function

    ' Retorna 3 digitos para codigos
    Public Shared Function Digito3(varTXT As String) As String

        ' Numeric text is left-padded to three digits, e.g. "7" gives "007". Longer numbers such
        ' as "1234" are not cut. Non-numeric text is returned unchanged.
        If IsNumeric(varTXT) Then
            Digito3 = Format(varTXT * 1, "000")
        Else
            Digito3 = varTXT
        End If

    End Function

    Public Shared Function Digito6(varTXT As String) As String

        If IsNumeric(varTXT) Then
            ' Same padding as Digito3 but to six digits, e.g. "42" gives "000042".
            Digito6 = Format(varTXT * 1, "000000")
        Else
            Digito6 = varTXT
        End If

    End Function


    ' Retorna Grupo e SubGrupo formatados
    ' varTXT ideal 001.003.003
    Public Shared Function SubGrupo(varTXT As String) As String

        Dim ret As String = ""

        varTXT = UCase(varTXT)
        ' Commas, dashes and slashes are all made into dots, so "1-3/3" is treated like "1.3.3".
        varTXT = Replace(varTXT, ",", ".")
        varTXT = Replace(varTXT, "-", ".")
        varTXT = Replace(varTXT, "/", ".")

        If InStr(varTXT, ".") <> 0 Then

            ' Each pass consumes one dot-terminated segment. The first segment is padded to three
            ' digits and the later ones to two, so "1.3.3" gives "001.03.03".
            While InStr(varTXT, ".") <> 0 And Len(varTXT) > 1

                If ret = "" Then

                    ' A non-numeric first segment stops the work and returns the normalised,
                    ' uppercased text as it stands.
                    If IsNumeric(Mid(varTXT, 1, InStr(varTXT, ".") - 1)) Then
                        ret = Format(Mid(varTXT, 1, InStr(varTXT, ".") - 1) * 1, "000") & "."
                    Else
                        ret = varTXT
                        Return ret
                    End If

                Else

                    ' A segment of two or more characters keeps only its first two, so "1.123.4"
                    ' gives "001.12.04".
                    If InStr(varTXT, ".") > 2 Then
                        ret = ret & Format(Mid(varTXT, 1, 2) * 1, "00") & "."
                    Else
                        ret = ret & Format(Mid(varTXT, 1, InStr(varTXT, ".") - 1) * 1, "00") & "."
                    End If

                End If

                ' Drops the segment just handled and its dot.
                varTXT = Mid(varTXT, InStr(varTXT, ".") + 1, Len(varTXT))

            End While

            ' The text after the last dot is padded to two digits when numeric; otherwise it is
            ' appended as is.
            If IsNumeric(varTXT) Then
                ret = ret & Format(varTXT * 1, "00")
            Else
                ret = ret & varTXT
            End If

            ' Removes one trailing dot left by an empty last segment, so "1." gives "001".
            If Right(ret, 1) = "." Then ret = Mid(ret, 1, Len(ret) - 1)

        Else
            If IsNumeric(varTXT) Then
                ' With no separator, the whole value is a group code padded to three digits.
                ret = Format(varTXT * 1, "000")
            Else
                ret = varTXT
            End If
        End If

        Return ret

    End Function

    Public Shared Function ToStr() As String
        Return ""
    End Function
    Public Shared Function ToStr(varConteudo As Object) As String
        ' Nothing gives an empty string instead of an exception. Other values, DBNull.Value
        ' included (whose ToString is empty), use their own ToString.
        If IsNothing(varConteudo) Then Return ""
        Return varConteudo.ToString
    End Function

    Public Shared Function ASCII_Puro(ByVal Texto As String) As String
        ' Função usada para converter Acentuação

        Texto = Replace(Texto, vbCr, "")
        ' Line breaks are removed entirely, not turned into spaces.
        Texto = Replace(Texto, vbLf, "")

        ' Common accented Portuguese letters and the cedilla map to their plain letters, and "º"
        ' becomes a dot.
        Texto = Replace(Texto, "á", "a")
        Texto = Replace(Texto, "ã", "a")
        Texto = Replace(Texto, "â", "a")
        Texto = Replace(Texto, "é", "e")
        Texto = Replace(Texto, "ê", "e")
        Texto = Replace(Texto, "í", "i")
        Texto = Replace(Texto, "ó", "o")
        Texto = Replace(Texto, "ô", "o")
        Texto = Replace(Texto, "õ", "o")
        Texto = Replace(Texto, "ú", "u")
        Texto = Replace(Texto, "ç", "c")
        Texto = Replace(Texto, "º", ".")

        Texto = Replace(Texto, "Á", "A")
        Texto = Replace(Texto, "Ã", "A")
        Texto = Replace(Texto, "Â", "A")
        Texto = Replace(Texto, "É", "E")
        Texto = Replace(Texto, "Ê", "E")
        Texto = Replace(Texto, "Í", "I")
        Texto = Replace(Texto, "Ó", "O")
        Texto = Replace(Texto, "Ô", "O")
        Texto = Replace(Texto, "Õ", "O")
        Texto = Replace(Texto, "Ú", "U")
        Texto = Replace(Texto, "Ç", "C")

        Texto = Replace(Texto, "�", "?")
        ' The apostrophe (code 39) becomes a space.
        Texto = Replace(Texto, Chr(39), " ")

        Dim I As Long
        Dim Pos As Integer
        Dim valor As Long
        valor = Len(Texto)
        ' The bound is taken once before the loop. Each replacement swaps one character for one
        ' character, so the length and indexes stay valid.
        For I = 1 To valor
            Pos = Asc(Mid(Texto, I, 1))
            ' Any character left outside codes 32 to 125 becomes "?", which also covers "~" (126).
            ' Replace changes every copy of that character at once.
            If Pos < 32 Or Pos > 125 Then
                Texto = Replace(Texto, Chr(Pos), "?")
            End If
        Next

        Return Texto

    End Function


    ''' <summary>
    ''' Adds up the character codes, e.g. "AB" gives 65 + 66 = 131. An empty string gives 0.
    ''' </summary>
    Public Shared Function Soma_ASCII(ByVal varTexto As String) As Long

        Dim I As Integer
        Dim vSoma As Long

        vSoma = 0

        I = 0

        While I < Len(varTexto)
            I = I + 1
            vSoma = vSoma + Asc(Mid(varTexto, I, 1))
        End While

        Soma_ASCII = vSoma

    End Function

    ''' <summary>
    ''' Each character's code is squared and multiplied by the number of characters after it, so the
    ''' last character always adds 0. For example, "AB" gives 65² × 1 + 66² × 0 = 4225, returned as
    ''' text.
    ''' </summary>
    Public Shared Function Soma_ASCII_Exp(ByVal varTexto As String) As String

        Dim I As Integer
        Dim vSoma As String
        Dim vTemp As String

        vSoma = "0"

        I = 0

        While I < Len(varTexto)

            I = I + 1

            vTemp = Asc(Mid(varTexto, I, 1))
            vTemp = vTemp * vTemp
            vTemp = vTemp * (Len(varTexto) - I)
            ' vSoma * 1 forces numeric addition with the string vTemp instead of string
            ' concatenation.
            vSoma = vSoma * 1 + vTemp

        End While

        Soma_ASCII_Exp = vSoma

    End Function

    ' Verifica e formata, retorna CPF ou CNPJ
    Public Shared Function Format_CPFCNPJ(ByVal vTexto As String, Optional varZerosEsquerda As Boolean = False) As String

        Dim varPonto As String = "."
        Dim varTXT As String = vTexto
        Dim vReturn As Boolean = False

        varTXT = Somente_Numero(varTXT)

        ' Input with no digits gives an empty string.
        If varTXT = "" Then Return ""

        If varZerosEsquerda Then
            Dim vAux As String = varTXT
            ' Padding is only tried for 5 to 14 digits; shorter or longer input returns its bare
            ' digits.
            If vAux.Length < 5 Then Return varTXT
            If vAux.Length >= 15 Then Return varTXT

            ' Adds one leading zero at a time and stops at the first length that passes either
            ' check. For example, a 10-digit value is tried as is, then as an 11-digit value. If
            ' nothing passes, varTXT keeps the unpadded digits.
            For vLEn = vAux.Length To 15
                If Confere_CPF(vAux) Then
                    varTXT = vAux
                    Exit For
                End If
                If Confere_CNPJ(vAux) Then
                    varTXT = vAux
                    Exit For
                End If
                vAux = "0" + vAux

            Next
        End If

        ' Exactly 11 digits gets the ###.###.###-## mask. Any other length is treated as the
        ' 14-digit form ##.###.###/####-##.
        If Len(varTXT) = 11 Then

            vReturn = Confere_CPF(varTXT)
            varTXT = Mid(varTXT, 1, 3) +
                     varPonto + Mid(varTXT, 4, 3) +
                     varPonto + Mid(varTXT, 7, 3) +
                     "-" + Mid(varTXT, 10, 2)

        Else

            vReturn = Confere_CNPJ(varTXT)
            varTXT = Mid(varTXT, 1, 2) +
                     varPonto + Mid(varTXT, 3, 3) +
                     varPonto + Mid(varTXT, 6, 3) +
                     "/" + Mid(varTXT, 9, 4) +
                     "-" + Mid(varTXT, 13, 2)

        End If

        ' A number that fails its check goes back to bare digits, so only valid numbers come back
        ' punctuated; lengths other than 11 or 14 always end here.
        If Not vReturn Then
            varTXT = Somente_Numero(varTXT)
        End If
        Format_CPFCNPJ = varTXT

    End Function


    ' Verifica e formata, retorna CPF ou CNPJ corrigidos
    ' retorna false ou true
    Public Shared Function Format_CPFCNPJ(ByRef vObj As Object, Optional vColore As Boolean = False) As Boolean

        Dim varPonto As String = "."
        ' vObj is late-bound: any object with Text and ForeColor properties, such as a TextBox,
        ' can be passed.
        Dim varTXT As String = vObj.Text
        Dim vReturn As Boolean = False

        varTXT = Somente_Numero(varTXT, "")

        If varTXT = "" Then
            ' With no digits the control is left untouched and False is returned.
            Return vReturn
        Else

            If Len(varTXT) = 11 Then

                vReturn = Confere_CPF(varTXT)
                varTXT = Mid(varTXT, 1, 3) +
                         varPonto + Mid(varTXT, 4, 3) +
                         varPonto + Mid(varTXT, 7, 3) +
                         "-" + Mid(varTXT, 10, 2)

            Else

                vReturn = Confere_CNPJ(varTXT)
                varTXT = Mid(varTXT, 1, 2) +
                         varPonto + Mid(varTXT, 3, 3) +
                         varPonto + Mid(varTXT, 6, 3) +
                         "/" + Mid(varTXT, 9, 4) +
                         "-" + Mid(varTXT, 13, 2)

            End If

            ' On failure the control shows bare digits and, if vColore is set, firebrick text; on
            ' success it shows the mask and dark green text.
            If Not vReturn Then
                varTXT = Somente_Numero(varTXT)
                If vColore Then
                    vObj.forecolor = Drawing.Color.Firebrick
                End If
            Else
                If vColore Then
                    vObj.forecolor = Drawing.Color.DarkGreen
                End If
            End If

            vObj.Text = varTXT

        End If

        Return vReturn

    End Function

    ' Verifica e formata, retorna CPF ou CNPJ corrigidos
    ' retorna false ou true
    Public Shared Function Format_CPFCNPJ(ByRef vObj As Object, vColore As Boolean, vFormata As Boolean) As Boolean

        Dim varPonto As String = "."
        Dim varTXT As String = vObj.Text
        Dim vReturn As Boolean = False

        varTXT = Somente_Numero(varTXT, "")

        If varTXT = "" Then
            Return vReturn
        Else

            If Len(varTXT) = 11 Then

                vReturn = Confere_CPF(varTXT)
                varTXT = Mid(varTXT, 1, 3) +
                         varPonto + Mid(varTXT, 4, 3) +
                         varPonto + Mid(varTXT, 7, 3) +
                         "-" + Mid(varTXT, 10, 2)

            Else

                vReturn = Confere_CNPJ(varTXT)
                varTXT = Mid(varTXT, 1, 2) +
                         varPonto + Mid(varTXT, 3, 3) +
                         varPonto + Mid(varTXT, 6, 3) +
                         "/" + Mid(varTXT, 9, 4) +
                         "-" + Mid(varTXT, 13, 2)

            End If

            If Not vReturn Then
                varTXT = Somente_Numero(varTXT, "")
                If vColore Then
                    vObj.forecolor = Drawing.Color.Firebrick
                End If
            Else
                If vColore Then
                    vObj.forecolor = Drawing.Color.DarkGreen
                End If
            End If

            ' With vFormata False even a valid number is written back as bare digits, while the
            ' return value still reports validity.
            If Not vFormata Then
                varTXT = Somente_Numero(varTXT, "")
            End If

            vObj.Text = varTXT

        End If

        Return vReturn

    End Function


    ' Verifica CPF ou CNPJ e retorna corrigidos
    Private Function FormataCPFCNPJ(ByVal varCPFCNPJ As String, ByRef varCheck As Boolean) As String

        Dim varPonto As String = "."

        FormataCPFCNPJ = ""

        varCPFCNPJ = Somente_Numero(varCPFCNPJ, "")

        If varCPFCNPJ = "" Then
        Else
            If Len(varCPFCNPJ) = 11 Then
                ' Numero de CPF precisa ter 11 digotos
                varCheck = Confere_CPF(varCPFCNPJ)
                varCPFCNPJ = Mid(varCPFCNPJ, 1, 3) +
                            varPonto + Mid(varCPFCNPJ, 4, 3) +
                            varPonto + Mid(varCPFCNPJ, 7, 3) +
                            "-" + Mid(varCPFCNPJ, 10, 2)

            Else
                ' Numero de CNPJ precisa ter 14 digotos
                varCheck = Confere_CNPJ(varCPFCNPJ)
                varCPFCNPJ = Mid(varCPFCNPJ, 1, 2) +
                            varPonto + Mid(varCPFCNPJ, 3, 3) +
                            varPonto + Mid(varCPFCNPJ, 6, 3) +
                            "/" + Mid(varCPFCNPJ, 9, 4) +
                            "-" + Mid(varCPFCNPJ, 13, 2)
            End If
            FormataCPFCNPJ = varCPFCNPJ
        End If

    End Function

    Public Shared Function Confere_CPF_CNPJ(ByVal varCPFCNPJ As String) As Boolean

        ' Verifica se dados são validos

        Confere_CPF_CNPJ = Confere_CPF(varCPFCNPJ)

        ' The CNPJ check runs only when the CPF check fails. Each check strips non-digits and
        ' tests its own length, so punctuated input is accepted.
        If Not Confere_CPF_CNPJ Then
            Confere_CPF_CNPJ = Confere_CNPJ(varCPFCNPJ)
        End If
    End Function


    ' Verifica se numero de CPF e valido, dever ter 11 digotos
    Private Shared Function Confere_CPF(ByVal CPF As String) As Boolean

        Confere_CPF = False

        ' Anything other than 11 digits fails at once.
        If Len(Somente_Numero(CPF, "")) <> 11 Then
            Exit Function
        End If

        CPF = Somente_Numero(CPF, "")

        Dim I As Integer
        Dim digito As Integer
        Dim soma As Integer

        Dim J As Integer

        J = 0

        Do
            soma = 0
            ' Pass J = 0 weights the first nine digits 10 down to 2; pass J = 1 weights the first
            ' ten digits 11 down to 2.
            For I = 0 To 8 + J
                soma = soma + Val(CPF.Substring(I, 1)) * (10 + J - I)
            Next
            ' soma minus Int(soma / 11) × 11 is the remainder mod 11. For "111444777" the sum is
            ' 162, the remainder 8, and the digit 11 − 8 = 3.
            digito = 11 - (soma - Int(soma / 11) * 11)
            If digito = 10 Or digito = 11 Then
                digito = 0
            End If
            ' The computed digit must equal the digit at position 10 (J = 0), then at position 11
            ' (J = 1). Any mismatch returns False.
            If digito <> Val(CPF.Substring(9 + J, 1)) Then
                Exit Function
            End If
            J = J + 1
        Loop Until J > 1

        Confere_CPF = True

    End Function

    Private Shared Function Confere_CNPJ(ByVal cnpj As String) As Boolean

        Confere_CNPJ = False
        cnpj = Somente_Numero(cnpj, "")

        If cnpj.Length <> 14 Then Exit Function

        Dim cnpjtab(13) As Integer
        Dim total As Integer = 0
        Dim resto As Integer = 0
        Dim digito1 As Integer = 0
        Dim digito2 As Integer = 0
        Dim I As Integer

        For I = 0 To cnpjtab.Length - 1
            ' Each character is converted to its Integer digit value on assignment.
            cnpjtab(I) = cnpj.Substring(I, 1)
        Next I

        ' The first check digit uses weights 5,4,3,2,9,8,7,6,5,4,3,2. For 112223330001 the total
        ' is 102 and the remainder 3, giving 11 − 3 = 8.
        total = cnpjtab(0) * 5 + cnpjtab(1) * 4 + cnpjtab(2) * 3 + cnpjtab(3) * 2 + cnpjtab(4) * 9 + cnpjtab(5) * 8 + cnpjtab(6) * 7 + cnpjtab(7) * 6 + cnpjtab(8) * 5 + cnpjtab(9) * 4 + cnpjtab(10) * 3 + cnpjtab(11) * 2
        total = CInt(total - (11 * Int(total / 11)))
        ' A remainder of 0 or 1 gives digit 0.
        If total = 0 Or total = 1 Then
            digito1 = 0
        Else
            digito1 = 11 - total
        End If

        If digito1 = cnpjtab(12) Then
            ' The second check digit adds the first one with weights 6,5,4,3,2,9,8,7,6,5,4,3,2.
            ' For 1122233300018 the total is 120 and the remainder 10, giving 1.
            total = cnpjtab(0) * 6 + cnpjtab(1) * 5 + cnpjtab(2) * 4 + cnpjtab(3) * 3 + cnpjtab(4) * 2 + cnpjtab(5) * 9 + cnpjtab(6) * 8 + cnpjtab(7) * 7 + cnpjtab(8) * 6 + cnpjtab(9) * 5 + cnpjtab(10) * 4 + cnpjtab(11) * 3 + cnpjtab(12) * 2
            total = CInt(total - (11 * Int(total / 11)))
            If total = 0 Or total = 1 Then
                digito2 = 0
            Else
                digito2 = 11 - total
            End If

            If digito2 = cnpjtab(13) Then
                Confere_CNPJ = True
            Else
                Confere_CNPJ = False
            End If
        Else
            Confere_CNPJ = False
        End If

    End Function

    Public Shared Function Formata_CIUruguai(ByVal varCI As String) As String

        ' Only valid numbers get the #.###.###-# mask; anything else comes back as bare digits.
        varCI = Somente_Numero(varCI, "")

        If Confere_CIUruguai(varCI) Then
            Try
                varCI = Mid(varCI, 1, 1) + "." + Mid(varCI, 2, 3) + "." + Mid(varCI, 5, 3) + "-" + Mid(varCI, 8, 1)
            Catch ex As Exception
            End Try
            Formata_CIUruguai = varCI
        Else
            Formata_CIUruguai = varCI
        End If

    End Function


    Public Shared Function Confere_CIUruguai(ByVal varCI As String) As Boolean

        varCI = Somente_Numero(varCI, "")

        ' Exactly eight digits are needed, and the number must not be zero.
        If varCI.Length <> 8 Then Return False
        If varCI * 1 = 0 Then Return False

        ' The first seven digits give the expected check digit, which is compared as text with the
        ' eighth.
        If DVCIUruguai(Left(varCI, 7)) = Right(varCI, 1) Then
            Return True
        End If

        Return False

    End Function


    Private Shared Function DVCIUruguai(ByVal varSerie As String) As String

        ' Positional weights. varSerie must have at most seven characters, since each index looks
        ' up vPesos.
        Dim vPesos() As Integer = {2, 9, 8, 7, 6, 3, 4}

        Dim vParcelas = varSerie.Select(
            Function(vCaracter, vIndice) New With {.Val = Val(vCaracter) * vPesos(vIndice), .Index = vIndice})

        Dim vTotal = vParcelas.Sum(Function(vParcela) vParcela.Val)
        ' The digit brings the weighted sum up to the next multiple of 10. For "1234567" the sum
        ' is 148, giving 10 − 8 = 2; a sum ending in 0 gives 0.
        Dim vDigito = 10 - (vTotal Mod 10)
        If vDigito = 10 Then vDigito = 0

        Return vDigito

    End Function

    Public Shared Function Confere_EAN13(ByVal varCodEAN13 As String) As Boolean
        ' Varified o digito de controle do codigo de barras

        Dim vR As String = Somente_Numero(varCodEAN13, "")

        If vR.Length <> 13 Then Return False

        ' The check digit is worked out and compared on the digits alone, so separators or a
        ' trailing space don't matter.
        Dim varDigito As String = DVEAN13(Mid(vR, 1, 12))

        ' DVEAN13 returns "" on a bad length, which can never equal the last digit.
        If varDigito = Right(vR, 1) Then
            Confere_EAN13 = True
        Else
            Confere_EAN13 = False
        End If

    End Function

    Private Shared Function DVEAN13(ByVal strCod As String) As String
        ' Retorna digito de controle para codigo de barras

        If Somente_Numero(strCod, "").Length <> 12 Then Return ""

        Dim Par As Integer
        Dim Impar As Integer
        Dim vSoma As Integer = 0
        Dim Cont As Integer = 0
        Dim vTotal As Integer = 0
        Dim vDigito As Integer = 0
        Dim I As Integer = 2

        ' Sums the digits at the even positions 2 to 12.
        Do
            Par = CInt(Mid(strCod, I, 1))
            vSoma = vSoma + Par
            I = I + 2
        Loop Until I > 12

        I = 1

        ' Sums the digits at the odd positions 1 to 11.
        Do
            Impar = CInt(Mid(strCod, I, 1))
            Cont = Cont + Impar
            I = I + 2
        Loop Until I > 11

        ' Even positions weigh 3, odd positions weigh 1. For "400638133393" this gives 23 × 3 + 20
        ' = 89.
        vSoma = vSoma * 3
        vTotal = vSoma + Cont

        ' Counts up to the next multiple of 10, so 89 gives check digit 1 and a total already
        ' ending in 0 gives 0.
        While vTotal Mod 10 <> 0
            vDigito = vDigito + 1
            vTotal = vTotal + 1
        End While

        Return vDigito

    End Function



    Public Shared Function Confere_Email(ByVal vEmail As String) As Boolean

        Try
            Dim newMail As New System.Net.Mail.MailAddress(vEmail)
        Catch
            Return False
        End Try

        Return True

    End Function

    ' Retorna formatação para CEP
    Public Shared Function Format_CEP(ByVal vCEP As String) As String

        vCEP = Somente_Numero(vCEP, "")
        ' Eight digits give #####-###, and five digits are completed with "-000".
        If vCEP.Length = 8 Then
            Return Mid(vCEP, 1, 5) + "-" + Mid(vCEP, 6, 3)
        End If

        If vCEP.Length = 5 Then
            Return Mid(vCEP, 1, 5) + "-000"
        End If

        ' Other lengths come back as bare digits, not as the original text.
        Return vCEP   ' caso contrário retorna o mesmo CEP passado

    End Function


    ' Retorna formatação padrão para Telefones
    ' até 8 digitos retona 0000-0000
    ' ate 9 digitos retona 0.0000-0000 (celular)
    ' ate 10 digitos retona (00) 0000-0000
    ' ate 11 digitos retona (00) 0.0000-0000 (celular)
    ' mais de 11 digitos ou menos de 8, retona sem formatação
    ' remove o 0 do inicio e retra qualquer pontuação antes de formatar
    Public Shared Function Format_Telefone(ByVal vTelefone As String) As String

        Dim vTel = Somente_Numero(vTelefone, "")

        ' remove 0 do inicio
        If Left(vTel, 1) = "0" Then vTel = Mid(vTel, 2, 999)

        ' Only one leading zero is removed first, so "011 98765-4321" becomes "11987654321".
        ' Lengths outside 8 to 11 return the original input, punctuation included.
        If vTel.Length < 8 Or vTel.Length > 11 Then Return vTelefone

        If vTel.Length = 8 Then
            vTel = Mid(vTel, 1, 4) + "-" + Mid(vTel, 5, 4)
            Return vTel
        End If

        If vTel.Length = 9 Then
            vTel = Mid(vTel, 1, 1) + "." + Mid(vTel, 2, 4) + "-" + Mid(vTel, 6, 4)
            Return vTel
        End If

        If vTel.Length = 10 Then
            vTel = "(" + Mid(vTel, 1, 2) + ") " + Mid(vTel, 3, 4) + "-" + Mid(vTel, 7, 4)
            Return vTel
        End If

        If vTel.Length = 11 Then
            ' Eleven digits give "(11) 9.8765-4321": area code, one extra leading digit, then 4+4.
            vTel = "(" + Mid(vTel, 1, 2) + ") " + Mid(vTel, 3, 1) + "." + Mid(vTel, 4, 4) + "-" + Mid(vTel, 8, 4)
            Return vTel
        End If

        Return vTel

    End Function

    Public Shared Function Tempo_Minutos(varMinutos As Integer) As String

        ' 1500 minutes gives "1d 01:00", 90 gives "01:30" and 45 gives "45 min".
        Dim vTimeSpan As New TimeSpan(0, 0, varMinutos, 0)
        Dim vRetorno As String = ""

        ' Whole days are split off, so Hours never exceeds 23 in the output.
        If vTimeSpan.Days > 0 Then
            vRetorno = vTimeSpan.Days & "d "
            vRetorno = vRetorno & Format(vTimeSpan.Hours, "00") & ":" &
                                  Format(vTimeSpan.Minutes, "00")
        Else
            If vTimeSpan.Hours > 0 Then
                vRetorno = vRetorno & Format(vTimeSpan.Hours, "00") & ":" &
                                      Format(vTimeSpan.Minutes, "00")
            Else
                vRetorno = vRetorno & vTimeSpan.Minutes & " min"
            End If
        End If

        Return vRetorno

    End Function

    Public Shared Function Tempo_Segundos(varSegundos As Long) As String

        ' varSegundos is narrowed to Integer for the TimeSpan constructor, so values beyond that
        ' range fail at the conversion.
        Dim vTimeSpan As New TimeSpan(0, 0, 0, varSegundos)
        Dim vRetorno As String = ""

        ' 90061 seconds gives "1d 01:01:01", 3725 gives "01:02:05", 125 gives "02:05" and 7 gives
        ' "00:07".
        If vTimeSpan.Days > 0 Then
            vRetorno = vTimeSpan.Days & "d "
            vRetorno = vRetorno & Format(vTimeSpan.Hours, "00") & ":" &
                                  Format(vTimeSpan.Minutes, "00") & ":" &
                                  Format(vTimeSpan.Seconds, "00")
        Else
            If vTimeSpan.Hours > 0 Then
                vRetorno = vRetorno & Format(vTimeSpan.Hours, "00") & ":" &
                                      Format(vTimeSpan.Minutes, "00") & ":" &
                                      Format(vTimeSpan.Seconds, "00")
            ElseIf vTimeSpan.Minutes > 0 Then
                vRetorno = vRetorno & Format(vTimeSpan.Minutes, "00") & ":" &
                                      Format(vTimeSpan.Seconds, "00")
            Else
                vRetorno = "00:" & Format(vTimeSpan.Seconds, "00")
            End If
        End If

        Return vRetorno

    End Function

    Public Shared Function EncodeBase64(input As String) As String
        ' Text is encoded as UTF-8 bytes first, so accented characters survive a round trip
        ' through DecodeBase64.
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(input))
    End Function

    Public Shared Function DecodeBase64(input As String) As String
        ' Input that is not valid Base64 throws FormatException from Convert.FromBase64String.
        Return Encoding.UTF8.GetString(Convert.FromBase64String(input))
    End Function


End Class

''' <summary>
''' Writes a RAR 4 archive whose files are stored (method 0x30, no compression): marker block,
''' archive header, one file header with CRC32 before each file's bytes, end block.
''' </summary>
Module Rar
    Private ReadOnly Tabela As UInteger() = Enumerable.Range(0, 256).Select(
        Function(n)
            Dim c As UInteger = CUInt(n)
            For k = 1 To 8
                c = If((c And 1UI) <> 0, &HEDB88320UI Xor (c >> 1), c >> 1)
            Next
            Return c
        End Function).ToArray()

    Private Function Crc32(ByVal varDados As Byte(), ByVal varInicio As Integer, ByVal varTamanho As Integer) As UInteger
        Dim c As UInteger = &HFFFFFFFFUI
        For i = varInicio To varInicio + varTamanho - 1
            c = Tabela(CInt((c Xor varDados(i)) And &HFFUI)) Xor (c >> 8)
        Next
        Return c Xor &HFFFFFFFFUI
    End Function

    ''' <summary>A block whose first two bytes get the low 16 bits of the CRC32 of the rest.</summary>
    Private Sub Bloco(ByVal varSaida As BinaryWriter, ByVal varCabecalho As Byte())
        Dim vCrc As UInteger = Crc32(varCabecalho, 2, varCabecalho.Length - 2)
        varCabecalho(0) = CByte(vCrc And &HFFUI)
        varCabecalho(1) = CByte((vCrc >> 8) And &HFFUI)
        varSaida.Write(varCabecalho)
    End Sub

    Public Function Empacota(ByVal varPasta As String) As Byte()
        Using vMemoria As New MemoryStream(), vSaida As New BinaryWriter(vMemoria)
            vSaida.Write(New Byte() {&H52, &H61, &H72, &H21, &H1A, &H7, &H0})
            Bloco(vSaida, New Byte() {0, 0, &H73, 0, 0, 13, 0, 0, 0, 0, 0, 0, 0})
            For Each vArquivo In Directory.GetFiles(varPasta).OrderBy(Function(f) f)
                Dim vDados As Byte() = File.ReadAllBytes(vArquivo)
                ' Names are written as ASCII, so any other character becomes '?'; RAR uses the
                ' Unicode-name flag (0x200) for such names, but HEAD_FLAGS here never sets it.
                Dim vNome As Byte() = Encoding.ASCII.GetBytes(Path.GetFileName(vArquivo))
                Dim vData As Date = File.GetLastWriteTime(vArquivo)
                Dim vDos As UInteger = CUInt((vData.Year - 1980) << 25 Or vData.Month << 21 Or vData.Day << 16 Or vData.Hour << 11 Or vData.Minute << 5 Or vData.Second \ 2)
                Using vCab As New MemoryStream(), vEscrita As New BinaryWriter(vCab)
                    vEscrita.Write(CUShort(0))                      ' HEAD_CRC
                    vEscrita.Write(CByte(&H74))                     ' HEAD_TYPE: file
                    vEscrita.Write(CUShort(&H8000))                 ' HEAD_FLAGS: data follows
                    vEscrita.Write(CUShort(32 + vNome.Length))      ' HEAD_SIZE
                    vEscrita.Write(CUInt(vDados.Length))            ' PACK_SIZE
                    vEscrita.Write(CUInt(vDados.Length))            ' UNP_SIZE
                    vEscrita.Write(CByte(2))                        ' HOST_OS: Win32
                    vEscrita.Write(Crc32(vDados, 0, vDados.Length)) ' FILE_CRC
                    vEscrita.Write(vDos)                            ' FTIME
                    vEscrita.Write(CByte(20))                       ' UNP_VER 2.0
                    vEscrita.Write(CByte(&H30))                     ' METHOD: store
                    vEscrita.Write(CUShort(vNome.Length))           ' NAME_SIZE
                    vEscrita.Write(CUInt(&H20))                     ' ATTR: archive
                    vEscrita.Write(vNome)
                    Bloco(vSaida, vCab.ToArray())
                End Using
                vSaida.Write(vDados)
            Next
            Bloco(vSaida, New Byte() {0, 0, &H7B, 0, &H40, 7, 0})
            Return vMemoria.ToArray()
        End Using
    End Function
End Module

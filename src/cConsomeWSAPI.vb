' Sends HTTP requests to the address in URLWSDL and returns the response text. It offers two GET
' variants, a raw-body POST, a form POST built from the vJSon field list, and a SOAP 1.1 call
' whose result element is parsed into SoapRetXML. URLWSDL, and ConteudoBody or the vJSon fields,
' must be set before a send method is called. Most methods turn any exception into Nothing or
' False, but SendHttpPost lets exceptions reach the caller.
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Text

Public Class cConsomeWSAPI
    Private varMetodo As String
    Private _varURLWSDL As String
    Private _varTextoBody As String
    Private _varSoapRetStr As String
    Private _varSoapRetXML As XmlDocument
    ''' <summary>
    ''' Sent as an "access_token" header only when it is not empty, and only by SendGET and
    ''' SendRequestPOST.
    ''' </summary>
    Public vHeadersAccess_Token As String = ""

    ''' <summary>
    ''' SendHttpPost reads its form fields from this list; the AddJSon overloads fill it.
    ''' </summary>
    Public vJSon As New cJSon
    Sub AddJSon(varJSon)
        vJSon.AddJSon(varJSon)
    End Sub
    Sub AddJSon(varCampo As String, varValor As String)
        vJSon.AddJSon(varCampo, varValor)
    End Sub
    Function GetJSonStr() As String
        Return vJSon.GetJSonStr
    End Function
    ReadOnly Property SoapRetSTR() As String
        Get
            Return _varSoapRetStr
        End Get
    End Property
    ReadOnly Property SoapRetXML() As XmlDocument
        Get
            Return _varSoapRetXML
        End Get
    End Property
    Public Property URLWSDL() As String
        Get
            Return _varURLWSDL
        End Get
        Set(value As String)
            _varURLWSDL = value
        End Set
    End Property
    Property ConteudoBody() As String
        Get
            Return _varTextoBody
        End Get
        Set(value As String)
            _varTextoBody = value
        End Set
    End Property

    Public Function SendGET()

        Dim varReq As HttpWebRequest

        varReq = TryCast(WebRequest.Create(URLWSDL), HttpWebRequest)

        varReq.Method = "GET"

        If vHeadersAccess_Token <> "" Then varReq.Headers.Add("access_token", vHeadersAccess_Token)

        varReq.ContentLength = 0

        Dim varRet As String = ""

        Try
            Using objResponse As HttpWebResponse = TryCast(varReq.GetResponse(), HttpWebResponse)

                Using reader = New StreamReader(objResponse.GetResponseStream())

                    varRet = reader.ReadToEnd()
                End Using

            End Using

        Catch ex As Exception
            ' A failed connection and an error status reply both end here, so the caller gets
            ' Nothing and can't tell the two apart.
            varRet = Nothing

        End Try

        Return varRet

    End Function

    Function ExecutaWSe(Optional varTimeOut As Integer = 10000) As Boolean
        Try
            Dim req As System.Net.HttpWebRequest = DirectCast(System.Net.HttpWebRequest.Create(_varURLWSDL), System.Net.HttpWebRequest)
            req.Headers.Add("SOAP:Action")
            req.ContentType = "text/xml;charset=""utf-8"""
            req.Accept = "text/xml"
            req.Method = "POST"

            Dim soapEnv As XmlDocument = New XmlDocument()

            _varSoapRetXML = New XmlDocument

            ' The bare body is parsed first only to take the name of its first node as the method
            ' name. "<Soma><a>1</a></Soma>" gives "Soma". A body that is not well-formed XML
            ' throws here, and the method returns False.
            soapEnv.LoadXml(_varTextoBody)

            varMetodo = soapEnv.FirstChild.Name.ToString

            ' The caller's body is wrapped in a SOAP 1.1 envelope and Body element.
            Dim strXML As String = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"">"
            strXML += "<soap:Body>"
            strXML += _varTextoBody
            strXML += "</soap:Body></soap:Envelope>"

            ' Reloading replaces the bare body that was parsed above, and Save then writes the
            ' whole envelope as the request content.
            soapEnv.LoadXml(strXML)
            req.Timeout = varTimeOut 'milisec
            Using stm As IO.Stream = req.GetRequestStream()
                soapEnv.Save(stm)
            End Using

            Using response As System.Net.WebResponse = req.GetResponse()
                Using rd As New IO.StreamReader(response.GetResponseStream())
                    Dim soapResult As String = rd.ReadToEnd()
                    _varSoapRetStr = soapResult
                    Try
                        ' The result is cut out of the raw reply. Here it keeps the text from
                        ' "<SomaResult>" on, up to 99999 characters. If that tag is missing, InStr
                        ' gives 0, Mid throws, and the inner Catch leaves SoapRetXML as an empty
                        ' document.
                        soapResult = Mid(soapResult, InStr(soapResult, "<" & varMetodo & "Result>"), 99999)
                        ' "</SomaResult>" is Len("Soma") + 9 characters long and starts at
                        ' position p, so it ends at p + Len + 8. The substring stops exactly after
                        ' the closing tag.
                        soapResult = Mid(soapResult, 1, InStr(soapResult, "</" & varMetodo & "Result>") + Len(varMetodo) + 8)
                        ' Strips empty xmlns declarations from the fragment before it is parsed.
                        soapResult = soapResult.Replace(" xmlns=""""", "")
                        _varSoapRetXML.LoadXml(soapResult)
                    Catch ex As Exception

                    End Try
                    ' True means only that a reply was read. The parse may have failed, and the
                    ' raw text stays in SoapRetSTR.
                    Return True
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike SendGET, this relies on the default GET method, sends no token header, and applies
    ''' the timeout.
    ''' </summary>
    Function SendRequestGET(Optional varTimeOut As Integer = 10000) As String

        Dim varUri As Uri = New Uri(URLWSDL)

        Dim request As WebRequest = WebRequest.Create(varUri)
        Dim varTextoRet As String
        request.Timeout = varTimeOut
        Try 'Try to get the response, or this web site may be down.
            Using responseStream As Stream = request.GetResponse().GetResponseStream()
                Using reader As StreamReader = New StreamReader(responseStream)
                    varTextoRet = reader.ReadToEnd()
                End Using
            End Using
        Catch ex As System.Exception

            Return Nothing


        End Try

        Return varTextoRet
    End Function

    Function SendRequestPOST(contentType As String, Optional varTimeOut As Integer = 10000) As String

        Dim varUri As Uri = New Uri(URLWSDL)


        ' ContentLength counts UTF-8 bytes, not characters, so "ç" adds 2.
        Dim varDados() As Byte = System.Text.Encoding.UTF8.GetBytes(ConteudoBody)
        Dim varRequest As WebRequest = WebRequest.Create(varUri)
        varRequest.Timeout = varTimeOut

        varRequest.ContentLength = varDados.Length
        varRequest.ContentType = contentType 'application/json

        varRequest.Method = "POST"

        If vHeadersAccess_Token <> "" Then varRequest.Headers.Add("access_token", vHeadersAccess_Token)
        Try
            Using requestStream As Stream = varRequest.GetRequestStream()
                requestStream.Write(varDados, 0, varDados.Length)
                ' The request stream is closed before GetResponse, so the whole body is sent
                ' first.
                requestStream.Close()

                Using responseStream As Stream = varRequest.GetResponse().GetResponseStream()
                    Using reader As StreamReader = New StreamReader(responseStream)
                        Return reader.ReadToEnd()
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    Public Function SendHttpPost() As String
        Dim varUri As Uri = New Uri(URLWSDL)
        Dim varWebReq As WebRequest = WebRequest.Create(varUri)
        varWebReq.Method = "POST"

        Dim conteudoBuilder As New StringBuilder()
        For i As Integer = 0 To vJSon.vJSonList.Count - 1
            Dim varCampo As cJSon.JCampo
            varCampo = vJSon.vJSonList(i)
            ' Form fields are joined by "&", each name and value escaped.
            If i > 0 Then conteudoBuilder.Append("&")
            conteudoBuilder.Append(Uri.EscapeDataString(varCampo.Campo) & "=" & Uri.EscapeDataString(varCampo.Valor))

        Next
        ' With fields nome=Ana and obs=a&b, the body becomes "nome=Ana&obs=a%26b", encoded as
        ' UTF-8.
        Dim informacao() As Byte = Encoding.UTF8.GetBytes(conteudoBuilder.ToString())
        varWebReq.ContentType = "application/x-www-form-urlencoded"
        varWebReq.ContentLength = informacao.Length
        Dim corpoDados As Stream = varWebReq.GetRequestStream()
        corpoDados.Write(informacao, 0, informacao.Length)
        corpoDados.Close()
        ' There is no Try here, so timeouts and error status replies reach the caller as
        ' exceptions, and no token header is sent.
        Dim respostaWeb As WebResponse = varWebReq.GetResponse()
        corpoDados = respostaWeb.GetResponseStream()
        Dim leitorStream As StreamReader = New StreamReader(corpoDados)
        Dim respostaCompleta As String = leitorStream.ReadToEnd()
        leitorStream.Close()
        corpoDados.Close()
        respostaWeb.Close()
        Return respostaCompleta
    End Function
End Class

''' <summary>
''' An ordered list of JSON fields, sent as one flat JSON object.
''' </summary>
Public Class cJSon
    Public vJSonList As New List(Of JCampo)

    Public Class JCampo
        Public Campo As String
        Public Valor As String
    End Class

    Public Sub AddJSon(ByVal varCampo As String, ByVal varValor As String)
        vJSonList.Add(New JCampo With {.Campo = varCampo, .Valor = varValor})
    End Sub

    Public Sub AddJSon(ByVal varJSon As cJSon)
        vJSonList.AddRange(varJSon.vJSonList)
    End Sub

    ''' <summary>Replaces the value of the field, or appends the field when it is missing.</summary>
    Public Sub EditJSon(ByVal varCampo As String, ByVal varValor As String)
        Dim vCampo As JCampo = vJSonList.Find(Function(c) c.Campo = varCampo)
        If IsNothing(vCampo) Then
            AddJSon(varCampo, varValor)
        Else
            vCampo.Valor = varValor
        End If
    End Sub

    Public Function GetJSonStr() As String
        Dim vObjeto As New Newtonsoft.Json.Linq.JObject()
        For Each vCampo In vJSonList
            vObjeto(vCampo.Campo) = vCampo.Valor
        Next
        Return vObjeto.ToString(Newtonsoft.Json.Formatting.None)
    End Function
End Class

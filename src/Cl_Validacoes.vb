Public Class Cl_Validacoes
    ''' <summary>
    ''' Item 0 is "0" when the journal does not exist, else "1", with its description in item 1
    ''' and its TLan in item 2.
    ''' </summary>
    Public Function Diario(ByVal sCodigo As String) As List(Of String)
        Dim oRecPag As New Cl_RecPag
        Dim dt As DataTable = oRecPag.LerDiario(sCodigo)
        Dim aDados As New List(Of String)
        If dt.Rows.Count = 0 Then
            aDados.Add("0")
        Else
            aDados.Add("1")
            aDados.Add(dt.Rows(0).Item("Descrição").ToString)
            aDados.Add(dt.Rows(0).Item("TLan").ToString)
        End If
        Return aDados
    End Function
End Class

''' <summary>
''' Offers three pick lists. Each one fetches a DataTable from Cl_RecPag, shows it in a Geral.Lista
''' window with a set title, window width and column widths, and returns the Código value of the
''' chosen record. Any exception raised while loading, showing or reading yields an empty string
''' instead of an error, so callers should treat "" as no choice made.
''' </summary>
Public Class cl_Listas
    Public Function Diarios() As String
        Dim oRecPag As New Cl_RecPag
        Dim dt As New DataTable
        Dim sDiario As String = String.Empty
        Dim oclLista As Syncfusion.Grouping.Record
        Dim oLista As New Geral.Lista
        Try
            dt = oRecPag.ListaDiarios
            oLista.Titulo = "Lista de Diários"
            oLista.LarguraDaJanela = 503
            oLista.Lista_Prepara(dt)
            ' The two columns take 100 and 350 of the 503 window width, leaving 53.
            oLista.Grelha.TableDescriptor.Columns(0).Width = 100
            oLista.Grelha.TableDescriptor.Columns(1).Width = 350
            oclLista = oLista.Lista_Mostra()
            ' The value is read from the column named Código, so the DataTable returned by
            ' ListaDiarios must have that column.
            sDiario = oclLista.GetValue("Código").ToString()
        Catch ex As Exception
            sDiario = ""
        End Try
        oLista = Nothing
        oRecPag = Nothing
        Return sDiario
    End Function

    Public Function Documentos() As String
        Dim oRecPag As New Cl_RecPag
        Dim dt As New DataTable
        Dim sDocumento As String = String.Empty
        Dim oclLista As Syncfusion.Grouping.Record
        Dim oLista As New Geral.Lista
        Try
            dt = oRecPag.ListaDocumentos
            oLista.Titulo = "Lista de Documentos"
            oLista.LarguraDaJanela = 655
            oLista.Lista_Prepara(dt)
            ' 150 plus 450 uses 600 of the 655 width.
            oLista.Grelha.TableDescriptor.Columns(0).Width = 150
            oLista.Grelha.TableDescriptor.Columns(1).Width = 450
            oclLista = oLista.Lista_Mostra()
            sDocumento = oclLista.GetValue("Código").ToString()
        Catch ex As Exception
            sDocumento = ""
        End Try
        oLista = Nothing
        oRecPag = Nothing
        Return sDocumento
    End Function

    Public Function Contas() As String
        Dim oRecPag As New Cl_RecPag
        Dim dt As New DataTable
        Dim sConta As String = String.Empty
        Dim oclLista As Syncfusion.Grouping.Record
        Dim oLista As New Geral.Lista
        Try
            dt = oRecPag.ListaContas
            oLista.Titulo = "Lista de Contas"
            oLista.LarguraDaJanela = 655
            oLista.Lista_Prepara(dt)
            oLista.Grelha.TableDescriptor.Columns(0).Width = 150
            oLista.Grelha.TableDescriptor.Columns(1).Width = 450
            oclLista = oLista.Lista_Mostra()
            ' Reads the same Código column as Diarios does, here from the ListaContas table.
            sConta = oclLista.GetValue("Código").ToString()

        Catch ex As Exception
            sConta = ""
        End Try

        oLista = Nothing
        oRecPag = Nothing
        Return sConta
    End Function
End Class

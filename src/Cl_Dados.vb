''' <summary>
''' Builds SQL strings by hand and runs them through Geral.AcessoDados, reading and writing ParEmp
''' parameters, eFatMov movements, the Terce and TerEFat third-party tables, isi_IMP_Parametros
''' settings and LnMov lines. Every read creates a fresh AcessoDados with the connection string from
''' mySession and returns its DataTable unchanged. Text values pass through SqlTexto, which doubles
''' single quotes, and numbers pass through SqlNumero. The Prepara methods only append statements to
''' a caller's list and always return True. Nothing reaches the database until that list is handed
''' to GravaemTransacao, which calls ExecutaSqlEmTransacao and returns its result.
''' </summary>
Public Class Cl_Dados
    ''' <summary>
    ''' Doubles each single quote so that a value like d'Ouro becomes d''Ouro and stays inside one
    ''' string literal; Nothing and DBNull both become an empty string through Convert.ToString.
    ''' </summary>
    Private Function SqlTexto(ByVal valor As Object) As String
        Return Replace(Convert.ToString(valor), "'", "''")
    End Function

    ''' <summary>
    ''' Invariant culture keeps "." as the decimal separator whatever the Windows regional settings,
    ''' e.g. 12.5 is written as 12.5. Nothing gives 0, DBNull gives NULL; non-numeric text throws.
    ''' </summary>
    Private Function SqlNumero(ByVal valor As Object) As String
        If IsDBNull(valor) Then Return "NULL"
        Return Convert.ToDecimal(valor, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the Valor column of the ParEmp row whose CPar is 'Empresa'; the table is empty when
    ''' no such row exists.
    ''' </summary>
    Public Function LerNomeEmpresa() As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT Valor "
        sSql += " FROM ParEmp where CPar='Empresa' "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function
    ''' <summary>
    ''' Same lookup as LerNomeEmpresa, for the parameter 'AnoP'.
    ''' </summary>
    Public Function LerAnoProc() As DataTable
        Dim sSql As String = String.Empty
        sSql = "SELECT Valor "
        sSql += " FROM ParEmp where CPar='AnoP' "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function

    Public Function LerIdDoceFat() As DataTable
        Dim sSql As String = String.Empty
        ' Yields one row whose column N holds the smallest IdDoc in eFatMov, or 0 when the table
        ' has no rows, because MIN over no rows is NULL and coalesce replaces it.
        sSql = "select coalesce(Min(IdDoc),0) as N "
        sSql += " from eFatMov "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function

    Public Function LerRegistoeFatura(ByVal Id As Long) As DataTable
        Dim sSql As String = String.Empty
        sSql = "select * "
        ' Id is a Long, so it is concatenated as a bare number without quotes.
        sSql += " from eFatMov where IdDoc=" & Id & " "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function

    Public Function LerTerceiro(ByVal sNFis As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = "select * "
        sSql += " from Terce where CIFis='" & SqlTexto(sNFis) & "' "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function

    Public Function LerTerEFat(ByVal sNFis As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = "select * "
        sSql += " from TerEFat where CIFis='" & SqlTexto(sNFis) & "' "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function

    ''' <summary>
    ''' Turns each row of dtIn into one INSERT into EFatMov, in row order, and passes the whole list
    ''' to ExecutaSqlEmTransacao in a single call; an empty dtIn gives an empty list.
    ''' </summary>
    Public Function GravaEFatura(ByVal dtIn As DataTable) As Boolean
        Dim sSql As String = String.Empty
        Dim bRet As Boolean = False
        Dim sqlLista As New List(Of String)
        For Each rwIn As DataRow In dtIn.Rows
            sSql = " INSERT INTO EFatMov "
            sSql += " (IdDoc,CIFis,TDoc,NDoc ,Data,Nome,ValN,TxIvaN,ValIvaN,ValI,TxIvaI,ValIvaI,ValR,TxIvaR,ValIvaR,ValIse,CPar,Estado,IDRsMov,CMIIva,ValTot)"
            sSql += " VALUES "
            ' IdDoc, CPar, Estado and IDRsMov go through SqlNumero unquoted, so a DBNull there is
            ' written as NULL, while a DBNull in a text column becomes '' instead.
            sSql += "(" & SqlNumero(rwIn.Item("IdDoc")) & " ,"
            sSql += "'" & SqlTexto(rwIn.Item("CIFis")) & "' ,"
            sSql += "'" & SqlTexto(rwIn.Item("TDoc")) & "' ,"
            sSql += "'" & SqlTexto(rwIn.Item("NDoc")) & "' ,"

            ' The date is sent as quoted text built with the pattern yyyy-MM-dd HH:mm:ss, so the
            ' year comes first.
            sSql += "'" & SqlTexto(Format(rwIn.Item("Data"), "yyyy-MM-dd HH:mm:ss")) & "' ,"

            sSql += "'" & SqlTexto(rwIn.Item("Nome")) & "' ,"
            ' Amounts and rates are sent as quoted text with any comma turned into a dot, so a
            ' value that converts to the string 12,5 goes in as '12.5'; the database converts that
            ' text to the column type.
            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValN"), ",", ".")) & "', "
            sSql += "'" & SqlTexto(Replace(rwIn.Item("TxIvaN"), ",", ".")) & "', "
            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValIvaN"), ",", ".")) & "', "

            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValI"), ",", ".")) & "', "
            sSql += "'" & SqlTexto(Replace(rwIn.Item("TxIvaI"), ",", ".")) & "', "
            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValIvaI"), ",", ".")) & "', "

            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValR"), ",", ".")) & "', "
            sSql += "'" & SqlTexto(Replace(rwIn.Item("TxIvaR"), ",", ".")) & "', "
            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValIvaR"), ",", ".")) & "', "

            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValIse"), ",", ".")) & "', "

            sSql += "" & SqlNumero(rwIn.Item("CPar")) & " ,"
            sSql += "" & SqlNumero(rwIn.Item("Estado")) & " ,"
            sSql += "" & SqlNumero(rwIn.Item("IDRsMov")) & " ,"
            sSql += "'" & SqlTexto(rwIn.Item("CMIIva")) & "' ,"
            ' ValTot follows the same comma-to-dot rule and closes the VALUES list.
            sSql += "'" & SqlTexto(Replace(rwIn.Item("ValTot"), ",", ".")) & "') "
            sqlLista.Add(sSql)
        Next

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        bRet = daFac.ExecutaSqlEmTransacao(sqlLista)
        daFac = Nothing
        Return bRet
    End Function
    Public Function ValidaMovimento(ByVal sNFis As String, ByVal sDoc As String, ByVal sNoDoc As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = "select * "
        ' Finds movements with the same CIFis, TDoc and NDoc; a non-empty result means that
        ' document is already in eFatMov.
        sSql += " from eFatMov where CIFis='" & SqlTexto(sNFis) & "' and TDoc='" & SqlTexto(sDoc) & "' and NDoc='" & SqlTexto(sNoDoc) & "'"

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function
    Public Function ExisteTabela(ByVal sTab As String) As Boolean
        Dim dt As New DataTable
        Dim sSql As String = String.Empty

        Try
            sSql = "SELECT COUNT(TABLE_CATALOG) AS Contador "
            sSql += " FROM            INFORMATION_SCHEMA.TABLES "
            ' Counts base tables in INFORMATION_SCHEMA.TABLES with exactly the given name, so
            ' views are excluded; only the database named by the connection string is searched.
            sSql += " WHERE        (TABLE_TYPE = 'BASE TABLE') AND (TABLE_NAME = '" & SqlTexto(sTab) & "')"

            Dim daCent As New Geral.AcessoDados
            daCent.ConectionString = mySession.ConnectionString.ToString
            dt = daCent.DataTable_Get(sSql)
            If dt.Rows.Count = 0 Then
                Return True
            End If
            If dt.Rows(0).Item("Contador") = 0 Then
                Return True
            End If

            Return False
        Catch ex As Exception
            dt = Nothing
            Return False
        End Try
    End Function
    Public Function GetParametros(ByVal iTipo As Int16) As DataTable
        Dim sSql As String = String.Empty
        sSql = "select *"
        ' iTipo is an Int16, so it is concatenated as a plain number.
        sSql += " from isi_IMP_Parametros where Tipo=" & iTipo & "  "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function
    ''' <summary>
    ''' Queues an UPDATE that sets Diario on every isi_IMP_Parametros row of the given Tipo; nothing
    ''' runs until the list reaches GravaemTransacao.
    ''' </summary>
    Public Function PreparaDiario_Update(ByRef sqlLista As List(Of String), ByVal iDiar As Int16, ByVal iTipo As Int16) As Boolean
        Dim sSql As String = String.Empty
        sSql = "Update isi_IMP_Parametros set Diario=" & iDiar & " where Tipo=" & iTipo & " "
        sqlLista.Add(sSql)

        Return True
    End Function

    ''' <summary>
    ''' Queues an INSERT for a row that carries only Tipo and Diario, with every text column empty
    ''' and TpDoc set to 0.
    ''' </summary>
    Public Function PreparaDiario_Insere(ByRef sqlLista As List(Of String), ByVal iDiar As Int16, ByVal iTipo As Int16) As Boolean
        Dim sSql As String = String.Empty
        sSql = " INSERT INTO [dbo].[isi_IMP_Parametros]"
        sSql += " ([Tipo], [Diario], [CC], [CCusto], [Sigla], [TpDoc], [ContaTerc], [ContaCompras], [IvaLiq], [IvaDed])"
        sSql += "VALUES ("
        sSql += " " & iTipo & ", " & iDiar & ",'','','',0,'','','','') "
        sqlLista.Add(sSql)

        Return True
    End Function

    Public Function PreparaDoc_Inserir(ByVal dtIn As DataTable, ByRef sqlLista As List(Of String)) As Boolean
        Dim sSql As String = String.Empty
        For Each rwIn As DataRow In dtIn.Rows
            sSql = " INSERT INTO [dbo].[isi_IMP_Parametros]"
            sSql += " ([Tipo], [Diario], [CC], [CCusto], [Sigla], [TpDoc], [ContaTerc], [ContaCompras], [IvaLiq], [IvaDed])"
            sSql += "VALUES ("
            ' Diario is fixed at 0 and CC and CCusto at '' here, so these rows carry only document
            ' settings; Tipo and TpDoc come from each row through SqlNumero.
            sSql += " " & SqlNumero(rwIn.Item("Tipo")) & ", 0,'','','" & SqlTexto(rwIn.Item("Sigla")) & "'," & SqlNumero(rwIn.Item("TpDoc")) & ",'" & SqlTexto(rwIn.Item("ContaTerc")) & "','" & SqlTexto(rwIn.Item("ContaCompras")) & "','" & SqlTexto(rwIn.Item("IvaLiq")) & "','" & SqlTexto(rwIn.Item("IvaDed")) & "') "
            sqlLista.Add(sSql)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Each row of dtIn yields its own UPDATE, filtered only by iTipo. With two rows, both
    ''' statements hit the same records, and when they run in list order the second row's values are
    ''' the ones left.
    ''' </summary>
    Public Function PreparaDoc_Update(ByVal dtIn As DataTable, ByRef sqlLista As List(Of String), ByVal iTipo As Int16) As Boolean
        Dim sSql As String = String.Empty
        For Each rwIn As DataRow In dtIn.Rows
            sSql = "Update isi_IMP_Parametros set Sigla='" & SqlTexto(rwIn.Item("Sigla")) & "', TpDoc=" & SqlNumero(rwIn.Item("TpDoc")) & ",ContaTerc='" & SqlTexto(rwIn.Item("ContaTerc")) & "', ContaCompras='" & SqlTexto(rwIn.Item("ContaCompras")) & "', "
            sSql += " IvaLiq='" & SqlTexto(rwIn.Item("IvaLiq")) & "', IvaDed='" & SqlTexto(rwIn.Item("IvaDed")) & "' where Tipo=" & iTipo & " "
            sqlLista.Add(sSql)
        Next

        Return True
    End Function
    ''' <summary>
    ''' Queues a DELETE of every isi_IMP_Parametros row with this Tipo, whatever its Diario, CC or
    ''' document columns hold.
    ''' </summary>
    Public Function PreparaCC_Anular(ByRef sqlLista As List(Of String), ByVal iTipo As Int16) As Boolean
        Dim sSql As String = String.Empty
        sSql = "Delete from  isi_IMP_Parametros "
        sSql += " where Tipo=" & iTipo & " "
        sqlLista.Add(sSql)
        Return True
    End Function

    ''' <summary>
    ''' Each row gives one INSERT, with CC and CCusto taken from the row and every other column
    ''' blank or 0. Queued after PreparaCC_Anular in the same list, these inserts replace the rows
    ''' of that Tipo.
    ''' </summary>
    Public Function PreparaCC_Inserir(ByVal dtIn As DataTable, ByRef sqlLista As List(Of String), ByVal iTipo As Int16) As Boolean
        Dim sSql As String = String.Empty
        For Each rwIn As DataRow In dtIn.Rows
            sSql = " INSERT INTO [dbo].[isi_IMP_Parametros]"
            sSql += " ([Tipo], [Diario], [CC], [CCusto], [Sigla], [TpDoc], [ContaTerc], [ContaCompras], [IvaLiq], [IvaDed])"
            sSql += "VALUES ("
            sSql += " " & iTipo & ", 0,'" & SqlTexto(rwIn.Item("CC")) & "','" & SqlTexto(rwIn.Item("CCusto")) & "','',0,'','','','') "
            sqlLista.Add(sSql)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Runs the statements collected by the Prepara methods in one call to ExecutaSqlEmTransacao
    ''' and returns its result.
    ''' </summary>
    Public Function GravaemTransacao(ByVal sqlLista As List(Of String)) As Boolean
        Dim bRet As Boolean = False

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        bRet = daFac.ExecutaSqlEmTransacao(sqlLista)
        daFac = Nothing
        Return bRet
    End Function

    Public Function LerCC_Param(ByVal sCC As String, ByVal iTipo As Int16) As DataTable
        Dim sSql As String = String.Empty
        sSql = "select *"
        ' Both CC and Tipo must match.
        sSql += " from isi_IMP_Parametros where CC='" & SqlTexto(sCC) & "' and Tipo=" & iTipo & "  "

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function

    Public Function ValidaMovimento_B(ByVal sTpDocSage As String, ByVal sNDoc As String, ByVal sData As String) As DataTable
        Dim sSql As String = String.Empty
        sSql = " Select * "
        sSql += " From LnMov "
        ' SQL Server style 102 reads yyyy.mm.dd, so sData must give year, month and day joined by
        ' dots. The match is exact, so a stored time other than midnight does not match.
        sSql += " where  TDoc='" & SqlTexto(sTpDocSage) & "' and NDoc='" & SqlTexto(sNDoc) & "' and Data = Convert(DateTime, '" & SqlTexto(sData) & "', 102)"

        Dim daFac As New Geral.AcessoDados
        daFac.ConectionString = mySession.ConnectionString.ToString
        Dim dt As DataTable = daFac.DataTable_Get(sSql)
        daFac = Nothing
        Return dt
    End Function

End Class

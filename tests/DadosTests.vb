''' <summary>
''' Checks the data-access classes against a database that Base.Preparar resets and can seed with
''' the given SQL. The first test writes e-invoice registry rows with GravaEFatura and reads them
''' back by IdDoc and by NIF, type and number. It also shows that a batch with one failing row
''' writes nothing. The second test seeds parameter, third-party, account and movement rows, then
''' checks that each reader of Cl_Dados and Cl_RecPag returns the column its query names.
''' </summary>
Public Class DadosTests
    ''' <summary>
    ''' Builds a complete registry row so the insert has a value for every column. VAT is 23% of the
    ''' net value, rounded with Math.Round's default to-even rule: 100.5 gives 23.115, stored as
    ''' 23.12, so ValTot is 123.62.
    ''' </summary>
    Private Shared Function Fatura(ByVal dt As DataTable, ByVal lId As Long, ByVal sNif As String, ByVal sNome As String, ByVal dValor As Decimal) As DataRow
        Dim dr As DataRow = dt.NewRow()
        dr("IdDoc") = lId : dr("CIFis") = sNif : dr("TDoc") = "FT" : dr("NDoc") = "FT A/" & lId : dr("Data") = New Date(2026, 3, 5)
        dr("Nome") = sNome : dr("ValN") = dValor : dr("TxIvaN") = 23 : dr("ValIvaN") = Math.Round(dValor * 0.23D, 2)
        For Each sCampo As String In {"ValI", "TxIvaI", "ValIvaI", "ValR", "TxIvaR", "ValIvaR", "ValIse", "CPar", "Estado", "IDRsMov"}
            dr(sCampo) = 0
        Next
        dr("CMIIva") = "" : dr("ValTot") = dValor + dr("ValIvaN")
        Return dr
    End Function

    <Fact>
    Public Sub GravaEFaturaEscreveTudoOuNadaELeDeVolta()
        Base.Preparar()
        Dim oDados As New Cl_Dados
        Assert.Equal(0L, oDados.LerIdDoceFat().Rows(0)("N"))
        ' No row has IdDoc -1, so this yields an empty table with the registry's columns, ready
        ' for new rows.
        Dim dt As DataTable = oDados.LerRegistoeFatura(-1)
        dt.Rows.Add(Fatura(dt, 12, "501234567", "Quinta d'Ouro", 100.5D))
        dt.Rows.Add(Fatura(dt, 7, "509876543", "Outro", 10D))
        ' Leaves IDRsMov null in the second row to show that GravaEFatura accepts a missing
        ' movement link.
        dt.Rows(1)("IDRsMov") = DBNull.Value
        Assert.True(oDados.GravaEFatura(dt))

        Dim dr As DataRow = oDados.LerRegistoeFatura(12).Rows(0)
        Assert.Equal("501234567 FT FT A/12 2026-03-05 Quinta d'Ouro 100,50 23,00 23,12 123,62", String.Join(" ", {dr("CIFis"), dr("TDoc"), dr("NDoc"), Format(dr("Data"), "yyyy-MM-dd"), dr("Nome"), dr("ValN"), dr("TxIvaN"), dr("ValIvaN"), dr("ValTot")}))
        Assert.Equal(12L, oDados.ValidaMovimento("501234567", "FT", "FT A/12").Rows.Cast(Of DataRow).Single()("IdDoc"))
        ' FT A/7 was stored under another NIF, so the NIF is part of the match and nothing comes
        ' back.
        Assert.Empty(oDados.ValidaMovimento("501234567", "FT", "FT A/7").Rows)
        ' After writing ids 12 and then 7, it reports 7, not the larger 12.
        Assert.Equal(7L, oDados.LerIdDoceFat().Rows(0)("N"))

        ' A row that fails (IdDoc 12 is there already) leaves the others unwritten.
        dt = oDados.LerRegistoeFatura(-1)
        dt.Rows.Add(Fatura(dt, 3, "501234567", "Nova", 1D))
        dt.Rows.Add(Fatura(dt, 12, "501234567", "Repetida", 1D))
        Assert.False(oDados.GravaEFatura(dt))
        Assert.Empty(oDados.LerRegistoeFatura(3).Rows)
    End Sub

    <Fact>
    Public Sub AsLeiturasDevolvemOQueOSeuSqlPede()
        Base.Preparar("INSERT INTO ParEmp VALUES ('Empresa', 'Calvitor, Lda'), ('AnoP', '2026')",
                      "INSERT INTO Terce VALUES ('501234567', 'Fornecedor A')", "INSERT INTO TerEFat VALUES ('501234567', 'Fornecedor A (e-fatura)')",
                      "INSERT INTO Conta (Cntb, CConta, Descr) VALUES ('G', '221', 'Fornecedores')", "INSERT INTO RsMov (NReg, DR, NInt, TDoc1, NDoc1) VALUES (1, 3, 1, 2, 'F1')")
        Dim oDados As New Cl_Dados
        Dim oRecPag As New Cl_RecPag
        Assert.Equal("Calvitor, Lda", oDados.LerNomeEmpresa().Rows(0)("Valor"))
        Assert.Equal("2026", oDados.LerAnoProc().Rows(0)("Valor"))
        Assert.Equal("Fornecedor A", oDados.LerTerceiro("501234567").Rows(0)("Nome"))
        Assert.Equal("Fornecedor A (e-fatura)", oDados.LerTerEFat("501234567").Rows(0)("Nome"))
        Assert.Empty(oDados.LerTerceiro("999999990").Rows)
        Assert.Equal("Fornecedor A", oRecPag.LerTerceiro("501234567").Rows(0)("Nome"))
        Assert.Equal("Fornecedores", oRecPag.LerContaTrans("221").Rows(0)("Descrição"))
        ' The arguments are matched against DR, TDoc1 and NDoc1 of the seeded RsMov row, so only
        ' document F1 finds it.
        Assert.Single(oRecPag.LerExisteCab(3, 2, "F1").Rows)
        Assert.Empty(oRecPag.LerExisteCab(3, 2, "F2").Rows)
    End Sub
End Class

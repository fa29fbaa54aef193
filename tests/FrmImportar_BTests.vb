''' <summary>
''' Tests FrmImportar_B, which loads a sheet of purchase documents, checks each one against the rows
''' stored in isi_IMP_Parametros and posts each document as a four-line entry. Preparar resets the
''' database with Dados, has the form create its parameter table, and only then runs the given
''' parameter inserts, which need that table. The tests cover the missing-journal warning, the
''' entries and cost-centre totals written, the handling of already imported, repeated and invalid
''' documents, and a load refused for lack of invoice parameters.
''' </summary>
Public Class FrmImportar_BTests
    ' A journal, the document types, accounts and a cost centre, and the parameters: the journal,
    ' the invoice (FA) and credit-note (AV) settings and the old cost-centre code A1 for CC1.
    Private Shared ReadOnly Dados() As String = {
        "INSERT INTO DrLan VALUES (1, 'Diário de Compras', 'C')",
        "INSERT INTO TpDoc VALUES (1, 'Fatura'), (2, 'Nota de crédito')",
        "INSERT INTO Conta (Cntb, CConta, Descr) VALUES ('G', '221', 'Fornecedores'), ('G', '311', 'Compras'), ('G', '2431', 'IVA dedutível'), ('G', '2432', 'IVA liquidado')",
        "INSERT INTO CenCu (Cntb, TCeCu, CCeCu, Descr) VALUES ('G', 1, 'CC1', 'Centro 1')"}
    ''' <summary>
    ''' Columns follow the order the parameter test reads: Tipo, Diario, CC, CCusto, Sigla, TpDoc,
    ''' ContaTerc, ContaCompras, IvaLiq, IvaDed. Tipo 0 holds the journal, Tipo 3 maps A1 to CC1,
    ''' and Tipos 1 and 2 give the sigla, document type and four accounts for FA and AV.
    ''' </summary>
    Private Shared ReadOnly Parametros() As String = {
        "INSERT INTO isi_IMP_Parametros VALUES (0, 1, '', '', '', 0, '', '', '', ''), (3, 0, 'A1', 'CC1', '', 0, '', '', '', '')",
        "INSERT INTO isi_IMP_Parametros VALUES (1, 0, '', '', 'FA', 1, '221', '311', '2432', '2431'), (2, 0, '', '', 'AV', 2, '221', '311', '2432', '2431')"}

    Private Shared ReadOnly Cabecalho As Object() = {"NoDoc", "Tipo", "Data", "CC", "Fornecedor", "NIF", "Base", "Valor", "Obs", "Ref"}

    ''' <summary>
    ''' Only NoDoc, Tipo, Data, CC, Valor and Ref are filled; Fornecedor, NIF, Base and Obs stay
    ''' empty.
    ''' </summary>
    Private Shared Function Documento(ByVal sNoDoc As String, ByVal sTipo As String, ByVal sData As String, ByVal sCC As String, ByVal dValor As Double, Optional ByVal sRef As String = Nothing) As Object()
        Return {sNoDoc, sTipo, sData, sCC, Nothing, Nothing, Nothing, dValor, Nothing, sRef}
    End Function

    Private Shared Sub Preparar(ParamArray sqls() As String)
        Base.Preparar(Dados)
        Call New FrmImportar_B().CriarTabelas()
        Base.Executar(sqls)
    End Sub

    Private Shared Function Linhas(ByVal sSql As String) As IEnumerable(Of String)
        Return Base.Ler(sSql).Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray))
    End Function

    <Fact>
    Public Sub AbrirSemParametrosCriaATabelaEAvisaQueFaltaODiario()
        Base.Preparar()
        ' Opening the form alone creates the parameter table; the count below would fail on a
        ' missing table, and it finds the table empty.
        Using oEcra As New Ecra, f As New FrmImportar_B
            f.Show()
            Assert.Equal({"Falta parametrizar o Diário!"}, oEcra.Mensagens)
        End Using
        Assert.Equal(0L, Base.Valor("SELECT COUNT(*) FROM isi_IMP_Parametros"))
    End Sub

    <Fact>
    Public Sub GerarLancaCadaFaturaENotaDeCreditoEmQuatroLinhas()
        Preparar(Parametros)
        ' F4 uses lowercase fa and no CC, and F5 has a negative value.
        Dim sLivro As String = Livro.Gravar(Cabecalho, Documento("F1", "FA", "2026-03-05", "A1", 100), Documento("N1", "AV", "2026-03-06", "A1", 50, "F1"), Documento("F4", "fa", "2026-03-07", Nothing, 10),
                                                Documento("F5", "FA", "2026-03-08", "A1", -10))
        Dim sDiario As String = ""
        Using oEcra As New Ecra(Ecra.Ficheiro(sLivro)), f As New FrmImportar_B
            oEcra.Mostrar(f, Sub()
                                 sDiario = f.Tb_Diario.Text & " " & f.Lb_Diario.Text
                                 f.Bt_Folder.PerformClick()
                             End Sub, Sub() f.BtGerar.PerformClick())
            Assert.Empty(oEcra.Mensagens)
        End Using
        Assert.Equal("1 Diário de Compras", sDiario)
        ' Valor is the base, so the entry total is 100 × 1.23 = 123 for F1 and 50 × 1.23 = 61.50
        ' for N1, equal on both sides. N1's description names the FA it refers to through Ref.
        Assert.Equal({"1 1 C FA/F1 de 05-03-2026 123,00 123,00 1 F1", "2 2 C AV/N1 de 06-03-2026 (Referente à FA F1 61,50 61,50 2 N1", "3 3 C fa/F4 de 07-03-2026 12,30 12,30 1 F4",
                      "4 4 C FA/F5 de 08-03-2026 -12,30 -12,30 1 F5"},
                     Linhas("SELECT NReg, NInt, TLan, Descr, Cntb_D, Cntb_C, TDoc1, NDoc1 FROM RsMov ORDER BY NReg"))
        ' An invoice credits 221 and debits 311 with the base, then credits 2432 and debits 2431
        ' with the 23% VAT; the credit note swaps each side. Lowercase fa is still posted as type
        ' 1, but with no CC its 311 line has TemCC False.
        Assert.Equal({"1 1 221 C 100,00 False 1 F1", "1 2 311 D 100,00 True 1 F1", "1 3 2432 C 23,00 False 1 F1", "1 4 2431 D 23,00 False 1 F1",
                      "2 1 221 D 50,00 False 2 N1", "2 2 311 C 50,00 True 2 N1", "2 3 2432 D 11,50 False 2 N1", "2 4 2431 C 11,50 False 2 N1",
                      "3 1 221 C 10,00 False 1 F4", "3 2 311 D 10,00 False 1 F4", "3 3 2432 C 2,30 False 1 F4", "3 4 2431 D 2,30 False 1 F4",
                      "4 1 221 C -10,00 False 1 F5", "4 2 311 D -10,00 True 1 F5", "4 3 2432 C -2,30 False 1 F5", "4 4 2431 D -2,30 False 1 F5"},
                     Linhas("SELECT NReg, NLin, CConta, D_C, ValM, TemCC, TDoc, NDoc FROM LnMov ORDER BY NReg, NLin"))
        Assert.Equal({"1 2 311 CC1 D 100,00", "2 2 311 CC1 C 50,00", "4 2 311 CC1 D -10,00"}, Linhas("SELECT NReg, NLin, CConta, CCeCu1, D_C, ValM FROM CCMov ORDER BY NReg"))
        ' Account 311 in CC1 sums debits of 100 + (-10) = 90 and credits of 50.
        Assert.Equal({"CC1 311 90,00 50,00"}, Linhas("SELECT CCeCu, CConta, Deb3, Cre3 FROM LnCen"))
    End Sub

    <Fact>
    Public Sub OsDocumentosJaImportadosOuRepetidosNaoSeLancamEOsErrosImpedemGerar()
        ' A movement line already holds F0 of type 1, so importing it again is caught.
        Preparar(Parametros.Concat({"INSERT INTO LnMov (NReg, NLin, TDoc, NDoc, Data) VALUES (5, 1, 1, 'F0', '2026-03-01')"}).ToArray())
        Dim sRepetidos As String = Livro.Gravar(Cabecalho, Documento("F0", "FA", "2026-03-01", "A1", 10), Documento("F1", "FA", "2026-03-05", "A1", 100), Documento("F1", "FA", "2026-03-05", "A1", 100))
        ' Z9 has no mapping, F3 has an unknown type and a date with a time, F5 has no date, and F6
        ' has no type.
        Dim sErros As String = Livro.Gravar(Cabecalho, Documento("F2", "FA", "2026-03-05", "Z9", 10), Documento("F3", "XX", "05/03/2026 10:00", "A1", 10),
                                              Documento("F5", "FA", Nothing, "A1", 10), Documento("F6", Nothing, "2026-03-05", "A1", 10))
        Dim aLinhas As New List(Of String)
        Dim bGerar As Boolean = True
        Dim Ler = Sub(f As FrmImportar_B)
                      For Each l As DataGridViewRow In f.Grid.Rows
                          aLinhas.Add(l.Cells("NoDoc").Value & " " & l.Cells("Msg").Value & " " & l.DefaultCellStyle.BackColor.Name)
                      Next
                  End Sub
        Using oEcra As New Ecra(Ecra.Ficheiro(sRepetidos, sErros)), f As New FrmImportar_B
            oEcra.Mostrar(f, Sub() f.Bt_Folder.PerformClick(),
                          Sub()
                              Ler(f)
                              f.BtGerar.PerformClick()
                          End Sub, Sub() f.Bt_Folder.PerformClick(),
                          Sub()
                              Ler(f)
                              bGerar = f.BtGerar.Enabled
                          End Sub)
            Assert.Equal({"Existem anomalias na importação!"}, oEcra.Mensagens)
        End Using
        ' Orange marks documents left out while generating is still allowed; with the red rows of
        ' the second sheet, Gerar stays disabled.
        Assert.Equal({"F0 Documento já importado Orange", "F1  0", "F1 Documento repetido Orange", "F2 CCusto Red", "F3 Data;TpDoc Red", "F5 Data Red", "F6 TpDoc Red"}, aLinhas)
        Assert.False(bGerar)
        ' The repeated F1 and the stored F0 were not posted again: F1 has the four lines of one
        ' entry, and F0 keeps only its seeded line.
        Assert.Equal({"F0 1", "F1 4"}, Linhas("SELECT NDoc, COUNT(*) FROM LnMov GROUP BY NDoc ORDER BY NDoc"))
    End Sub

    <Fact>
    Public Sub SemOsParametrosDaFaturaNadaSeCarrega()
        ' Only the journal and cost-centre rows, with no FA or AV parameters.
        Preparar(Parametros(0))
        Dim sLivro As String = Livro.Gravar(Cabecalho, Documento("F1", "FA", "2026-03-05", "A1", 100))
        Dim iLinhas As Integer = -1
        Using oEcra As New Ecra(Ecra.Ficheiro(sLivro)), f As New FrmImportar_B
            ' Packs both checks into one number: each loaded record adds 1 and an enabled Gerar
            ' adds 10, so 0 means an empty grid and a disabled button.
            oEcra.Mostrar(f, Sub() f.Bt_Folder.PerformClick(), Sub() iLinhas = f.Grid.Table.Records.Count + If(f.BtGerar.Enabled, 10, 0))
            Assert.Equal({"Deve verificar a parametrização!"}, oEcra.Mensagens)
        End Using
        Assert.Equal(0, iLinhas)
    End Sub
End Class

''' <summary>
''' Drives FrmImportar through Ecra, which is given the workbook paths the form asks for, runs the
''' listed actions on the shown form and keeps the messages raised. Each test resets the database
''' with the journals, document types, accounts, cost centre and cash-flow codes in Dados, then
''' writes a sheet with the Cabecalho columns through Livro.Gravar. The tests cover checking of the
''' journal field, how bad or unbalanced documents are reported, and what generating writes to the
''' movement, line, cost-centre, cash-flow and account-total tables.
''' </summary>
Public Class FrmImportarTests
    ' A journal, document types, accounts, a cost centre, a cash-flow code with a parent, and an
    ' entry already posted (NReg 7, NInt 4 of the journal).
    Private Shared ReadOnly Dados() As String = {
        "INSERT INTO DrLan VALUES (1, 'Diário Geral', 'N'), (2, 'Diário de Caixa', 'C')",
        "INSERT INTO TpDoc VALUES (1, 'Fatura'), (3, 'Recibo')",
        "INSERT INTO Conta (Cntb, CConta, Descr) VALUES ('G', '111', 'Caixa'), ('G', '211', 'Clientes'), ('G', '221', 'Fornecedores'), ('G', '311', 'Compras')",
        "INSERT INTO CenCu (Cntb, TCeCu, CCeCu, Descr) VALUES ('G', 1, 'CC1', 'Centro 1')",
        "INSERT INTO Caixa (CCaixa, Descr, CCaixaMae) VALUES ('F', 'Fluxos', ''), ('F1', 'Recebimentos', 'F')",
        "INSERT INTO RsMov (NReg, DR, NInt, NMes) VALUES (7, 1, 4, 2)"}

    ''' <summary>
    ''' Header row of every sheet; the data rows below give their values in this order.
    ''' </summary>
    Private Shared ReadOnly Cabecalho As Object() = {"Data", "TpDoc", "NoDoc", "Conta", "Debito", "Credito", "CCusto", "Fluxo", "Descr"}

    ' Types the code into the journal field and leaves it with Enter.
    Private Shared Function Diario(ByVal f As FrmImportar, ByVal sCodigo As String) As Action
        ' Returned as an action so it runs while the form is shown. The field is selected first so
        ' that the Enter keystroke reaches it and triggers the check made on leaving.
        Return Sub()
                   f.Tb_Diario.Text = sCodigo
                   f.Tb_Diario.Select()
                   SendKeys.Send("{ENTER}")
               End Sub
    End Function

    <Fact>
    Public Sub GerarLancaCadaDocumentoBalanceadoComOSeuRegisto()
        Base.Preparar(Dados)
        ' D1 is balanced, with cost centre CC1 on its debit; D3 debits 10 against a credit of 9;
        ' D2 is a receipt with cash-flow code F1; D4 carries negative amounts on both sides.
        Dim sLivro As String = Livro.Gravar(Cabecalho,
            {"05-03-2026", 1, "D1", "311", 100, Nothing, "CC1", Nothing, "Compra"},
            {"05-03-2026", 1, "D1", "221", Nothing, 100, Nothing, Nothing, "Compra"},
            {"07-03-2026", 1, "D3", "311", 10, Nothing, Nothing, Nothing, "Desequilibrado"},
            {"07-03-2026", 1, "D3", "221", Nothing, 9, Nothing, Nothing, "Desequilibrado"},
            {"06-03-2026", 3, "D2", "111", 50.5, Nothing, Nothing, "F1", "Recebimento"},
            {"06-03-2026", 3, "D2", "211", Nothing, 50.5, Nothing, Nothing, "Recebimento"},
            {"08-03-2026", 1, "D4", "311", -5, Nothing, Nothing, Nothing, "Estorno"},
            {"08-03-2026", 1, "D4", "221", Nothing, -5, Nothing, Nothing, "Estorno"})
        Using oEcra As New Ecra(Ecra.Ficheiro(sLivro)), f As New FrmImportar
            oEcra.Mostrar(f, Diario(f, "1"), Sub() f.Bt_Folder.PerformClick(),
                          Sub()
                              Assert.True(f.BtGerar.Enabled)
                              f.BtGerar.PerformClick()
                          End Sub,
                          Sub()
                              Assert.Equal("", f.Tb_Diario.Text)
                              Assert.False(f.Grid.Visible)
                          End Sub)
            ' Only D3 is reported, and the checks below show that D1, D2 and D4 were still posted,
            ' so an unbalanced document is skipped rather than stopping the run.
            Assert.Equal({"D3 - Documento não Balanceado" & vbCrLf}, oEcra.Mensagens)
        End Using

        ' NReg continues from the seeded 7 and NInt from that journal's 4, giving 8/5, 9/6 and
        ' 10/7; NMes 3 comes from the March dates.
        Dim dt As DataTable = Base.Ler("SELECT NReg, NInt, NMes, TLan, Descr, Cntb_D, TDoc1, NDoc1 FROM RsMov WHERE NReg > 7 ORDER BY NReg")
        Assert.Equal({"8 5 3 N Compra 100,00 1 D1", "9 6 3 N Recebimento 50,50 3 D2", "10 7 3 N Estorno -5,00 1 D4"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
        dt = Base.Ler("SELECT NReg, NLin, CConta, D_C, ValM, TemCC, NDoc FROM LnMov ORDER BY NReg, NLin")
        ' TemCC is True only on the debit line of D1, the one row that named a cost centre.
        Assert.Equal({"8 1 311 D 100,00 True D1", "8 2 221 C 100,00 False D1", "9 1 111 D 50,50 False D2", "9 2 211 C 50,50 False D2", "10 1 311 D -5,00 False D4", "10 2 221 C -5,00 False D4"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join(" ", r.ItemArray)))
        ' Account 311 gets 100 + (-5) = 95 as a debit and 221 the same as a credit, so a negative
        ' amount lowers the total rather than moving to the other side. These strings are built by
        ' the server and use a point, while the row values above pass through the client's culture
        ' and show a comma.
        Assert.Equal("111 50.50 0.00; 211 0.00 50.50; 221 0.00 95.00; 311 95.00 0.00", Base.Valor("SELECT GROUP_CONCAT(CConta, ' ', Deb3, ' ', Cre3 ORDER BY CConta SEPARATOR '; ') FROM Conta"))
        Assert.Equal("8 1 311 CC1 D 100.00", Base.Valor("SELECT CONCAT_WS(' ', NReg, NLin, CConta, CCeCu1, D_C, ValM) FROM CCMov"))
        Assert.Equal(100D, CDec(Base.Valor("SELECT Deb3 FROM LnCen WHERE CCeCu = 'CC1' AND CConta = '311'")))
        Assert.Equal(100D, CDec(Base.Valor("SELECT Deb3 FROM CenCu WHERE CCeCu = 'CC1'")))
        ' Only the line with a flow code gets a cash-flow movement, with E_S set to E.
        Assert.Equal("9 1 F1 E 50.50", Base.Valor("SELECT CONCAT_WS(' ', NReg, NLin, CCaixa, E_S, ValM) FROM CxMov"))
        ' The 50.50 is added to F1 and also to its parent F.
        Assert.Equal("F 50.50; F1 50.50", Base.Valor("SELECT GROUP_CONCAT(CCaixa, ' ', Ent3 ORDER BY CCaixa SEPARATOR '; ') FROM Caixa"))

        ' A row with an optional type left empty is written, with NULL there.
        dt = New Cl_RecPag().LerMovimentoCC(-1)
        dt.Rows.Add(11, 1, 1, 3, "G", "311", 1, "CC1", DBNull.Value, "", DBNull.Value, "", DBNull.Value, "", 5, "e", 5, "D", 100)
        Assert.True(New Cl_RecPag().GravaMovimentoCC(dt))
    End Sub

    <Fact>
    Public Sub ODiarioEVerificadoAoSairComEnterOuEscolhidoNaLista()
        Base.Preparar(Dados)
        ' Row indices picked each time the journal list opens: row 1 first, then row 0.
        Dim linhas As New Queue(Of Integer)({1, 0})
        Dim sDescricoes As New List(Of String)
        Using oEcra As New Ecra(Sub(l)
                                    Dim g As DataGridView = DirectCast(l, Lista).Grelha
                                    g.CurrentCell = g.Rows(linhas.Dequeue()).Cells(0)
                                    SendKeys.Send("{ENTER}")
                                End Sub), f As New FrmImportar
            ' Nine is unknown, so the description stays empty, and an empty code is refused. Code
            ' 1 shows its description. The button opens the list, where picking row 1 fills code
            ' 2. Ctrl+L in the field opens the list again, and row 0 gives code 1.
            oEcra.Mostrar(f, Diario(f, "9"), Sub() sDescricoes.Add(f.Lb_Diario.Text),
                          Diario(f, ""), Diario(f, "1"), Sub() sDescricoes.Add(f.Lb_Diario.Text),
                          Sub() f.Bt_Diario.PerformClick(), Sub() sDescricoes.Add(f.Tb_Diario.Text & " " & f.Lb_Diario.Text),
                          Sub()
                              f.Tb_Diario.Select()
                              SendKeys.Send("^l")
                          End Sub, Sub() sDescricoes.Add(f.Tb_Diario.Text & " " & f.Lb_Diario.Text))
            Assert.Equal({"O Diário indicado não existe!", "O Diário é obrigatório!"}, oEcra.Mensagens)
        End Using
        Assert.Equal({"", "Diário Geral", "2 Diário de Caixa", "1 Diário Geral"}, sDescricoes)
    End Sub

    <Fact>
    Public Sub OLivroPedeODiarioEConteudo()
        Base.Preparar(Dados)
        Dim sLivro As String = Livro.Gravar(Cabecalho)
        Using oEcra As New Ecra(Ecra.Ficheiro(sLivro, sLivro)), f As New FrmImportar
            ' A code typed and not left with Enter is checked when the file is asked for.
            oEcra.Mostrar(f, Sub() f.Bt_Folder.PerformClick(),
                          Sub()
                              f.Tb_Diario.Text = "9"
                              f.Bt_Folder.PerformClick()
                          End Sub, Diario(f, "1"), Sub() f.Bt_Folder.PerformClick())
            Assert.Equal({"Confira os campos de input!", "O Diário indicado não existe!", "Excel sem conteúdo!"}, oEcra.Mensagens)
            ' The journal field ends empty although 1 was accepted before the last load.
            Assert.Equal("", f.Tb_Diario.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UmaLinhaComAnomaliasFicaAVermelhoENadaSeGera()
        Base.Preparar(Dados)
        ' The second row breaks every checked field: a dotted date, document type 2 absent from
        ' TpDoc, account 999, a non-numeric debit, and the unknown codes CC9 and F9.
        Dim sLivro As String = Livro.Gravar(Cabecalho,
            {"05-03-2026", 1, "D1", "311", 100, Nothing, Nothing, Nothing, "Compra"},
            {"2026.03.05", 2, "D1", "999", "1x", Nothing, "CC9", "F9", "Compra"})
        Dim bGerar As Boolean = True
        Dim aLinhas As New List(Of String)
        Using oEcra As New Ecra(Ecra.Ficheiro(sLivro)), f As New FrmImportar
            oEcra.Mostrar(f, Diario(f, "1"), Sub() f.Bt_Folder.PerformClick(),
                          Sub()
                              bGerar = f.BtGerar.Enabled
                              f.BtGerar.PerformClick()
                              For Each l As DataGridViewRow In f.Grid.Rows
                                  aLinhas.Add(l.Cells("Msg").Value & " " & l.DefaultCellStyle.BackColor.Name & " " & l.DefaultCellStyle.ForeColor.Name)
                              Next
                          End Sub)
            Assert.Equal({"Existem anomalias na importação!"}, oEcra.Mensagens)
        End Using
        Assert.False(bGerar)
        ' The valid row has no message and unset colours, whose names read 0. The other lists its
        ' faulty fields separated by semicolons, shown in white on red.
        Assert.Equal({" 0 0", "Data;Conta;Valor Débito;TpDoc;CCusto;Fluxo caixa Red White"}, aLinhas)
        Assert.Equal(0L, Base.Valor("SELECT COUNT(*) FROM LnMov"))
    End Sub

    <Fact>
    Public Sub ANumeracaoMensalComecaEmMesVezes100000Mais1()
        ' Turns on monthly numbering and moves the existing entry to NInt 300004 in month 3.
        Base.Preparar(Dados.Concat({"INSERT INTO ParEmp VALUES ('NIntMensal', '1')", "UPDATE RsMov SET NInt = 300004, NMes = 3"}).ToArray())
        Dim sLivro As String = Livro.Gravar(Cabecalho,
            {"05-03-2026", 1, "D1", "311", 100, Nothing, Nothing, Nothing, "Março"},
            {"05-03-2026", 1, "D1", "221", Nothing, 100, Nothing, Nothing, "Março"},
            {"02-04-2026", 1, "D2", "311", 20, Nothing, Nothing, Nothing, "Abril"},
            {"02-04-2026", 1, "D2", "221", Nothing, 20, Nothing, Nothing, "Abril"})
        Using oEcra As New Ecra(Ecra.Ficheiro(sLivro)), f As New FrmImportar
            oEcra.Mostrar(f, Diario(f, "1"), Sub() f.Bt_Folder.PerformClick(), Sub() f.BtGerar.PerformClick())
        End Using
        ' March continues from 300004 to 300005; April has no entry yet, so it starts at 4 ×
        ' 100000 + 1 = 400001.
        Assert.Equal("8 300005 3; 9 400001 4", Base.Valor("SELECT GROUP_CONCAT(NReg, ' ', NInt, ' ', NMes ORDER BY NReg SEPARATOR '; ') FROM RsMov WHERE NReg > 7"))
    End Sub

    <Fact>
    Public Sub CancelarLimpaEoSairFecha()
        Base.Preparar(Dados)
        Dim sLivro As String = Livro.Gravar(Cabecalho, {"05-03-2026", 1, "D1", "311", 0, Nothing, Nothing, Nothing, "Compra"})
        Using oEcra As New Ecra(Ecra.Ficheiro(sLivro)), f As New FrmImportar
            oEcra.Mostrar(f, Diario(f, "1"), Sub() f.Bt_Folder.PerformClick(), Sub() f.btCancGerar.PerformClick(),
                          Sub()
                              Assert.Equal("", f.Tb_Folder.Text)
                              ' Cancelling clears the file name, hides the grid and disables
                              ' Gerar, and nothing is posted.
                              Assert.False(f.Grid.Visible Or f.BtGerar.Enabled)
                              f.Bt_sair.PerformClick()
                          End Sub, Sub() Assert.False(f.Visible))
        End Using
        Assert.Equal(0L, Base.Valor("SELECT COUNT(*) FROM LnMov"))
    End Sub
End Class

''' <summary>
''' Checks that FrmParametros_B saves the journal, the invoice and credit-note fields and the
''' cost-centre grid to isi_IMP_Parametros, and shows them again when reopened. It also checks that
''' a second confirmation replaces the stored rows with the edited values. Parametros flattens the
''' table into one string for comparison.
''' </summary>
Public Class FrmParametros_BTests
    ' Types a value into a cell of the grid's row, the new row at the end included.
    Private Shared Sub Escrever(ByVal g As DataGridView, ByVal iLinha As Integer, ByVal sColuna As String, ByVal sValor As String)
        ' Selects the cell, edits its text and marks it dirty before EndEdit so the value is
        ' committed. Writing on the new row at the end adds another row after it.
        g.CurrentCell = g.Rows(iLinha).Cells(sColuna)
        g.BeginEdit(True)
        g.EditingControl.Text = sValor
        g.NotifyCurrentCellDirty(True)
        g.EndEdit()
    End Sub

    Private Shared Function Parametros() As String
        ' Each row gives ten bar-separated fields, ordered by Tipo and CC. Empty columns show as
        ' nothing between bars, whereas CONCAT_WS would leave out a NULL field altogether.
        Return Base.Valor("SELECT GROUP_CONCAT(CONCAT_WS('|', Tipo, Diario, CC, CCusto, Sigla, TpDoc, ContaTerc, ContaCompras, IvaLiq, IvaDed) ORDER BY Tipo, CC SEPARATOR '; ') FROM isi_IMP_Parametros")
    End Function

    <Fact>
    Public Sub ConfirmarGravaOsParametrosQueVoltamAAparecer()
        Base.Preparar()
        Call New FrmImportar_B().CriarTabelas()
        Using oEcra As New Ecra, f As New FrmParametros_B
            oEcra.Mostrar(f, Sub()
                                 f.Tb_Diario.Text = "1"
                                 f.Tb_SiglaFat.Text = "FA" : f.Tb_DocFat.Text = "1" : f.Tb_TercFat.Text = "221" : f.Tb_CmpFat.Text = "311" : f.Tb_LiqFat.Text = "2432" : f.Tb_DedFat.Text = "2431"
                                 f.Tb_SiglaNC.Text = "AV" : f.Tb_DocNC.Text = "2" : f.Tb_TercNC.Text = "222" : f.Tb_CmpNC.Text = "312" : f.Tb_LiqNC.Text = "2433" : f.Tb_DedNC.Text = "2434"
                                 Escrever(f.Grid, 0, "CC", "A1")
                                 Escrever(f.Grid, 0, "CCusto", "CC1")
                                 Escrever(f.Grid, 1, "CC", "A2")
                                 Escrever(f.Grid, 1, "CCusto", "CC2")
                                 f.Bt_Conf.PerformClick()
                             End Sub)
        End Using
        ' One row each for Tipo 0, 1 and 2, and one Tipo 3 row per grid line.
        Assert.Equal("0|1||||0||||; 1|0|||FA|1|221|311|2432|2431; 2|0|||AV|2|222|312|2433|2434; 3|0|A1|CC1||0||||; 3|0|A2|CC2||0||||", Parametros())

        Dim sMostrados As String = ""
        Using oEcra As New Ecra, f As New FrmParametros_B
            oEcra.Mostrar(f, Sub()
                                 sMostrados = String.Join(" ", f.Tb_Diario.Text, f.Tb_SiglaFat.Text, f.Tb_DocFat.Text, f.Tb_TercFat.Text, f.Tb_CmpFat.Text, f.Tb_LiqFat.Text, f.Tb_DedFat.Text,
                                                          f.Tb_SiglaNC.Text, f.Tb_DocNC.Text, f.Tb_TercNC.Text, f.Tb_CmpNC.Text, f.Tb_LiqNC.Text, f.Tb_DedNC.Text,
                                                          String.Join(",", f.Grid.Table.Records.Select(Function(r) r.GetValue("CC") & ">" & r.GetValue("CCusto"))))
                                 f.Tb_Diario.Text = "2"
                                 f.Tb_TercFat.Text = "2211"
                                 Escrever(f.Grid, 0, "CCusto", "CC3")
                                 f.Bt_Conf.PerformClick()
                             End Sub)
        End Using
        Assert.Equal("1 FA 1 221 311 2432 2431 AV 2 222 312 2433 2434 A1>CC1,A2>CC2", sMostrados)
        ' Still five rows: the changed journal, supplier account and CC3 replace the earlier
        ' values instead of adding rows.
        Assert.Equal("0|2||||0||||; 1|0|||FA|1|2211|311|2432|2431; 2|0|||AV|2|222|312|2433|2434; 3|0|A1|CC3||0||||; 3|0|A2|CC2||0||||", Parametros())
    End Sub
End Class

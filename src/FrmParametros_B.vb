' Lets the user view and edit stored parameters. On load it reads four groups from oDados through
' GetParametros with codes 0 to 3: the code 0 group fills the diary box, codes 1 and 2 fill the
' Fat and NC sets of boxes, and code 3 fills a grid of CC/CCusto pairs. The grid is bound to the
' shared DataTable myParam, which CriaDT replaces with an empty instance, so CriaDT must run
' before rows are added or the grid is rebound. Confirming gathers SQL strings for every group
' into one list, runs them through GravaemTransacao and then closes the form.
Imports System.ComponentModel
Imports Syncfusion.Windows.Forms.Grid

Public Class FrmParametros_B
    ''' <summary>
    ''' Shared by loading and confirming: it supplies every read and builds every SQL string.
    ''' </summary>
    Dim oDados As New Cl_Dados
    ''' <summary>
    ''' Replaced by a new instance on each CriaDT call, so the grid only shows it after
    ''' ActGrelhaCampos rebinds.
    ''' </summary>
    Dim myParam As DataTable
    Dim myQueroSair As Boolean = False

    Private Sub FrmParametros_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Integer division centres the form in the working area, e.g. height 1040 and form height
        ' 400 give Top = 520 - 200 = 320.
        Me.Top = My.Computer.Screen.WorkingArea.Height \ 2 - Me.Height \ 2
        Me.Left = My.Computer.Screen.WorkingArea.Width \ 2 - Me.Width \ 2
        Me.KeyPreview = True
        CarregaParametros()
    End Sub

    Sub Limpar()

    End Sub

    Sub CarregaParametros()
        ' Only the first row of each group is used; an empty result leaves the text boxes as they
        ' are.
        Dim sds As DataTable = oDados.GetParametros(0)
        If sds.Rows.Count > 0 Then
            Me.Tb_Diario.Text = sds.Rows(0)("Diario")
        End If

        ' Codes 1 and 2 share one column layout and differ only in which set of text boxes they
        ' fill.
        sds = oDados.GetParametros(1)
        If sds.Rows.Count > 0 Then
            Me.Tb_SiglaFat.Text = sds.Rows(0)("Sigla")
            Me.Tb_DocFat.Text = sds.Rows(0)("TpDoc")
            Me.Tb_TercFat.Text = sds.Rows(0)("ContaTerc")
            Me.Tb_CmpFat.Text = sds.Rows(0)("ContaCompras")
            Me.Tb_LiqFat.Text = sds.Rows(0)("IvaLiq")
            Me.Tb_DedFat.Text = sds.Rows(0)("IvaDed")
        End If

        sds = oDados.GetParametros(2)
        If sds.Rows.Count > 0 Then
            Me.Tb_SiglaNC.Text = sds.Rows(0)("Sigla")
            Me.Tb_DocNC.Text = sds.Rows(0)("TpDoc")
            Me.Tb_TercNC.Text = sds.Rows(0)("ContaTerc")
            Me.Tb_CmpNC.Text = sds.Rows(0)("ContaCompras")
            Me.Tb_LiqNC.Text = sds.Rows(0)("IvaLiq")
            Me.Tb_DedNC.Text = sds.Rows(0)("IvaDed")
        End If

        sds = oDados.GetParametros(3)
        ' Gives a fresh empty table before copying, keeping only the CC and CCusto columns of each
        ' code 3 row.
        CriaDT()
        If sds.Rows.Count > 0 Then
            For Each dr As DataRow In sds.Rows
                Dim auxRow As DataRow = myParam.NewRow
                auxRow("CC") = dr("CC")
                auxRow("CCusto") = dr("CCusto")
                myParam.Rows.Add(auxRow)
            Next
        End If
        ' All three flags are True, so the user can add, delete and edit mapping rows directly in
        ' the grid.
        ActGrelha(True, True, True)
        ActGrelhaCampos()
    End Sub

    Sub CriaDT()
        'Preparar a estrutura da DT que vou alimentar a Grelha de Resultados
        myParam = New DataTable
        myParam.Columns.Add("CC", GetType(System.String))
        myParam.Columns.Add("CCusto", GetType(System.String))
    End Sub

    Sub ActGrelha(ByVal bPodeAdicionar As Boolean, ByVal bPodeApagar As Boolean, ByVal bPodeEditar As Boolean)
        With Grid
            .GridVisualStyles = Syncfusion.Windows.Forms.GridVisualStyles.Office2007Blue
            .EnableAutoSize = True
            .Table.DefaultRecordRowHeight = 20
            .Table.DefaultColumnHeaderRowHeight = 20
            .AllowedOptimizations = Syncfusion.Grouping.EngineOptimizations.DisableCounters
            .TableOptions.ListBoxSelectionMode = SelectionMode.One
            .TableOptions.ListBoxSelectionColorOptions = Syncfusion.Windows.Forms.Grid.Grouping.GridListBoxSelectionColorOptions.OfficeColors
            .TableDescriptor.AllowEdit = bPodeEditar
            .TableDescriptor.AllowNew = bPodeAdicionar
            .TableDescriptor.AllowRemove = bPodeApagar
            .TopLevelGroupOptions.ShowCaption = False
            .BorderStyle = BorderStyle.None
        End With
    End Sub

    Sub ActGrelhaCampos()
        With Grid
            ' Clearing the source first drops the old binding before the current myParam instance
            ' is attached.
            .DataSource = Nothing
            .DataSource = myParam

            .TableOptions.AllowSelection = GridSelectionFlags.Row Or GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False

            ' These names must match the columns CriaDT creates, or the column lookups find
            ' nothing.
            .TableDescriptor.Columns("CC").Width = 170
            .TableDescriptor.Columns("CC").HeaderText = "Antigo"
            .TableDescriptor.Columns("CC").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CC").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

            .TableDescriptor.Columns("CCusto").Width = 170
            .TableDescriptor.Columns("CCusto").HeaderText = "Novo"
            .TableDescriptor.Columns("CCusto").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CCusto").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle

        End With
    End Sub

    Private Sub Bt_Sair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Sair.Click
        myQueroSair = True
        Me.Close()
    End Sub

    Private Sub FrmParametros_B_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Me.myQueroSair = True
        ' This handler never blocks closing.
        e.Cancel = False
    End Sub

    Private Sub Bt_Conf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Conf.Click
        ' Collects statements from every Prepara call in order; nothing reaches the database
        ' before GravaemTransacao.
        Dim mySQL As New List(Of String)
        Dim DTAntigo As DataTable
        Dim DR As DataRow
        Dim li, i As Int16

        'transacao com update puro
        DTAntigo = oDados.GetParametros(0)
        ' Whether a code 0 row already exists decides between the update and insert statements.
        If DTAntigo.Rows.Count > 0 Then
            oDados.PreparaDiario_Update(mySQL, TransformaEmInteiro(Me.Tb_Diario.Text), 0)
        Else
            oDados.PreparaDiario_Insere(mySQL, TransformaEmInteiro(Me.Tb_Diario.Text), 0)
        End If

        DTAntigo = oDados.GetParametros(1)
        If DTAntigo.Rows.Count > 0 Then
            ' Edits the loaded row in place so PreparaDoc_Update with code 1 works from the
            ' current values.
            DTAntigo.Rows(0)("Sigla") = Me.Tb_SiglaFat.Text
            DTAntigo.Rows(0)("TpDoc") = TransformaEmInteiro(Me.Tb_DocFat.Text)
            DTAntigo.Rows(0)("ContaTerc") = Me.Tb_TercFat.Text
            DTAntigo.Rows(0)("ContaCompras") = Me.Tb_CmpFat.Text
            DTAntigo.Rows(0)("IvaLiq") = Me.Tb_LiqFat.Text
            DTAntigo.Rows(0)("IvaDed") = Me.Tb_DedFat.Text
            oDados.PreparaDoc_Update(DTAntigo, mySQL, 1)
        Else
            ' With no stored row, a new one is built with Tipo 1, Diario 0 and empty CC/CCusto, so
            ' the table GetParametros(1) returns must carry these columns even when it has no
            ' rows.
            DR = DTAntigo.NewRow
            DR("Tipo") = 1
            DR("Diario") = 0
            DR("CC") = ""
            DR("CCusto") = ""
            DR("Sigla") = Me.Tb_SiglaFat.Text
            DR("TpDoc") = TransformaEmInteiro(Me.Tb_DocFat.Text)
            DR("ContaTerc") = Me.Tb_TercFat.Text
            DR("ContaCompras") = Me.Tb_CmpFat.Text
            DR("IvaLiq") = Me.Tb_LiqFat.Text
            DR("IvaDed") = Me.Tb_DedFat.Text
            DTAntigo.Rows.Add(DR)
            oDados.PreparaDoc_Inserir(DTAntigo, mySQL)
        End If

        DTAntigo = oDados.GetParametros(2)
        If DTAntigo.Rows.Count > 0 Then
            DTAntigo.Rows(0)("Sigla") = Me.Tb_SiglaNC.Text
            DTAntigo.Rows(0)("TpDoc") = TransformaEmInteiro(Me.Tb_DocNC.Text)
            DTAntigo.Rows(0)("ContaTerc") = Me.Tb_TercNC.Text
            DTAntigo.Rows(0)("ContaCompras") = Me.Tb_CmpNC.Text
            DTAntigo.Rows(0)("IvaLiq") = Me.Tb_LiqNC.Text
            DTAntigo.Rows(0)("IvaDed") = Me.Tb_DedNC.Text
            oDados.PreparaDoc_Update(DTAntigo, mySQL, 2)
        Else
            ' Same as the code 1 branch, but with Tipo 2 and the NC boxes.
            DR = DTAntigo.NewRow
            DR("Tipo") = 2
            DR("Diario") = 0
            DR("CC") = ""
            DR("CCusto") = ""
            DR("Sigla") = Me.Tb_SiglaNC.Text
            DR("TpDoc") = TransformaEmInteiro(Me.Tb_DocNC.Text)
            DR("ContaTerc") = Me.Tb_TercNC.Text
            DR("ContaCompras") = Me.Tb_CmpNC.Text
            DR("IvaLiq") = Me.Tb_LiqNC.Text
            DR("IvaDed") = Me.Tb_DedNC.Text
            DTAntigo.Rows.Add(DR)
            oDados.PreparaDoc_Inserir(DTAntigo, mySQL)
        End If

        DTAntigo = oDados.GetParametros(-1)
        CriaDT()
        ' Queued before PreparaCC_Inserir, so inside the transaction the code 3 statements from
        ' PreparaCC_Anular run before the inserts.
        oDados.PreparaCC_Anular(mySQL, 3)

        ' With zero grid records li is -1 and the loop is skipped, so only the PreparaCC_Anular
        ' statements are queued for code 3.
        li = Me.Grid.Table.Records.Count - 1
        For i = 0 To li
            Dim r As Syncfusion.Grouping.Record = Me.Grid.Table.Records.Item(i)
            Dim auxRow As DataRow = myParam.NewRow
            ' Values come from the grid records because CriaDT just replaced myParam with an empty
            ' table; the records still hold the user's edits.
            auxRow("CC") = r.GetValue("CC").ToString
            auxRow("CCusto") = r.GetValue("CCusto").ToString
            myParam.Rows.Add(auxRow)
        Next
        oDados.PreparaCC_Inserir(myParam, mySQL, 3)

        ' One call runs the whole list built above.
        oDados.GravaemTransacao(mySQL)

        ' Reuses the exit handler, so the form closes only after GravaemTransacao returns.
        Bt_Sair_Click(sender, e)


    End Sub
End Class

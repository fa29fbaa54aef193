''' <summary>
''' Imports accounting journal lines from the first worksheet of a spreadsheet into the journal
''' typed in Tb_Diario. The journal is checked on leaving its field, and again before a file is
''' chosen and before posting; that check also sets sTipoLan. EscolheFolder loads the sheet into
''' dtExcel, and CarregaGrelha copies it into myExcel while checking every field against lookups in
''' oRecPag, flagging bad rows in red and enabling Gerar only when no row is flagged. Gerar sets
''' iTipoNumero and calls Processar. Processar groups consecutive grid rows by NoDoc, posts each
''' balanced document through GravaMovimentos and its helpers, and collects unbalanced ones in
''' myErros, which are listed before the form is cleared.
''' </summary>
Public Class FrmImportar

    ''' <summary>
    ''' Armed by Enter, by a pick from the journal list and by DiarioValido; Tb_Diario_Validating
    ''' runs its checks only while this is True and always clears it.
    ''' </summary>
    Private bValidar As Boolean = False
    Private myQueroSair As Boolean = False
    ''' <summary>
    ''' Raw sheet contents, with the first sheet row used as column names; PreencheExcel reads its
    ''' columns by position, 0 to 8.
    ''' </summary>
    Private dtExcel As DataTable
    ''' <summary>
    ''' Checked copy of the sheet that the grid is bound to; CriaExcel replaces it on each load, and
    ''' Processar reads it back through the grid records.
    ''' </summary>
    Private myExcel As New DataTable
    ''' <summary>
    ''' Starts True in PreencheExcel and turns False as soon as any row is flagged, which keeps
    ''' BtGerar disabled for the whole file.
    ''' </summary>
    Private bGerar As Boolean
    Private bTemErros As Boolean
    ''' <summary>
    ''' Single data-access object shared by the lookups in PreencheExcel and by every read and write
    ''' done while posting.
    ''' </summary>
    Private oRecPag As New Cl_RecPag
    ''' <summary>
    ''' Rebuilt at the start of each Processar, so BtGerar_Click lists only the unbalanced documents
    ''' of the current run.
    ''' </summary>
    Private myErros As DataTable
    ''' <summary>
    ''' Third element returned by the journal check; it is only updated when the journal is
    ''' accepted, and GravaDiarioAcumulado writes it to the header's TLan.
    ''' </summary>
    Private sTipoLan As String
    ''' <summary>
    ''' Zero selects yearly header numbering in GravaDiarioAcumulado, and any other value selects
    ''' monthly numbering; BtGerar_Click reloads it before each Processar.
    ''' </summary>
    Private iTipoNumero As Int16
    Private Sub FrmImportar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form in the working area, for example a height of 1040 and a form height of
        ' 400 gives Top = 520 - 200 = 320.
        Top = My.Computer.Screen.WorkingArea.Height \ 2 - Height \ 2
        Left = My.Computer.Screen.WorkingArea.Width \ 2 - Width \ 2
        ' Lets FrmImportar_KeyDown see Enter and Escape before the focused control handles them.
        KeyPreview = True
        Limpar()
    End Sub
    ''' <summary>
    ''' Returns the form to its starting state; because Gerar is disabled here, a new file has to be
    ''' loaded and checked before anything can be posted again.
    ''' </summary>
    Public Sub Limpar()
        Tb_Diario.Text = ""
        Tb_Folder.Text = ""
        Lb_Diario.Text = ""
        Grid.Visible = False
        BtGerar.Enabled = False
        Tb_Diario.Select()
    End Sub
    ''' <summary>
    ''' Enter moves forward like Tab and arms validation, while Escape moves back like Shift+Tab and
    ''' disarms it, so stepping back out of the journal field does not run its checks.
    ''' </summary>
    Private Sub FrmImportar_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyData = Keys.Enter Then
            ' Suppressing the key keeps the control itself from also acting on Enter.
            e.SuppressKeyPress = True
            SendKeys.Send("{TAB}")
            bValidar = True
        End If
        If e.KeyData = Keys.Escape Then
            e.SuppressKeyPress = True
            SendKeys.Send("+{TAB}")
            bValidar = False
        End If
    End Sub
    Private Sub Bt_Folder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Folder.Click
        ' An empty field gets its own message here; a non-empty one must then pass the same check
        ' as leaving the field with Enter before the file dialog opens.
        If Tb_Diario.Text = "" Then
            MsgBox("Confira os campos de input!", vbCritical + vbOKOnly, "Importar CTB CALVITOR")
            Exit Sub
        End If
        If Not DiarioValido(sender) Then Exit Sub
        EscolheFolder()
    End Sub
    Private Sub Bt_sair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_sair.Click
        myQueroSair = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Also called at the end of BtGerar_Click, so the form is cleared after every posting run.
    ''' </summary>
    Private Sub btCancGerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancGerar.Click
        myQueroSair = True
        Limpar()
    End Sub
    Private Sub FrmImportar_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        myQueroSair = True
        ' Closing is never refused.
        e.Cancel = False
    End Sub
    ''' <summary>
    ''' A cancelled dialog returns Nothing, which VB compares as equal to "", so nothing changes.
    ''' Any exception raised while reading or checking the file is shown, and the path is cleared.
    ''' </summary>
    Public Sub EscolheFolder()

        Dim myPath As String

        myPath = OpenFile_Excel()
        Try
            If myPath <> "" Then
                Tb_Folder.Text = myPath
                AbrirExcel(myPath)
                ' A sheet holding only the header row exports zero rows, which is reported as
                ' empty and resets the form.
                If dtExcel.Rows.Count > 0 Then
                    CarregaGrelha()
                Else
                    MsgBox("Excel sem conteúdo!", vbCritical + vbOKOnly, "Importar CTB CALVITOR")
                    Limpar()
                End If
            End If
        Catch m As Exception
            MsgBox(m.Message, vbCritical + vbOKOnly, "Importar CTB CALVITOR")
            Tb_Folder.Text = ""
            Bt_Folder.Select()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the chosen path, or Nothing on cancel. The "*.xls*" filter covers .xls, .xlsx and
    ''' .xlsm. With CheckFileExists off, a typed name is returned even when no such file exists, and
    ''' opening it then fails inside AbrirExcel.
    ''' </summary>
    Public Function OpenFile_Excel() As String

        Dim arquivo As New OpenFileDialog

        arquivo.AddExtension = True
        arquivo.Filter = "Excel |*.xls*"
        arquivo.Multiselect = False
        arquivo.Title = "Selecione um Ficheiro"
        arquivo.CheckFileExists = False
        arquivo.CheckPathExists = True
        arquivo.FileName = ""
        If arquivo.ShowDialog = DialogResult.OK Then
            Return arquivo.FileName
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Reads only the first worksheet, limited to its used range;
    ''' ExcelExportDataTableOptions.ColumnNames makes the first row the column names. On failure the
    ''' exception reaches EscolheFolder after the Finally block, and dtExcel keeps its previous
    ''' value.
    ''' </summary>
    Public Sub AbrirExcel(ByVal sFile As String)

        Dim excelEngine As New Syncfusion.XlsIO.ExcelEngine
        Dim application As Syncfusion.XlsIO.IApplication = excelEngine.Excel
        Dim workbook As Syncfusion.XlsIO.IWorkbook = Nothing
        Dim worksheet As Syncfusion.XlsIO.IWorksheet
        Try
            workbook = application.Workbooks.Open(sFile)
            worksheet = workbook.Worksheets(0)
            dtExcel = worksheet.ExportDataTable(worksheet.UsedRange, Syncfusion.XlsIO.ExcelExportDataTableOptions.ColumnNames)
        Finally
            ' The workbook and the engine are released even when the file cannot be read.
            If workbook IsNot Nothing Then workbook.Close()
            ' Disposing the engine with a workbook that was never saved must not raise an error of
            ' its own.
            excelEngine.ThrowNotSavedOnDestroy = False
            excelEngine.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Shows the journal list and, when a code comes back, fills the field and tabs out with
    ''' validation armed, so the pick is checked at once.
    ''' </summary>
    Private Sub Bt_Diario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Diario.Click
        Dim oLista As New cl_Listas
        Dim sAux As String

        sAux = oLista.Diarios

        ' A non-empty string compares greater than ""; an empty or Nothing result only puts focus
        ' back on the field.
        If sAux > "" Then
            Tb_Diario.Text = sAux
            Tb_Diario.Select()
            bValidar = True
            SendKeys.Send("{TAB}")
        Else
            Tb_Diario.Select()
        End If
        oLista = Nothing
    End Sub
    Private Sub Tb_Diario_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Tb_Diario.KeyUp
        Select Case e.KeyCode
            ' Ctrl+L in the journal field opens the same list as the button.
            Case Keys.L
                If e.Control = True Then
                    Bt_Diario_Click(sender, e)
                End If
        End Select
    End Sub
    Private Sub Tb_Diario_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Tb_Diario.Validating
        Dim oValidacoes As Cl_Validacoes
        Dim aArray As List(Of String)

        ' Checks run only when the field is left by Enter or after a pick from the list. Leaving
        ' by mouse skips them here, and the file and Gerar buttons run them before they use the
        ' journal.
        If bValidar Then
            ' Trim makes a field holding only spaces count as empty.
            If Trim(Tb_Diario.Text) > "" Then
                oValidacoes = New Cl_Validacoes
                ' The returned list has "0" in slot 0 when the journal is unknown; otherwise slot
                ' 1 holds the text shown in Lb_Diario and slot 2 the value kept in sTipoLan.
                aArray = oValidacoes.Diario(Tb_Diario.Text)
                If aArray(0) = "0" Then
                    ' Cancelling keeps focus in the field until a valid journal is given.
                    e.Cancel = True
                    MsgBox("O Diário indicado não existe!", vbCritical + vbOKOnly, "Importar CTB CALVITOR")
                    Lb_Diario.Text = ""
                Else
                    Lb_Diario.Text = aArray(1)
                    sTipoLan = aArray(2)
                    e.Cancel = False
                End If
            Else
                e.Cancel = True
                MsgBox("O Diário é obrigatório!", vbCritical + vbOKOnly, "Importar CTB CALVITOR")
            End If
        End If
        ' Cleared whatever the outcome, so the next exit without Enter skips the checks.
        bValidar = False
    End Sub
    ''' <summary>
    ''' Runs the journal check as leaving the field with Enter does; False when the journal is
    ''' refused, after its message.
    ''' </summary>
    Private Function DiarioValido(ByVal sender As System.Object) As Boolean
        ' A new CancelEventArgs starts with Cancel False, so the result reflects only what the
        ' validation handler set.
        Dim eDiario As New System.ComponentModel.CancelEventArgs
        bValidar = True
        Tb_Diario_Validating(sender, eDiario)
        Return Not eDiario.Cancel
    End Function
    ''' <summary>
    ''' Order matters: CriaExcel must create the empty table before PreencheExcel fills it, and
    ''' ActGrelhaCampos binds the grid only after the rows exist. The grid is made read-only through
    ''' ActGrelha.
    ''' </summary>
    Public Sub CarregaGrelha()
        Grid.Visible = True
        CriaExcel()
        PreencheExcel()
        ActGrelha(False, False, False)
        ActGrelhaCampos()
    End Sub
    ''' <summary>
    ''' Data is kept as text, the amounts as Decimal, Msg lists the failing fields and Erro holds 1
    ''' or 0, which drives the red row format.
    ''' </summary>
    Public Sub CriaExcel()
        myExcel = New DataTable
        myExcel.Columns.Add("Data", GetType(String))
        myExcel.Columns.Add("TpDoc", GetType(String))
        myExcel.Columns.Add("NoDoc", GetType(String))
        myExcel.Columns.Add("Conta", GetType(String))
        myExcel.Columns.Add("ValorDebito", GetType(Decimal))
        myExcel.Columns.Add("ValorCredito", GetType(Decimal))
        myExcel.Columns.Add("CCusto", GetType(String))
        myExcel.Columns.Add("Fluxo", GetType(String))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("Msg", GetType(String))
        myExcel.Columns.Add("Erro", GetType(Int16))
    End Sub
    ''' <summary>
    ''' Sets the grid's look and whether rows may be added, removed or edited; CarregaGrelha passes
    ''' False for all three.
    ''' </summary>
    Public Sub ActGrelha(ByVal bPodeAdicionar As Boolean, ByVal bPodeApagar As Boolean, ByVal bPodeEditar As Boolean)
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
    ''' <summary>
    ''' Binds myExcel and lays out the columns. Setting DataSource to Nothing first makes the grid
    ''' rebind to the new table. Every visible column is read-only, and filtering is switched on for
    ''' all columns.
    ''' </summary>
    Public Sub ActGrelhaCampos()
        With Grid
            .DataSource = Nothing
            .DataSource = myExcel
            .TableOptions.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet
            .TopLevelGroupOptions.ShowCaption = False
            ' Wires the dynamic filter so the filter bar shown below can filter on typed values.
            Dim sef As New Syncfusion.GridHelperClasses.GridDynamicFilter()
            sef.WireGrid(Grid)

            .TopLevelGroupOptions.ShowFilterBar = True

            Dim enumColumns As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptorCollectionEnumerator = .TableDescriptor.Columns.GetEnumerator()
            While enumColumns.MoveNext()
                enumColumns.Current.AllowFilter = True
            End While
            Dim gcf As Syncfusion.Windows.Forms.Grid.Grouping.GridConditionalFormatDescriptor
            ' Here is where I am creating the conditional format.
            gcf = New Syncfusion.Windows.Forms.Grid.Grouping.GridConditionalFormatDescriptor()
            ' Rows with errors are shown in white on red
            gcf.Appearance.AnyRecordFieldCell.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.Red)
            gcf.Appearance.AnyRecordFieldCell.TextColor = System.Drawing.Color.White
            ' Erro is set to 1 by PreencheExcel on every row that failed a check, so these are the
            ' rows painted red.
            gcf.Expression = "[Erro] =1"
            ' Here is where I am assigning the gcf conditional format to the grid
            .TableDescriptor.ConditionalFormats.Add(gcf)

            '''''''''''''''''''''''''''''''''''''''''
            '' Data
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("Data").Width = 80
            .TableDescriptor.Columns("Data").HeaderText = "Data"
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.Format = "dd-MM-yyyy"
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Hide
            .TableDescriptor.Columns("Data").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Tipo Doc
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("TpDoc").Width = 80
            .TableDescriptor.Columns("TpDoc").HeaderText = "Tipo Doc."
            .TableDescriptor.Columns("TpDoc").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("TpDoc").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("TpDoc").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' No Doc
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("NoDoc").Width = 100
            .TableDescriptor.Columns("NoDoc").HeaderText = "No Doc."
            .TableDescriptor.Columns("NoDoc").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("NoDoc").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("NoDoc").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Conta
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("Conta").Width = 90
            .TableDescriptor.Columns("Conta").HeaderText = "Conta"
            .TableDescriptor.Columns("Conta").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Conta").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            ' Limits what a Conta cell accepts to 19 characters; CCusto and Fluxo get the same
            ' limit.
            .TableDescriptor.Columns("Conta").Appearance.AnyRecordFieldCell.MaxLength = 19
            .TableDescriptor.Columns("Conta").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Valor Debito
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("ValorDebito").Width = 90
            .TableDescriptor.Columns("ValorDebito").HeaderText = "Valor Débito"
            .TableDescriptor.Columns("ValorDebito").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
            .TableDescriptor.Columns("ValorDebito").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            ' The third format section is a quoted space, so zero amounts show blank and a line
            ' displays only the side it carries.
            .TableDescriptor.Columns("ValorDebito").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"
            .TableDescriptor.Columns("ValorDebito").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Valor Credito
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("ValorCredito").Width = 90
            .TableDescriptor.Columns("ValorCredito").HeaderText = "Valor Crédito"
            .TableDescriptor.Columns("ValorCredito").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
            .TableDescriptor.Columns("ValorCredito").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("ValorCredito").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"
            .TableDescriptor.Columns("ValorCredito").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' CCusto
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("CCusto").Width = 80
            .TableDescriptor.Columns("CCusto").HeaderText = "CCusto"
            .TableDescriptor.Columns("CCusto").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CCusto").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("CCusto").Appearance.AnyRecordFieldCell.MaxLength = 19
            .TableDescriptor.Columns("CCusto").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Fluxo Caixa
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("Fluxo").Width = 80
            .TableDescriptor.Columns("Fluxo").HeaderText = "Fluxo Caixa"
            .TableDescriptor.Columns("Fluxo").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Fluxo").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Fluxo").Appearance.AnyRecordFieldCell.MaxLength = 19
            .TableDescriptor.Columns("Fluxo").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Descritivo
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("Descr").Width = 250
            .TableDescriptor.Columns("Descr").HeaderText = "Descritivo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Descr").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Msg
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("Msg").Width = 150
            .TableDescriptor.Columns("Msg").HeaderText = "Msg"
            .TableDescriptor.Columns("Msg").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Msg").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Msg").ReadOnly = True

            '''''''''''''''''''''''''''''''''''''''''
            '' Erro
            '''''''''''''''''''''''''''''''''''''''''
            .TableDescriptor.Columns("Erro").Width = 40
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
            ' Removing Erro only from the visible columns keeps the data column available to the
            ' conditional format expression.
            .TableDescriptor.VisibleColumns.Remove("Erro")

        End With
    End Sub
    ''' <summary>
    ''' Maps sheet columns by position: 0 Data, 1 TpDoc, 2 NoDoc, 3 Conta, 4 debit, 5 credit, 6 cost
    ''' centre, 7 cash flow and 8 description. Each failed check appends the field's name and ";" to
    ''' sSinal and sets bSinal; the row is still copied so the user can see what was read.
    ''' </summary>
    Public Sub PreencheExcel()
        Dim bSinal As Boolean
        Dim sSinal As String = String.Empty
        bTemErros = False
        bGerar = True
        For Each row As DataRow In dtExcel.Rows()
            Dim myLinha As DataRow = myExcel.NewRow()

            Dim oDt As DataTable
            sSinal = ""
            bSinal = False
            ' Rows whose first cell is empty are not copied at all, so blank rows inside the used
            ' range disappear from the import.
            If Not IsDBNull(row(0)) Then

                If Not IsDBNull(row(0)) Then
                    Dim bDataCerta As Boolean
                    bDataCerta = True
                    ' A date must pass both the character pattern in TestaCampoData and IsDate.
                    ' For example, "15/03/2024" passes the pattern, while "15.03.2024" fails on
                    ' the points.
                    TestaCampoData(row(0), bDataCerta)
                    If bDataCerta Then
                        If IsDate(row(0)) Then
                        Else
                            bSinal = True
                            sSinal &= "Data;"
                        End If
                    Else
                        bSinal = True
                        sSinal &= "Data;"
                    End If
                Else
                    bSinal = True
                    sSinal &= "Data;"
                End If
                myLinha("Data") = row(0).ToString
                ' NoDoc is required, and a cell holding only spaces is flagged like an empty one.
                If Not IsDBNull(row(2)) Then
                    If Trim(row(2)) > "" Then

                        myLinha("NoDoc") = row(2).ToString
                    Else
                        bSinal = True
                        myLinha("NoDoc") = row(2).ToString
                        sSinal &= "NoDoc;"
                    End If
                Else
                    bSinal = True
                    myLinha("NoDoc") = row(2).ToString
                    sSinal &= "NoDoc;"
                End If

                ' ToString turns an empty cell into "", which is looked up like any other code; an
                ' empty lookup result flags the account.
                oDt = oRecPag.LerConta(row(3).ToString)
                If oDt.Rows.Count > 0 Then
                    myLinha("Conta") = row(3).ToString
                Else
                    bSinal = True
                    myLinha("Conta") = row(3).ToString
                    sSinal &= "Conta;"
                End If

                myLinha("Descr") = row(8).ToString

                ' An empty debit is accepted as 0. A non-numeric value, or one holding characters
                ' other than digits, point or minus, is flagged and stored as 0. VerificaNumero
                ' gets the cell by reference, so its trim and comma-to-point change is written
                ' back before the point is turned back into a comma here. For example, "12,50"
                ' becomes "12.50" and then "12,50" again.
                If Not IsDBNull(row(4)) Then
                    If IsNumeric(row(4)) Then
                        If VerificaNumero(row(4), True) = False Then
                            bSinal = True
                            sSinal &= "Valor Débito;"
                            myLinha("ValorDebito") = 0
                        Else
                            row(4) = Replace(row(4), ".", ",")
                            myLinha("ValorDebito") = TransformaEmDouble(row(4))
                        End If
                    Else
                        bSinal = True
                        sSinal &= "Valor Débito;"
                        myLinha("ValorDebito") = 0
                    End If
                Else
                    myLinha("ValorDebito") = 0
                End If

                If Not IsDBNull(row(5)) Then
                    If IsNumeric(row(5)) Then
                        If VerificaNumero(row(5), True) = False Then
                            bSinal = True
                            sSinal &= "Valor Crédito;"
                            myLinha("ValorCredito") = 0
                        Else
                            row(5) = Replace(row(5), ".", ",")
                            myLinha("ValorCredito") = TransformaEmDouble(row(5))
                        End If
                    Else
                        bSinal = True
                        sSinal &= "Valor Crédito;"
                        myLinha("ValorCredito") = 0
                    End If
                Else
                    myLinha("ValorCredito") = 0
                End If

                ' TpDoc must be present, numeric and known to LerDocumento.
                If Not IsDBNull(row(1)) Then
                    If IsNumeric(row(1)) Then
                        oDt = oRecPag.LerDocumento(row(1).ToString)
                        If oDt.Rows.Count > 0 Then
                            myLinha("TpDoc") = row(1).ToString
                        Else
                            bSinal = True
                            myLinha("TpDoc") = row(1).ToString
                            sSinal &= "TpDoc;"
                        End If
                    Else
                        bSinal = True
                        myLinha("TpDoc") = row(1).ToString
                        sSinal &= "TpDoc;"
                    End If
                Else
                    bSinal = True
                    myLinha("Tpdoc") = row(1).ToString
                    sSinal &= "TpDoc;"
                End If

                ' Cost centre and cash flow are optional: an empty cell passes, but a code that is
                ' given must exist.
                If Not IsDBNull(row(6)) Then
                    oDt = oRecPag.LerCentroCusto(row(6).ToString)
                    If oDt.Rows.Count > 0 Then
                        myLinha("CCusto") = row(6).ToString
                    Else
                        bSinal = True
                        myLinha("CCusto") = row(6).ToString
                        sSinal &= "CCusto;"
                    End If
                Else
                    myLinha("CCusto") = row(6).ToString
                End If

                If Not IsDBNull(row(7)) Then
                    oDt = oRecPag.LerFluxoCaixa(row(7).ToString)
                    If oDt.Rows.Count > 0 Then
                        myLinha("Fluxo") = row(7).ToString
                    Else
                        bSinal = True
                        myLinha("Fluxo") = row(7).ToString
                        sSinal &= "Fluxo caixa;"
                    End If
                Else
                    myLinha("Fluxo") = row(7).ToString
                End If
                If bSinal Then
                    ' Drops the trailing separator, so "Data;Conta;" becomes "Data;Conta".
                    sSinal = Mid(sSinal, 1, Len(sSinal) - 1)
                    myLinha("Erro") = 1
                    myLinha("Msg") = sSinal
                    bTemErros = True
                    ' One flagged row is enough to block posting for the whole file.
                    bGerar = False
                Else
                    myLinha("Erro") = 0
                    myLinha("Msg") = ""

                End If
                myExcel.Rows.Add(myLinha)

            End If
        Next
        ' Gerar becomes available only when every copied row passed; otherwise a single warning
        ' covers all flagged rows.
        If bGerar Then
            BtGerar.Enabled = True
        Else
            MsgBox("Existem anomalias na importação!", vbCritical + vbOKOnly, "Importar CTB CALVITOR")
        End If
    End Sub
    ''' <summary>
    ''' Accepts only digits, "-" and "/" (character codes 48 to 57, 45 and 47; And binds tighter
    ''' than Or here), and then needs exactly two "-" or exactly two "/". For example, "15/03/2024"
    ''' gives two bars and passes, "15-03/2024" gives one of each and fails, and any space or colon
    ''' fails at once. Empty text fails too.
    ''' </summary>
    Public Sub TestaCampoData(ByRef sData As String, ByRef bCampoCerto As Boolean)
        Dim iX As Short
        Dim iMenos As Short
        Dim iBarra As Short
        If sData = "" Then
            bCampoCerto = False
        Else
            For iX = 1 To Len(sData)
                If Asc(Mid(sData, iX, 1)) >= 48 And Asc(Mid(sData, iX, 1)) <= 57 Or Asc(Mid(sData, iX, 1)) = 45 Or Asc(Mid(sData, iX, 1)) = 47 Then
                    If Mid(sData, iX, 1) = "-" Then
                        iMenos += 1
                    End If
                    If Mid(sData, iX, 1) = "/" Then
                        iBarra += 1
                    End If
                Else
                    bCampoCerto = False
                    Exit Sub
                End If
            Next
            If iMenos = 2 Or iBarra = 2 Then
                bCampoCerto = True
            Else
                bCampoCerto = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Trims the text and turns commas into points, writing both changes back through ByRef. It
    ''' then accepts only digits and points, plus "-" when bSinal is True. Points and signs are not
    ''' counted, and empty text passes because the loop never runs.
    ''' </summary>
    Public Function VerificaNumero(ByRef sTemp As String, ByVal bSinal As Boolean)
        Dim ix As Short
        Dim bCampoBom As Boolean = True
        sTemp = Trim(sTemp)
        sTemp = Replace(sTemp, ",", ".")
        For ix = 1 To Len(sTemp)
            If bSinal = False Then
                If Mid(sTemp, ix, 1) >= "0" And Mid(sTemp, ix, 1) <= "9" Or Mid(sTemp, ix, 1) = "." Then
                Else
                    bCampoBom = False
                    Exit For
                End If
            Else
                If Mid(sTemp, ix, 1) >= "0" And Mid(sTemp, ix, 1) <= "9" Or Mid(sTemp, ix, 1) = "." Or Mid(sTemp, ix, 1) = "-" Then
                Else
                    bCampoBom = False
                    Exit For

                End If
            End If

        Next
        Return (bCampoBom)
    End Function
    Private Sub BtGerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtGerar.Click
        Dim oDt As DataTable
        Dim sErros As String = String.Empty

        ' Re-running the journal check before posting also refreshes sTipoLan, which the headers
        ' use.
        If Not DiarioValido(sender) Then Exit Sub
        oDt = oRecPag.LerTipoNumero
        If oDt.Rows.Count > 0 Then
            ' Takes "Valor" from the first row returned; with no rows, posting falls back to
            ' yearly numbering.
            iTipoNumero = oDt.Rows(0).Item("Valor")
        Else
            iTipoNumero = 0
        End If
        Processar()
        ' The documents that Processar did not post are shown before the form clears.
        For Each dr As DataRow In myErros.Rows
            sErros &= dr("ID") & " - " & dr("Obs") & vbCrLf
        Next
        If sErros > "" Then MsgBox(sErros, vbCritical + vbOKOnly, "Importar CTB CALVITOR")
        ' The form is reset whether or not some documents failed; documents already posted by
        ' Processar stay written.
        btCancGerar_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Walks the grid records in their order and treats a run of consecutive rows with the same
    ''' NoDoc as one document, so a NoDoc that reappears after another one becomes a separate
    ''' document. Lines are kept in arrays from index 1, leaving slot 0 unused, as GravaMovimentos
    ''' expects. NoReg starts from "N" returned by LerProximoNReg (0 when nothing comes back), and
    ''' GravaMovimentos raises it by one for each posted document.
    ''' </summary>
    Public Sub Processar()
        Dim iY As Int64
        Dim iReg As Int64
        Dim Rec As Syncfusion.Grouping.Record
        Dim oDt As DataTable
        Dim NoReg As Int64
        Dim sDescr As String = String.Empty
        Dim sNoDoc As String = String.Empty
        Dim sNoDoc1 As String
        Dim iNoLin As Int64
        Dim sConta(0) As String
        Dim dVDebito(0) As Decimal
        Dim dVCredito(0) As Decimal
        Dim sCCusto(0) As String
        Dim sFluxo(0) As String
        Dim dSDebito As Decimal
        Dim dSCredito As Decimal
        Dim myData As String = ""
        Dim myNoDoc As String = ""
        Dim myTpDoc As String = ""

        ' Upper index of the records; with no records the loop does not run.
        iReg = Grid.Table.Records.Count - 1
        CriaTabelaErros()
        oDt = oRecPag.LerProximoNReg
        If oDt.Rows.Count > 0 Then
            NoReg = oDt.Rows(0).Item("N")
        Else
            NoReg = 0
        End If

        ' Marker meaning that no document has started yet; it keeps the first row from closing a
        ' previous document.
        sNoDoc1 = "&&$$88"
        For iY = 0 To iReg
            Rec = Grid.Table.Records(iY)

            If Rec.GetValue("NoDoc").ToString <> sNoDoc1 Then
                If sNoDoc1 <> "&&$$88" Then
                    ' A change of NoDoc closes the previous document: it is posted only if its
                    ' debit and credit totals match, and otherwise recorded in myErros.
                    If dSCredito <> dSDebito Then
                        Dim dr As DataRow
                        dr = myErros.NewRow()
                        dr("ID") = myNoDoc
                        dr("Obs") = "Documento não Balanceado"
                        myErros.Rows.Add(dr)
                    Else
                        GravaMovimentos(sConta, sCCusto, sFluxo, dVDebito, dVCredito, myData, myTpDoc, myNoDoc, NoReg, sDescr, dSDebito)
                    End If
                End If
                ' The arrays are cut back to one empty slot and then grown to index 1, so the new
                ' document's first line lands at index 1.
                iNoLin = 1
                ReDim sConta(0)
                ReDim dVDebito(0)
                ReDim dVCredito(0)
                ReDim sCCusto(0)
                ReDim sFluxo(0)

                ReDim Preserve sConta(iNoLin)
                ReDim Preserve dVDebito(iNoLin)
                ReDim Preserve dVCredito(iNoLin)
                ReDim Preserve sCCusto(iNoLin)
                ReDim Preserve sFluxo(iNoLin)
                sConta(iNoLin) = Rec.GetValue("Conta").ToString
                sCCusto(iNoLin) = Rec.GetValue("CCusto").ToString
                sFluxo(iNoLin) = Rec.GetValue("Fluxo").ToString
                dVDebito(iNoLin) += TransformaEmDecimal(Rec.GetValue("ValorDebito").ToString)
                ' The totals restart from the first line, which drops the previous document's
                ' sums. For example, lines of 100 debit, 60 credit and 40 credit give 100 on both
                ' sides, so the document is posted with a value of 100.
                dSDebito = dVDebito(iNoLin)
                dVCredito(iNoLin) += TransformaEmDecimal(Rec.GetValue("ValorCredito").ToString)
                dSCredito = dVCredito(iNoLin)
                sNoDoc1 = Rec.GetValue("NoDoc").ToString
                myTpDoc = Rec.GetValue("TpDoc").ToString
                myData = Rec.GetValue("Data").ToString
                myNoDoc = Rec.GetValue("NoDoc").ToString
                sDescr = Rec.GetValue("Descr").ToString
            Else

                ' Same NoDoc as the previous row: the line is appended and added to the running
                ' totals. Date, type and description keep the last row's values.
                iNoLin += 1
                ReDim Preserve sConta(iNoLin)
                ReDim Preserve dVDebito(iNoLin)
                ReDim Preserve dVCredito(iNoLin)
                ReDim Preserve sCCusto(iNoLin)
                ReDim Preserve sFluxo(iNoLin)
                sConta(iNoLin) = Rec.GetValue("Conta").ToString
                sCCusto(iNoLin) = Rec.GetValue("CCusto").ToString
                sFluxo(iNoLin) = Rec.GetValue("Fluxo").ToString
                dVDebito(iNoLin) += TransformaEmDecimal(Rec.GetValue("ValorDebito").ToString)
                dSDebito += dVDebito(iNoLin)
                dVCredito(iNoLin) += TransformaEmDecimal(Rec.GetValue("ValorCredito").ToString)
                dSCredito += dVCredito(iNoLin)
                sNoDoc1 = Rec.GetValue("NoDoc").ToString
                myTpDoc = Rec.GetValue("TpDoc").ToString
                myData = Rec.GetValue("Data").ToString
                myNoDoc = Rec.GetValue("NoDoc").ToString
                sDescr = Rec.GetValue("Descr").ToString
            End If
        Next
        ' The last document has no following NoDoc change to trigger it, so it is checked and
        ' posted here after the loop, when the grid held one.
        If dSCredito <> dSDebito Then
            Dim dr As DataRow
            dr = myErros.NewRow()
            dr("ID") = Rec.GetValue("NoDoc").ToString
            dr("Obs") = "Documento não Balanceado"
            myErros.Rows.Add(dr)
        ElseIf sNoDoc1 <> "&&$$88" Then
            GravaMovimentos(sConta, sCCusto, sFluxo, dVDebito, dVCredito, myData, myTpDoc, myNoDoc, NoReg, sDescr, dSDebito)
        End If

    End Sub
    ''' <summary>
    ''' New table for each run, holding one row per refused document with its NoDoc and a reason.
    ''' </summary>
    Public Sub CriaTabelaErros()
        myErros = New DataTable
        myErros.Columns.Add("ID", GetType(String))
        myErros.Columns.Add("Obs", GetType(String))
    End Sub
    ''' <summary>
    ''' Writes each line from index 1 to UBound as a general movement. A line also gets cost-centre
    ''' records when its CCusto is not empty, and cash-flow records when its Fluxo is not empty. One
    ''' journal header follows, carrying the document's debit total.
    ''' </summary>
    Public Sub GravaMovimentos(ByVal sConta() As String, ByVal sCCusto() As String, ByVal sFluxo() As String, ByVal dVDebito() As Decimal, ByVal dVCredito() As Decimal, ByVal sData As String, ByVal sTpDoc As String, ByVal sNoDoc As String, ByRef NoReg As Int64, ByVal sDescr As String, ByVal dValor As Decimal)
        Dim i As Int64
        Dim iUp As Int64

        ' The register number written is one above the value passed in. The same number is used on
        ' every line row and on the header of this document, and NoReg is ByRef, so Processar's
        ' counter advances once per document.
        NoReg += 1
        iUp = UBound(sConta)
        For i = 1 To iUp
            GravaMovimentoGeral(sConta(i), sCCusto(i), sFluxo(i), dVDebito(i), dVCredito(i), sData, sTpDoc, sNoDoc, NoReg, i)
            If sCCusto(i) > "" Then
                GravaMovimentoCC(NoReg, i, sData, sConta(i), sCCusto(i), dVDebito(i), dVCredito(i))
                GravaContaCC(sData, sConta(i), sCCusto(i), dVDebito(i), dVCredito(i))
            End If
            If sFluxo(i) > "" Then
                GravaMovimentoFluxo(NoReg, sData, sFluxo(i), dVDebito(i), dVCredito(i), i)
                GravaFluxoAc(sData, sFluxo(i), dVDebito(i), dVCredito(i))
            End If
        Next
        GravaDiarioAcumulado(NoReg, sData, sDescr, sNoDoc, sTpDoc, dValor)
    End Sub
    ''' <summary>
    ''' Builds one movement row on the table returned by LerMovimento(-1), saves it, and then adds
    ''' the amount to the account's monthly accumulator.
    ''' </summary>
    Public Sub GravaMovimentoGeral(ByVal sC As String, ByVal sCC As String, ByVal sF As String, ByVal dVd As Decimal, ByVal dVc As Decimal, ByVal sData As String, ByVal sTpDoc As String, ByVal sNoDoc As String, ByVal NoReg As Int64, ByVal iz As Int64)
        Dim oDt As DataTable
        Dim sMovimento As String
        Dim sCampoConta As String
        Dim dValor As Decimal


        oDt = oRecPag.LerMovimento(-1)
        Dim dr As DataRow = oDt.NewRow()
        dr("Via") = 0
        dr("NReg") = NoReg
        dr("NLin") = iz
        dr("Cntb") = "G"
        dr("CConta") = sC
        ' The month, and later the OBS day and month, come from parsing the sData text, so a date
        ' string that does not parse throws here. For example, 15 March gives Nmes 3 and OBS
        ' "15/3".
        dr("Nmes") = Month(sData)
        dr("Data") = sData
        dr("EDeRIC") = 0
        dr("TDoc") = sTpDoc
        ' NDoc keeps only the first 20 characters of the document number.
        dr("NDoc") = Mid(sNoDoc, 1, 20)
        dr("DatD") = sData
        ' A line whose debit is zero is posted as a credit, and a negative debit stays a debit. A
        ' line carrying both amounts keeps only its debit, and a line with both at zero becomes a
        ' zero credit.
        If dVd <> 0 Then
            dr("D_C") = "D"
            dr("ValM") = dVd
            dr("Val") = dVd
            sMovimento = "Deb"
            dValor = dVd
        Else
            dr("D_C") = "C"
            dr("ValM") = dVc
            dr("Val") = dVc
            sMovimento = "Cre"
            dValor = dVc
        End If
        dr("Moe") = "e"
        If sCC > "" Then
            dr("TemCC") = 1
        Else
            dr("TemCC") = 0
        End If
        dr("COpGrav") = "Externo"
        dr("DatGrav") = Now
        dr("CIFis") = ""
        dr("IvaRg") = ""
        dr("EFis") = "C"
        dr("TxIva") = 0
        dr("ValIvaM") = 0
        dr("ValIva") = 0
        dr("ValIncM") = 0
        dr("ValInc") = 0
        dr("CContaInc") = ""
        dr("DEIL") = ""
        dr("IncIR") = 0
        dr("AnoR") = 0
        dr("IncIS") = 0
        dr("LiqIS") = 0
        dr("ComIS") = 0
        dr("LocIS") = ""
        dr("TACP") = ""
        dr("TMRG") = 0
        dr("CMRG") = 0
        dr("NPRg") = ""
        dr("NMesRec") = 99
        dr("GUID") = ""
        dr("OBS") = Day(sData) & "/" & Month(sData)
        dr("RiCDRCntb") = ""
        dr("RiCDRCConta") = ""
        dr("RiCDRTDOC") = 0
        dr("RiCDRNDOC") = ""
        dr("AnoMesDocRg") = ""
        dr("ValIvaNDedM") = 0
        dr("ValIvaNDed") = 0
        dr("TemIvaNDedInc") = 0

        ' The split between ValM_D and ValM_C follows the same rule as D_C above.
        If dVd <> 0 Then
            dr("ValM_D") = dVd
            dr("ValM_C") = 0
        Else
            dr("ValM_D") = 0
            dr("ValM_C") = dVc
        End If
        dr("CPais") = ""
        oDt.Rows.Add(dr)
        oRecPag.GravaMovimento(oDt)
        ' Column name built from side and month, for example a debit in March gives "Deb3". When
        ' the account has no accumulator row, only the movement is saved.
        sCampoConta = sMovimento & Month(sData)
        oDt = oRecPag.LerAcConta(sC)
        If oDt.Rows.Count > 0 Then

            oDt.Rows(0).Item(sCampoConta) = TransformaEmDouble(oDt.Rows(0).Item(sCampoConta)) + dValor
            oDt.Rows(0).Item("DBTS") = Now
            oRecPag.GravaAc(oDt, sC)
        End If

    End Sub
    ''' <summary>
    ''' Chooses the header's internal number. With yearly numbering it is the "N" returned plus one,
    ''' or 1 when nothing or 0 comes back. With monthly numbering the first number of a month is
    ''' month × 100000 + 1, so March starts at 300001, then 300002 and so on.
    ''' </summary>
    Public Sub GravaDiarioAcumulado(ByVal NoReg As Int64, ByVal sData As String, ByVal sDescr As String, ByVal sNoDoc As String, ByVal sTpDoc As String, ByVal dValor As Decimal)
        Dim oDtRec As DataTable
        Dim iNum As Int64
        Dim oDt As DataTable

        If iTipoNumero = 0 Then

            ' The journal code in Tb_Diario must be numeric and within Int16, or this throws.
            oDt = oRecPag.LerProximoNDiarAnual(Tb_Diario.Text)
            If oDt.Rows.Count > 0 Then
                If oDt.Rows(0).Item("N") = 0 Then
                    iNum = 1
                Else
                    iNum = oDt.Rows(0).Item("N") + 1
                End If
            Else
                iNum = 1
            End If
        Else
            oDt = oRecPag.LerProximoNDiarMensal(Tb_Diario.Text, Month(sData))
            If oDt.Rows.Count > 0 Then
                If oDt.Rows(0).Item("N") = 0 Then
                    iNum = Month(sData) * 100000 + 1
                Else
                    iNum = oDt.Rows(0).Item("N") + 1

                End If
            Else
                iNum = Month(sData) * 100000 + 1

            End If
        End If

        ' The table returned by LerCab(-1) supplies the columns for the new header row.
        oDtRec = oRecPag.LerCab(-1)
        Dim dr As DataRow = oDtRec.NewRow()
        dr("NReg") = NoReg
        dr("DR") = Tb_Diario.Text
        dr("NInt") = iNum
        dr("Cntb") = "G"
        dr("NMes") = Month(sData)
        dr("Data") = sData
        dr("TLan") = sTipoLan
        dr("Descr") = Mid(sDescr, 1, 100)
        dr("EDeRic") = 0
        ' Debit and credit totals both take the document's debit total, which matches its credit
        ' because Processar posts only balanced documents.
        dr("Cntb_D") = dValor
        dr("Cntb_C") = dValor
        dr("Anali_D") = 0
        dr("Anali_C") = 0
        dr("TDoc1") = sTpDoc
        dr("NDoc1") = Mid(sNoDoc, 1, 20)
        dr("DatCria") = Now
        dr("COpCria") = "Externo"
        dr("GID") = ""
        dr("DBTS") = Now
        dr("DatD1") = sData
        dr("Anul") = 0
        oDtRec.Rows.Add(dr)
        oRecPag.GravaCab(oDtRec)

    End Sub
    ''' <summary>
    ''' Writes one cost-centre row per line, with the single centre in slot 1 at 100 and the other
    ''' three slots empty. A non-zero debit gives "D", and anything else is treated as a credit.
    ''' </summary>
    Public Sub GravaMovimentoCC(ByVal NoReg As Int64, ByVal ix As Int64, ByVal sData As String, ByVal sC As String, ByVal sCC As String, ByVal dVd As Decimal, ByVal dVc As Decimal)
        Dim oDt As DataTable
        Dim dVal As Decimal
        Dim sT As String

        If dVd <> 0 Then
            dVal = dVd
            sT = "D"
        Else
            dVal = dVc
            sT = "C"
        End If
        oDt = oRecPag.LerMovimentoCC(-1)
        Dim dr As DataRow = oDt.NewRow()

        dr("NReg") = NoReg
        dr("NLin") = ix
        dr("Num") = 1
        dr("NMes") = Month(sData)
        dr("Cntb") = "G"
        dr("CConta") = sC
        dr("TCeCu1") = 1
        dr("CCeCu1") = sCC
        dr("TCeCu2") = 0
        dr("CCeCu2") = ""
        dr("TCeCu3") = 0
        dr("CCeCu3") = ""
        dr("TCeCu4") = 0
        dr("CCeCu4") = ""
        dr("ValM") = dVal
        dr("Moe") = "e"
        dr("Val") = dVal
        dr("D_C") = sT
        dr("ValP") = 100

        oDt.Rows.Add(dr)
        oRecPag.GravaMovimentoCC(oDt)
    End Sub
    ''' <summary>
    ''' Adds the amount to the account and cost-centre pair under "Deb" or "Cre" plus the month.
    ''' When no row exists for the pair, one is created with Deb1 to Deb15 and Cre1 to Cre15 set to
    ''' zero before the month's value is placed. The cost centre's own accumulator is then raised
    ''' too, but only if it already exists.
    ''' </summary>
    Public Sub GravaContaCC(ByVal sData As String, ByVal sC As String, ByVal sCC As String, ByVal dVd As Decimal, ByVal dVc As Decimal)
        Dim oDt As DataTable
        Dim iX As Int16
        Dim dVal As Decimal
        Dim sT As String
        Dim sC1 As String
        Dim sC2 As String

        If dVd <> 0 Then
            dVal = dVd
            sT = "Deb"
        Else
            dVal = dVc
            sT = "Cre"
        End If
        sC1 = sT & Month(sData)

        oDt = oRecPag.LerContaCC(sC, sCC)
        If oDt.Rows.Count > 0 Then
            oDt.Rows(0).Item(sC1) = TransformaEmDouble(oDt.Rows(0).Item(sC1)) + dVal
        Else
            Dim dr As DataRow = oDt.NewRow()
            dr("Cntb") = "G"
            dr("TCeCu") = 1
            dr("CCeCu") = sCC
            dr("CConta") = sC

            For iX = 1 To 15
                sC1 = "Deb" & iX
                dr(sC1) = 0
                sC2 = "Cre" & iX
                dr(sC2) = 0
            Next
            ' The zeroing loop reused sC1, so the month's column name has to be rebuilt before it
            ' is written.
            sC1 = sT & Month(sData)
            dr(sC1) = dVal
            oDt.Rows.Add(dr)

        End If
        oRecPag.GravaContaCC(oDt, sC, sCC)

        ' Rebuilt again because the insert path above overwrote sC1.
        sC1 = sT & Month(sData)
        oDt = oRecPag.LerAcCCusto(sCC)
        If oDt.Rows.Count > 0 Then
            oDt.Rows(0).Item(sC1) = TransformaEmDouble(oDt.Rows(0).Item(sC1)) + dVal
            oRecPag.GravaAcCCusto(oDt, sCC)
        End If

    End Sub
    ''' <summary>
    ''' Writes one cash-flow row per line: "E" for a non-zero debit and "S" otherwise, with the same
    ''' amount in ValM and Val.
    ''' </summary>
    Public Sub GravaMovimentoFluxo(ByVal NoReg As Int64, ByVal sData As String, ByVal sFlu As String, ByVal dVd As Decimal, ByVal dVc As Decimal, ByVal ix As Int16)
        Dim oDt As DataTable
        Dim sT As String
        Dim dVal As Decimal

        If dVd <> 0 Then
            dVal = dVd
            sT = "E"
        Else
            dVal = dVc
            sT = "S"
        End If
        oDt = oRecPag.LerMovimentoFluxoVazio(-1)
        Dim dr As DataRow = oDt.NewRow()

        dr("NReg") = NoReg
        dr("NLin") = ix
        dr("Num") = 1
        dr("NMes") = Month(sData)
        dr("CCaixa") = sFlu
        dr("E_S") = sT
        dr("ValM") = dVal
        dr("Moe") = "e"
        dr("Val") = dVal

        oDt.Rows.Add(dr)
        oRecPag.GravaMovimentoFluxo(oDt)
    End Sub
    ''' <summary>
    ''' Adds the amount to "Ent" or "Sai" plus the month on the flow's accumulator. It then follows
    ''' CCaixaMae upward, adding the same amount to each parent until a parent code is empty or has
    ''' no row. For example, flow A with parent B, whose own parent is empty, raises A and B once
    ''' each. If the flow itself has no row, nothing is updated, parents included.
    ''' </summary>
    Public Sub GravaFluxoAc(ByVal sData As String, ByVal sFlu As String, ByVal dVd As Decimal, ByVal dVc As Decimal)
        Dim oDt As DataTable
        Dim sT As String
        Dim dVal As Decimal
        Dim sC1 As String
        Dim sMae As String

        If dVd <> 0 Then
            dVal = dVd
            sT = "Ent"
        Else
            dVal = dVc
            sT = "Sai"
        End If
        oDt = oRecPag.LerAcFluxo(sFlu)
        If oDt.Rows.Count > 0 Then
            sC1 = sT & Month(sData)
            oDt.Rows(0).Item(sC1) = TransformaEmDouble(oDt.Rows(0).Item(sC1)) + dVal
            ' The parent code is read before saving so the climb can start from this row's parent.
            sMae = oDt.Rows(0).Item("CCaixaMae")
            oRecPag.GravaAcFluxo(oDt, sFlu)
            While sMae > ""
                oDt = oRecPag.LerAcFluxo(sMae)
                If oDt.Rows.Count > 0 Then
                    oDt.Rows(0).Item(sC1) = TransformaEmDouble(oDt.Rows(0).Item(sC1)) + dVal
                    oRecPag.GravaAcFluxo(oDt, sMae)
                    sMae = oDt.Rows(0).Item("CCaixaMae")
                Else
                    sMae = ""
                End If
            End While
        End If

    End Sub

End Class

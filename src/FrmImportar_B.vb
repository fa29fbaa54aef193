' Imports a spreadsheet of FA and AV documents, checks each row against parameters and accounting
' tables, shows the result in a grid and, on request, posts the clean rows as accounting entries.
' On load the journal code comes from parameter set 0. Choosing a file runs AbrirExcel into
' dtExcel, then CarregaGrelha rebuilds myExcel, validates it row by row in PreencheExcel and binds
' it to the grid. Each myExcel row carries an Erro code (0 clean, 1 invalid, 2 duplicate), and any
' code 1 keeps BtGerar disabled. BtGerar_Click sets the numbering mode, then Processar turns every
' code 0 record into account lines, cost centre records and one journal header through the Grava
' methods, sharing a running register number.
Imports Syncfusion.XlsIO
Imports Syncfusion.Windows.Forms.Grid
Public Class FrmImportar_B
    ''' <summary>
    ''' Set True when Enter moves focus forward, and False on Escape or after the journal box is
    ''' validated.
    ''' </summary>
    Dim bValidar As Boolean = False
    ''' <summary>
    ''' Raised on every exit path: cancel, the exit button and form closing.
    ''' </summary>
    Dim myQueroSair As Boolean = False
    ''' <summary>
    ''' Raw contents of the first worksheet, with column names taken from its first row;
    ''' PreencheExcel reads its cells by position, not by name.
    ''' </summary>
    Dim dtExcel As DataTable
    ''' <summary>
    ''' Validated rows built from dtExcel; this is the grid's data source and the only source of
    ''' what Processar posts.
    ''' </summary>
    Dim myExcel As New DataTable
    ''' <summary>
    ''' Stays True until PreencheExcel meets a row with Erro 1; it decides whether BtGerar is
    ''' enabled.
    ''' </summary>
    Dim bGerar As Boolean
    Dim bTemErros As Boolean
    Dim oRecPag As New Cl_RecPag
    Dim myErros As DataTable
    ''' <summary>
    ''' Launch type returned by the journal check in Tb_Diario_Validating and written to every
    ''' journal header.
    ''' </summary>
    Dim sTipoLan As String
    ''' <summary>
    ''' Numbering mode read in BtGerar_Click: 0 numbers journal entries per year, any other value
    ''' per month (see GravaDiarioAcumulado).
    ''' </summary>
    Dim iTipoNumero As Short
    Dim oDados As New Cl_Dados
    ''' <summary>
    ''' VAT rate in percent, applied to every row's value: a value of 100 gives 23.00.
    ''' </summary>
    Dim dIva As Decimal = 23
    ''' <summary>
    ''' Centres the form on the working area and turns on KeyPreview so the form's KeyDown sees keys
    ''' before the focused control. It then clears the inputs and loads the journal code from
    ''' parameter set 0; without a parameter row the journal box is not filled, and Bt_Folder_Click
    ''' then refuses to pick a file.
    ''' </summary>
    Private Sub FrmImportar_B_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Top = My.Computer.Screen.WorkingArea.Height \ 2 - (Me.Height \ 2)
        Me.Left = My.Computer.Screen.WorkingArea.Width \ 2 - (Me.Width \ 2)
        Me.KeyPreview = True

        If oDados.ExisteTabela("isi_IMP_Parametros") = True Then
            CriarTabelas()
        End If

        Limpar()

        ' Only the first row of parameter set 0 is used.
        Dim dt As DataTable = oDados.GetParametros(0)
        If dt.Rows.Count = 0 Then
            MsgBox("Falta parametrizar o Diário!", vbCritical, "Importar CTB CALVITOR")
            Exit Sub
        Else
            Tb_Diario.Text = dt.Rows(0).Item("Diario")
            ' The Validating handler is called directly so the journal description and sTipoLan
            ' are filled at load; the Cancel flag it sets on a bad journal is not checked here,
            ' only its message box shows.
            Dim e1 As New System.ComponentModel.CancelEventArgs
            Tb_Diario_Validating(sender, e1)
        End If

    End Sub
    ''' <summary>
    ''' Returns the form to its waiting state: no file, grid hidden, generation disabled and focus
    ''' on the file button. The journal box is locked, so the journal loaded at start is the one
    ''' every posting uses.
    ''' </summary>
    Public Sub Limpar()
        Tb_Folder.Text = ""
        Grid.Visible = False
        BtGerar.Enabled = False
        Bt_Folder.Select()
        Tb_Diario.Enabled = False
    End Sub
    ''' <summary>
    ''' With KeyPreview on, Enter behaves as Tab and Escape as Shift+Tab; suppressing the key press
    ''' keeps the original key from reaching the focused control.
    ''' </summary>
    Private Sub FrmImportar_B_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyData = Keys.Enter Then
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

    ''' <summary>
    ''' Also called from BtGerar_Click after posting, so cancelling and finishing a run reset the
    ''' form the same way.
    ''' </summary>
    Private Sub btCancGerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancGerar.Click
        myQueroSair = True
        Limpar()
    End Sub

    Private Sub Bt_sair_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_sair.Click
        myQueroSair = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' Closing is never cancelled, whatever state the import is in.
    ''' </summary>
    Private Sub FrmImportar_B_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        myQueroSair = True
        e.Cancel = False
    End Sub
    ''' <summary>
    ''' A file can only be chosen once a journal code is present, since the header of every posted
    ''' entry uses it.
    ''' </summary>
    Private Sub Bt_Folder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bt_Folder.Click
        If Tb_Diario.Text = "" Then
            MsgBox("Confira os campos de input!", vbCritical, "Importar CTB CALVITOR")
            Exit Sub
        Else
            EscolheFolder()
        End If
    End Sub
    ''' <summary>
    ''' A cancelled dialog returns Nothing, which VB string comparison treats as equal to an empty
    ''' string, so nothing happens. An exception from reading or validating the workbook is shown
    ''' and the path is cleared, but the grid is not cleared or hidden.
    ''' </summary>
    Public Sub EscolheFolder()

        Dim myPath As String = OpenFile_Excel()
        Try
            If myPath <> "" Then
                'Pode existir
                Tb_Folder.Text = myPath
                AbrirExcel(myPath)
                ' A sheet with a header row only is rejected and the form reset.
                If dtExcel.Rows.Count > 0 Then
                    CarregaGrelha()
                Else
                    MsgBox("Excel sem conteúdo!", vbCritical, "Importar CTB CALVITOR")
                    Limpar()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "Importar CTB CALVITOR")
            Tb_Folder.Text = ""
            Bt_Folder.Select()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the chosen path, or Nothing when the dialog is cancelled. The pattern *.xls* matches
    ''' both .xls and .xlsx; CheckFileExists is off, so a typed name of a missing file is returned
    ''' and the failure surfaces when AbrirExcel opens it.
    ''' </summary>
    Public Function OpenFile_Excel() As String
        Dim openFileDialog As New OpenFileDialog

        With openFileDialog
            .AddExtension = True
            .Filter = "Excel |*.xls*"
            .Multiselect = False
            .Title = "Selecione um Ficheiro"
            .CheckFileExists = False
            .CheckPathExists = True
            .FileName = ""
        End With
        If openFileDialog.ShowDialog() = DialogResult.OK Then
            Return openFileDialog.FileName
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Replaces dtExcel with the used range of the first worksheet, its first row supplying the
    ''' column names. When opening fails, the exception reaches EscolheFolder after the Finally
    ''' block has released the engine, and dtExcel keeps its previous value.
    ''' </summary>
    Public Sub AbrirExcel(ByVal sFile As String)


        'Inicializa EngineExcel
        Dim excelEngine As ExcelEngine = New ExcelEngine

        ' Declared outside the Try so the Finally block can close a workbook that did open.
        Dim excelWB As IWorkbook = Nothing
        Try
            'Carrega o Excel com o nome do sFile
            excelWB = excelEngine.Excel.Workbooks.Open(sFile)

            'Primeira WorkSheet
            Dim excelWS As IWorksheet = excelWB.Worksheets(0)

            'Traz a info da WorkSheet para um Datatable
            dtExcel = excelWS.ExportDataTable(excelWS.UsedRange, ExcelExportDataTableOptions.ColumnNames)
        Finally
            ' The workbook and the engine are released even when the file cannot be read.
            ''Fecha o Excel
            If excelWB IsNot Nothing Then excelWB.Close()

            ' Turning this off keeps Dispose from raising an error because the workbook was never
            ' saved.
            excelEngine.ThrowNotSavedOnDestroy = False
            excelEngine.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' The order matters: CriaExcel gives PreencheExcel an empty table, and ActGrelhaCampos binds
    ''' myExcel only once it is filled, then sets up columns that exist only after binding. The
    ''' three False arguments make the grid read-only.
    ''' </summary>
    Public Sub CarregaGrelha()
        Grid.Visible = True
        CriaExcel()
        PreencheExcel()
        ActGrelha(False, False, False)
        ActGrelhaCampos()
    End Sub
    ''' <summary>
    ''' Cancelling keeps focus in the journal box when it is blank or the journal is unknown; on
    ''' success the description label and sTipoLan are filled for later journal headers.
    ''' </summary>
    Private Sub Tb_Diario_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Tb_Diario.Validating

        ' String comparison: any text left after trimming sorts after "", so this test means the
        ' box is not blank.
        If Trim(Tb_Diario.Text) > "" Then
            Dim oValida As New Cl_Validacoes
            Dim DadosDiario As List(Of String)
            DadosDiario = oValida.Diario(Tb_Diario.Text)
            ' Element 0 of the result is the existence flag ("0" when missing), element 1 the
            ' description and element 2 the launch type.
            If DadosDiario(0) = "0" Then
                e.Cancel = True
                MsgBox("O Diário indicado não existe!", MsgBoxStyle.Information, "Importar CTB CALVITOR")
                Lb_Diario.Text = ""
            Else
                Lb_Diario.Text = DadosDiario(1)
                sTipoLan = DadosDiario(2)
                e.Cancel = False
            End If
        Else
            e.Cancel = True
            MsgBox("O Diário é obrigatório!", MsgBoxStyle.Critical, "Importar CTB CALVITOR")
        End If
        bValidar = False
    End Sub
    ''' <summary>
    ''' Defines the validated row layout. TpDoc, NoDoc, CCusto, Valor, Iva and the four account
    ''' columns are what Processar posts; Msg lists failed field names separated by semicolons, and
    ''' Erro is 0 for a clean row, 1 for a field error and 2 for a document already imported or
    ''' repeated in the file.
    ''' </summary>
    Public Sub CriaExcel()
        myExcel = New DataTable

        myExcel.Columns.Add("Data", GetType(String))
        myExcel.Columns.Add("TpDoc", GetType(String))
        myExcel.Columns.Add("NoDoc", GetType(String))
        myExcel.Columns.Add("CCusto", GetType(String))
        myExcel.Columns.Add("Valor", GetType(Decimal))
        myExcel.Columns.Add("Iva", GetType(Decimal))
        myExcel.Columns.Add("Descr", GetType(String))
        myExcel.Columns.Add("Sigla", GetType(String))
        myExcel.Columns.Add("ContaTerc", GetType(String))
        myExcel.Columns.Add("ContaCompras", GetType(String))
        myExcel.Columns.Add("IvaLiq", GetType(String))
        myExcel.Columns.Add("IvaDed", GetType(String))
        myExcel.Columns.Add("Msg", GetType(String))
        myExcel.Columns.Add("Erro", GetType(Short))
    End Sub
    ''' <summary>
    ''' Builds one myExcel row per sheet row whose first column is not null, reading cells by
    ''' position: 0 document number, 1 sigla (FA or AV), 2 date, 3 cost centre code, 7 value and 9
    ''' the invoice an AV refers to. Accounts and internal document types come from parameter sets 1
    ''' (FA) and 2 (AV); if either set is missing the method stops before adding any row and BtGerar
    ''' stays disabled.
    ''' </summary>
    Public Sub PreencheExcel()
        Dim bData As Boolean
        Dim sMsg As String = String.Empty
        Dim sTp As String
        Dim myDt As DataTable

        Dim sSiglaFT As String
        Dim sSiglaAV As String

        ' Elements 1 to 4 hold ContaTerc, ContaCompras, IvaLiq and IvaDed, the same order
        ' Processar posts them in; element 0 is left empty.
        Dim sContasFT(4) As String
        Dim sContasAV(4) As String

        Dim sTpDocFT As String
        Dim sTpDocAV As String
        Dim sContaLan As String
        Dim bErros As Boolean
        ' Keys of documents accepted so far in this file; DocumentoRepetido grows it. Element 0
        ' stays Nothing, so it never matches a key.
        Dim aDoc(0) As String

        myDt = oDados.GetParametros(1)
        If myDt.Rows.Count = 0 Then
            MsgBox("Deve verificar a parametrização!", vbCritical, "Importar CTB CALVITOR")
            Exit Sub
        Else
            sSiglaFT = myDt.Rows(0).Item("Sigla")
            sContasFT(1) = myDt.Rows(0).Item("ContaTerc")
            sContasFT(2) = myDt.Rows(0).Item("ContaCompras")
            sContasFT(3) = myDt.Rows(0).Item("IvaLiq")
            sContasFT(4) = myDt.Rows(0).Item("IvaDed")
            sTpDocFT = myDt.Rows(0).Item("TpDoc")

            myDt = oDados.GetParametros(2)
            If myDt.Rows.Count = 0 Then
                MsgBox("Deve verificar a parametrização!", vbCritical, "Importar CTB CALVITOR")
                Exit Sub
            Else
                sSiglaAV = myDt.Rows(0).Item("Sigla")
                sContasAV(1) = myDt.Rows(0).Item("ContaTerc")
                sContasAV(2) = myDt.Rows(0).Item("ContaCompras")
                sContasAV(3) = myDt.Rows(0).Item("IvaLiq")
                sContasAV(4) = myDt.Rows(0).Item("IvaDed")
                sTpDocAV = myDt.Rows(0).Item("TpDoc")

                ' Reset on each load so an earlier bad file does not block a later good one.
                bTemErros = False
                bGerar = True

                For Each row As DataRow In dtExcel.Rows

                    Dim rowNova As DataRow = myExcel.NewRow

                    sMsg = ""
                    bErros = False
                    sContaLan = ""

                    ' Rows with an empty first column are skipped entirely, with no grid line and
                    ' no error, so blank rows at the end of the sheet are ignored.
                    If Not IsDBNull(row.Item(0)) Then
                        'Data
                        If Not IsDBNull(row.Item(2)) Then
                            ' Both checks must pass: TestaCampoData for the allowed characters and
                            ' separators, then IsDate for a real calendar value, so text such as
                            ' 99-99-9999 passes the first and fails the second.
                            bData = True
                            TestaCampoData(row.Item(2), bData)
                            If bData = True Then
                                If IsDate(row.Item(2)) = True Then
                                Else
                                    bErros = True
                                    sMsg = sMsg & "Data" & ";"
                                End If
                            Else
                                bErros = True
                                sMsg = sMsg & "Data" & ";"
                            End If
                        Else
                            bErros = True
                            sMsg = sMsg & "Data" & ";"
                        End If
                        ' The text is rearranged from character positions 1-4, 6-7 and 9-10,
                        ' turning yyyy-MM-dd into dd-MM-yyyy. This runs even when the date failed
                        ' the checks above, and an empty cell gives "--".
                        rowNova.Item("Data") = Mid(row.Item(2).ToString, 9, 2) & "-" & Mid(row.Item(2).ToString, 6, 2) & "-" & Mid(row.Item(2).ToString, 1, 4)


                        'No Doc
                        If Not IsDBNull(row.Item(0)) Then
                            If Trim(row.Item(0)) > "" Then
                                rowNova.Item("NoDoc") = row.Item(0).ToString
                            Else
                                bErros = True
                                rowNova.Item("NoDoc") = row.Item(0).ToString
                                sMsg = sMsg & "NoDoc" & ";"
                            End If
                        Else
                            bErros = True
                            rowNova.Item("NoDoc") = row.Item(0).ToString
                            sMsg = sMsg & "NoDoc" & ";"
                        End If


                        'Descr
                        rowNova.Item("Descr") = row.Item(1) & "/" & row.Item(0) & " de " & rowNova.Item("Data")

                        ' Valor
                        If Not IsDBNull(row.Item(7)) Then
                            If IsNumeric(row.Item(7)) Then
                                ' VerificaNumero takes the cell ByRef, so its trimmed text with
                                ' commas turned into dots is written back into the cell; the
                                ' Replace below turns the dots back into commas before
                                ' TransformaEmDouble converts it.
                                If VerificaNumero(row.Item(7), True) = False Then
                                    bErros = True
                                    sMsg = sMsg & "Valor ;"
                                    rowNova.Item("Valor") = 0
                                Else
                                    row.Item(7) = Replace(row.Item(7), ".", ",")
                                    rowNova.Item("Valor") = TransformaEmDouble(row.Item(7))
                                End If
                            Else
                                bErros = True
                                sMsg = sMsg & "Valor,"
                                rowNova.Item("Valor") = 0
                            End If
                        Else
                            rowNova.Item("Valor") = 0
                        End If

                        'Iva
                        rowNova.Item("Iva") = Math.Round(TransformaEmDouble(row.Item(7)) * dIva / 100, 2)

                        ' Tp Doc
                        If Not IsDBNull(row.Item(1)) Then
                            ' Only FA and AV, in any letter case, pick an internal document type
                            ' from the parameters; any other sigla sends an empty type to
                            ' LerDocumento and leaves Sigla empty.
                            If UCase(row.Item(1)) = "FA" Then
                                sTp = sTpDocFT
                                rowNova.Item("Sigla") = row.Item(1)
                            ElseIf UCase(row.Item(1)) = "AV" Then
                                sTp = sTpDocAV
                                rowNova.Item("Sigla") = row.Item(1)
                                ' AV rows add the referenced invoice number from column 9 to the
                                ' description built above.
                                rowNova.Item("Descr") = rowNova.Item("Descr") & " (Referente à FA " & row.Item(9)
                            Else
                                sTp = ""
                                rowNova.Item("Sigla") = ""
                            End If
                            ' The chosen type must exist in the document table; otherwise TpDoc is
                            ' still shown but the row gets a TpDoc error.
                            myDt = oRecPag.LerDocumento(sTp)

                            If myDt.Rows.Count > 0 Then
                                rowNova.Item("TpDoc") = sTp
                            Else
                                bErros = True
                                rowNova.Item("TpDoc") = sTp
                                sMsg = sMsg & "TpDoc" & ";"
                            End If
                        Else
                            bErros = True
                            ' DBNull converts to an empty string, so a null sigla shows an empty
                            ' TpDoc.
                            rowNova.Item("Tpdoc") = row.Item(1).ToString
                            sMsg = sMsg & "TpDoc" & ";"
                        End If

                        ' Centro de Custo
                        If Not IsDBNull(row.Item(3)) Then
                            ' The sheet code is translated through LerCC_Param, called with 3,
                            ' into an internal cost centre, which must then exist according to
                            ' LerCentroCusto. An empty cell is allowed and leaves CCusto empty, so
                            ' no cost centre records are posted for that row.
                            myDt = oDados.LerCC_Param(row.Item(3), 3)
                            If myDt.Rows.Count > 0 Then
                                rowNova.Item("CCusto") = myDt.Rows(0).Item("CCusto")
                                myDt = oRecPag.LerCentroCusto(rowNova.Item("CCusto"))
                                If myDt.Rows.Count > 0 Then
                                Else
                                    bErros = True
                                    sMsg = sMsg & "CCusto" & ";"
                                End If
                            Else
                                bErros = True
                                rowNova.Item("CCusto") = row.Item(3).ToString
                                sMsg = sMsg & "CCusto" & ";"
                            End If
                        Else
                            rowNova.Item("CCusto") = row.Item(3).ToString
                        End If

                        ' Accounts are copied from the matching parameter set; rows with any other
                        ' sigla get none.
                        If UCase(row.Item(1).ToString) = "FA" Then
                            rowNova.Item("ContaTerc") = sContasFT(1)
                            rowNova.Item("ContaCompras") = sContasFT(2)
                            rowNova.Item("IvaLiq") = sContasFT(3)
                            rowNova.Item("IvaDed") = sContasFT(4)
                        ElseIf UCase(row.Item(1).ToString) = "AV" Then
                            rowNova.Item("ContaTerc") = sContasAV(1)
                            rowNova.Item("ContaCompras") = sContasAV(2)
                            rowNova.Item("IvaLiq") = sContasAV(3)
                            rowNova.Item("IvaDed") = sContasAV(4)
                        End If

                        ' Mid drops the trailing separator, so "Data;NoDoc;" becomes "Data;NoDoc".
                        ' A single row with Erro 1 keeps BtGerar disabled for the whole file.
                        If bErros = True Then
                            sMsg = Mid(sMsg, 1, Len(sMsg) - 1)
                            rowNova.Item("Erro") = 1
                            rowNova.Item("Msg") = sMsg
                            bTemErros = True
                            bGerar = False
                        Else

                            ' Clean rows are checked first against stored movements by type,
                            ' number and sheet date, then against earlier rows of this file. Both
                            ' cases give Erro 2, which shows in orange, does not block generation
                            ' and is skipped by Processar.
                            myDt = oDados.ValidaMovimento_B(rowNova.Item("TpDoc"), rowNova.Item("NoDoc"), row.Item(2))
                            If myDt.Rows.Count > 0 Then
                                sMsg = sMsg & "Documento já importado"
                                rowNova.Item("Msg") = sMsg
                                rowNova.Item("Erro") = 2
                            Else
                                Dim bRepetido As Boolean = False
                                ' Only rows that passed every check reach this call, so only they
                                ' are recorded in aDoc; a later copy of a row with Erro 1 is not
                                ' reported as repeated.
                                DocumentoRepetido(rowNova.Item("TpDoc"), rowNova.Item("NoDoc"), bRepetido, aDoc)
                                If bRepetido = True Then
                                    sMsg = sMsg & "Documento repetido"
                                    rowNova.Item("Msg") = sMsg
                                    rowNova.Item("Erro") = 2
                                Else
                                    rowNova.Item("Erro") = 0
                                    rowNova.Item("Msg") = ""
                                End If
                            End If
                        End If
                        myExcel.Rows.Add(rowNova)


                    End If
                Next
                ' BtGerar is enabled only when no row has Erro 1; the grid stays visible either
                ' way so the marked rows can be read.
                If bGerar = True Then
                    BtGerar.Enabled = True
                Else
                    MsgBox("Existem anomalias na importação!", vbCritical, "Importar CTB CALVITOR")
                    Exit Sub
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Checks characters only: after trimming and turning commas into dots, each character must be
    ''' a digit or a dot, and also may be a minus sign when bSinal is True. Count and position are
    ''' not checked and an empty string returns True, so the caller pairs it with IsNumeric for the
    ''' overall shape. The cleaned text goes back through the ByRef argument.
    ''' </summary>
    Public Function VerificaNumero(ByRef sTemp As String, ByVal bSinal As Boolean)
        Dim iPos As Short
        Dim bTemp As Boolean = True
        sTemp = Trim(sTemp)
        sTemp = Replace(sTemp, ",", ".")
        For iPos = 1 To Len(sTemp)
            If bSinal = False Then
                If (Mid(sTemp, iPos, 1) >= "0" And Mid(sTemp, iPos, 1) <= "9" Or Mid(sTemp, iPos, 1) = ".") Then

                Else
                    bTemp = False
                    Exit For
                End If

            Else
                If (Mid(sTemp, iPos, 1) >= "0" And Mid(sTemp, iPos, 1) <= "9" Or Mid(sTemp, iPos, 1) = "." Or Mid(sTemp, iPos, 1) = "-") Then

                Else
                    bTemp = False
                    Exit For
                End If
            End If
        Next
        Return bTemp

    End Function
    ''' <summary>
    ''' Sets bCampoCerto True only when the text is not empty, holds only digits (ASCII 48 to 57),
    ''' '-' (45) and '/' (47), and has exactly two dashes or exactly two slashes. yyyy-MM-dd and
    ''' dd/MM/yyyy pass; one dash with one slash fails, as does any letter or space.
    ''' </summary>
    Public Sub TestaCampoData(ByRef sData As String, ByRef bCampoCerto As Boolean)
        Dim iPos, iTraco, iBarra As Short
        If sData = "" Then
            bCampoCerto = False
            Exit Sub
        End If
        For iPos = 1 To Len(sData)
            If ((Asc(Mid(sData, iPos, 1)) >= 48 And Asc(Mid(sData, iPos, 1)) <= 57) Or Asc(Mid(sData, iPos, 1)) = 45 Or Asc(Mid(sData, iPos, 1)) = 47) Then
                If Mid(sData, iPos, 1) = "-" Then
                    iTraco = iTraco + 1
                End If
                If Mid(sData, iPos, 1) = "/" Then
                    iBarra = iBarra + 1
                End If
            Else
                bCampoCerto = False
                Exit Sub
            End If
        Next
        If iTraco = 2 Or iBarra = 2 Then
            bCampoCerto = True
        Else
            bCampoCerto = False
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Applies the visual style and the add, remove and edit permissions passed in.
    ''' </summary>
    Public Sub ActGrelha(ByVal bPodeAdicionar As Boolean, ByVal bPodeApagar As Boolean, ByVal bPodeEditar As Boolean)
        With Grid
            .GridVisualStyles = Syncfusion.Windows.Forms.GridVisualStyles.Office2007Blue
            .EnableAutoSize = True
            .Table.DefaultRecordRowHeight = 20
            .Table.DefaultColumnHeaderRowHeight = 20
            .AllowedOptimizations = Syncfusion.Grouping.EngineOptimizations.DisableCounters
            .TableOptions.ListBoxSelectionMode = System.Windows.Forms.SelectionMode.One
            .TableOptions.ListBoxSelectionColorOptions = Syncfusion.Windows.Forms.Grid.Grouping.GridListBoxSelectionColorOptions.OfficeColors
            .TableDescriptor.AllowEdit = bPodeEditar
            .TableDescriptor.AllowNew = bPodeAdicionar
            .TableDescriptor.AllowRemove = bPodeApagar
            .TopLevelGroupOptions.ShowCaption = False
            .BorderStyle = System.Windows.Forms.BorderStyle.None
        End With
    End Sub
    ''' <summary>
    ''' Setting DataSource to Nothing first makes the grid rebuild its columns from the new myExcel.
    ''' Every column gets a filter, rows are painted red for Erro 1 and orange for Erro 2, and
    ''' Sigla, the four account columns and Erro are hidden from view while staying in the records
    ''' Processar reads.
    ''' </summary>
    Public Sub ActGrelhaCampos()
        With Grid
            .DataSource = Nothing
            .DataSource = myExcel

            .TableOptions.AllowSelection = Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend
            .TableModel.Options.AlphaBlendSelectionColor = Color.BlueViolet

            .TopLevelGroupOptions.ShowCaption = False
            Dim myFilter As New Syncfusion.GridHelperClasses.GridDynamicFilter
            myFilter.WireGrid(Grid)
            .TopLevelGroupOptions.ShowFilterBar = True

            Dim j As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptorCollectionEnumerator
            Dim myCd As Syncfusion.Windows.Forms.Grid.Grouping.GridColumnDescriptor
            j = .TableDescriptor.Columns.GetEnumerator()
            Do While (j.MoveNext() = True)
                myCd = j.Current
                myCd.AllowFilter = True
            Loop

            Dim cfds As New Syncfusion.Windows.Forms.Grid.Grouping.GridConditionalFormatDescriptor

            cfds.Appearance.AnyRecordFieldCell.Interior = New Syncfusion.Drawing.BrushInfo(Color.Red)
            cfds.Appearance.AnyRecordFieldCell.TextColor = Color.White
            cfds.Expression = "[Erro] =1"
            .TableDescriptor.ConditionalFormats.Add(cfds)

            Dim cfds1 As New Syncfusion.Windows.Forms.Grid.Grouping.GridConditionalFormatDescriptor

            cfds1.Appearance.AnyRecordFieldCell.Interior = New Syncfusion.Drawing.BrushInfo(Color.Orange)
            cfds1.Appearance.AnyRecordFieldCell.TextColor = Color.Black
            cfds1.Expression = "[Erro] =2"
            .TableDescriptor.ConditionalFormats.Add(cfds1)


            .TableDescriptor.Columns("Data").Width = 80
            .TableDescriptor.Columns("Data").HeaderText = "Data"
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.Format = "dd-MM-yyyy"
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Data").Appearance.AnyRecordFieldCell.ShowButtons = GridShowButtons.Hide
            .TableDescriptor.Columns("Data").ReadOnly = True

            .TableDescriptor.Columns("TpDoc").Width = 80
            .TableDescriptor.Columns("TpDoc").HeaderText = "Tipo Doc."
            .TableDescriptor.Columns("TpDoc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("TpDoc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("TpDoc").ReadOnly = True

            .TableDescriptor.Columns("NoDoc").Width = 100
            .TableDescriptor.Columns("NoDoc").HeaderText = "No Doc."
            .TableDescriptor.Columns("NoDoc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("NoDoc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("NoDoc").ReadOnly = True

            .TableDescriptor.Columns("CCusto").Width = 90
            .TableDescriptor.Columns("CCusto").HeaderText = "CCusto"
            .TableDescriptor.Columns("CCusto").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("CCusto").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("CCusto").ReadOnly = True

            .TableDescriptor.Columns("Valor").Width = 100
            .TableDescriptor.Columns("Valor").HeaderText = "Valor"
            .TableDescriptor.Columns("Valor").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("Valor").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            ' The third section shows a zero value as a blank space instead of 0.00.
            .TableDescriptor.Columns("Valor").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"
            .TableDescriptor.Columns("Valor").ReadOnly = True

            .TableDescriptor.Columns("Iva").Width = 100
            .TableDescriptor.Columns("Iva").HeaderText = "Iva"
            .TableDescriptor.Columns("Iva").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Right
            .TableDescriptor.Columns("Iva").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Iva").Appearance.AnyRecordFieldCell.Format = "### ### ##0.00;;' '"
            .TableDescriptor.Columns("Iva").ReadOnly = True

            .TableDescriptor.Columns("Descr").Width = 350
            .TableDescriptor.Columns("Descr").HeaderText = "Descritivo"
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Descr").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Descr").ReadOnly = True

            .TableDescriptor.Columns("Sigla").Width = 50
            .TableDescriptor.Columns("Sigla").HeaderText = "Sigla"
            .TableDescriptor.Columns("Sigla").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Sigla").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.VisibleColumns.Remove("Sigla")

            .TableDescriptor.Columns("ContaTerc").Width = 90
            .TableDescriptor.Columns("ContaTerc").HeaderText = "Terc"
            .TableDescriptor.Columns("ContaTerc").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ContaTerc").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.VisibleColumns.Remove("ContaTerc")

            .TableDescriptor.Columns("ContaCompras").Width = 90
            .TableDescriptor.Columns("ContaCompras").HeaderText = "Compras"
            .TableDescriptor.Columns("ContaCompras").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("ContaCompras").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.VisibleColumns.Remove("ContaCompras")

            .TableDescriptor.Columns("IvaLiq").Width = 90
            .TableDescriptor.Columns("IvaLiq").HeaderText = "IvaLiq"
            .TableDescriptor.Columns("IvaLiq").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("IvaLiq").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.VisibleColumns.Remove("IvaLiq")

            .TableDescriptor.Columns("IvaDed").Width = 90
            .TableDescriptor.Columns("IvaDed").HeaderText = "IvaDed"
            .TableDescriptor.Columns("IvaDed").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("IvaDed").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.VisibleColumns.Remove("IvaDed")

            .TableDescriptor.Columns("Msg").Width = 200
            .TableDescriptor.Columns("Msg").HeaderText = "Msg"
            .TableDescriptor.Columns("Msg").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Msg").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.Columns("Msg").ReadOnly = True

            .TableDescriptor.Columns("Erro").Width = 40
            .TableDescriptor.Columns("Erro").HeaderText = "Erro"
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.HorizontalAlignment = GridHorizontalAlignment.Left
            .TableDescriptor.Columns("Erro").Appearance.AnyRecordFieldCell.VerticalAlignment = GridVerticalAlignment.Middle
            .TableDescriptor.VisibleColumns.Remove("Erro")

        End With
    End Sub

    ''' <summary>
    ''' The Valor from LerTipoNumero sets the journal numbering for the whole run; without a row,
    ''' annual numbering (0) is used. After posting, the cancel handler resets the form and disables
    ''' BtGerar again.
    ''' </summary>
    Private Sub BtGerar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtGerar.Click
        Dim dtTNum As DataTable = oRecPag.LerTipoNumero

        If dtTNum.Rows.Count > 0 Then
            iTipoNumero = dtTNum.Rows(0).Item("Valor")
        Else
            iTipoNumero = 0
        End If


        Processar()

        ' The form is always cleared after posting.
        btCancGerar_Click(sender, e)

    End Sub
    Public Sub Processar()

        Dim ii As Long
        Dim loopReg As Long
        Dim myRow As Syncfusion.Grouping.Record
        Dim dtUltReg As DataTable
        Dim iUltReg As Long
        Dim sDescr As String = String.Empty
        Dim sC(4) As String
        Dim dVd(4) As Decimal
        Dim dVc(4) As Decimal
        Dim sCCusto(4) As String
        Dim dValor As Decimal
        Dim sTpDocCALVITOR As String = ""
        Dim sDataCALVITOR As String = ""
        Dim sNoDocCALVITOR As String = ""


        ii = Grid.Table.Records.Count - 1
        dtUltReg = oRecPag.LerProximoNReg
        ' Without a row the count starts at 0, so the first document becomes register 1.
        If dtUltReg.Rows.Count > 0 Then
            iUltReg = dtUltReg.Rows(0).Item("N")
        Else
            iUltReg = 0
        End If

        For loopReg = 0 To ii
            myRow = Grid.Table.Records(loopReg)



            ' Rows with Erro 1 or 2 are skipped without a message.
            If myRow.GetValue("Erro") = 0 Then
                sC(1) = myRow.GetValue("ContaTerc")
                sC(2) = myRow.GetValue("ContaCompras")
                sC(3) = myRow.GetValue("IvaLiq")
                sC(4) = myRow.GetValue("IvaDed")

                sCCusto(2) = myRow.GetValue("CCusto")
                sCCusto(1) = ""
                sCCusto(3) = ""
                sCCusto(4) = ""

                ' An FA with Valor 100 and Iva 23 posts ContaCompras debit 100, ContaTerc credit
                ' 100, IvaDed debit 23 and IvaLiq credit 23; every other sigla posts the mirror
                ' image. Debits and credits each total 123, the dValor sent to the journal header.
                If UCase(myRow.GetValue("Sigla")) = "FA" Then
                    dVd(1) = 0
                    dVc(1) = myRow.GetValue("Valor")
                    dVd(2) = myRow.GetValue("Valor")
                    dVc(2) = 0
                    dVd(3) = 0
                    dVc(3) = myRow.GetValue("Iva")
                    dVd(4) = myRow.GetValue("Iva")
                    dVc(4) = 0

                Else
                    dVd(1) = myRow.GetValue("Valor")
                    dVc(1) = 0
                    dVd(2) = 0
                    dVc(2) = myRow.GetValue("Valor")
                    dVd(3) = myRow.GetValue("Iva")
                    dVc(3) = 0
                    dVd(4) = 0
                    dVc(4) = myRow.GetValue("Iva")

                End If
                sTpDocCALVITOR = myRow.GetValue("TpDoc").ToString
                sDataCALVITOR = myRow.GetValue("Data").ToString
                sNoDocCALVITOR = myRow.GetValue("NoDoc").ToString

                sDescr = myRow.GetValue("Descr").ToString

                dValor = myRow.GetValue("Valor") + myRow.GetValue("Iva")

                ''Grava em Diário/Movimentos/MovDeb/MovCred
                GravaMovimentos(sC, sCCusto, dVd, dVc, sDataCALVITOR, sTpDocCALVITOR, sNoDocCALVITOR, iUltReg, sDescr, dValor)

            End If
        Next
    End Sub
    ''' <summary>
    ''' NoReg is ByRef and raised before anything is written, so the first document gets the last
    ''' stored register plus one and the caller's counter stays in step. Lines are numbered 1 to
    ''' UBound(sConta), so element 0 of the arrays is never written. Cost centre records are written
    ''' only for lines whose cost centre is not blank, and the journal header comes last.
    ''' </summary>
    Public Sub GravaMovimentos(ByVal sConta() As String, ByVal sCCusto() As String, ByVal dVDebito() As Decimal, ByVal dVCredito() As Decimal, ByVal sData As String, ByVal sTpDoc As String, ByVal sNoDoc As String, ByRef NoReg As Long, ByVal sDescr As String, ByVal dValor As Decimal)
        NoReg = NoReg + 1
        Dim i As Long
        For i = 1 To UBound(sConta)
            GravaMovimentoGeral(sConta(i), sCCusto(i), dVDebito(i), dVCredito(i), sData, sTpDoc, sNoDoc, NoReg, i)

            ''Grava movimentos de CC
            If sCCusto(i) > "" Then
                GravaMovimentoCC(NoReg, i, sData, sConta(i), sCCusto(i), dVDebito(i), dVCredito(i))

                ''Grava Movimentos CC explodidos
                GravaContaCC(sData, sConta(i), sCCusto(i), dVDebito(i), dVCredito(i))
            End If
        Next

        GravaDiarioAcumulado(NoReg, sData, sDescr, sNoDoc, sTpDoc, dValor)

    End Sub
    ''' <summary>
    ''' Writes one account line into a new row of the table LerMovimento(-1) returns, with fixed
    ''' defaults for the tax and reconciliation fields, then adds the amount to the account's
    ''' monthly Deb or Cre total. sData is stored as given in Data and DatD, and Month and Day must
    ''' be able to parse it.
    ''' </summary>
    Public Sub GravaMovimentoGeral(ByVal sC As String, ByVal sCC As String, ByVal dVd As Decimal, ByVal dVc As Decimal, ByVal sData As String, ByVal sTpDoc As String, ByVal sNoDoc As String, ByVal NoReg As Long, ByVal iz As Long)
        Dim dtMov As DataTable
        Dim rwMov As DataRow
        Dim sMovimento As String ''Indica sigla (Deb ou Cre)
        Dim dValor As Decimal

        dtMov = oRecPag.LerMovimento(-1)

        rwMov = dtMov.NewRow
        rwMov.Item("Via") = 0
        rwMov.Item("NReg") = NoReg
        rwMov.Item("NLin") = iz
        rwMov.Item("Cntb") = "G"
        rwMov.Item("CConta") = sC
        rwMov.Item("Nmes") = Month(sData)
        rwMov.Item("Data") = sData
        rwMov.Item("EDeRIC") = 0
        rwMov.Item("TDoc") = sTpDoc
        ' Document numbers longer than 20 characters are cut to their first 20.
        rwMov.Item("NDoc") = Mid(sNoDoc, 1, 20)
        rwMov.Item("DatD") = sData

        ' Any debit other than zero, a negative one included, makes the line a debit. A line where
        ' both values are zero is written as a credit of 0.
        If dVd <> 0 Then
            rwMov.Item("D_C") = "D"
            rwMov.Item("ValM") = dVd
            rwMov.Item("Val") = dVd

            sMovimento = "Deb"
            dValor = dVd
        Else
            rwMov.Item("D_C") = "C"
            rwMov.Item("ValM") = dVc
            rwMov.Item("Val") = dVc

            sMovimento = "Cre"
            dValor = dVc
        End If

        rwMov.Item("Moe") = "e"
        If sCC > "" Then
            rwMov.Item("TemCC") = 1
        Else
            rwMov.Item("TemCC") = 0
        End If

        rwMov.Item("COpGrav") = "Externo"
        rwMov.Item("DatGrav") = Now
        rwMov.Item("CIFis") = ""
        rwMov.Item("IvaRg") = ""
        rwMov.Item("EFis") = "C"

        rwMov.Item("TxIva") = 0
        rwMov.Item("ValIvaM") = 0
        rwMov.Item("ValIva") = 0
        rwMov.Item("ValIncM") = 0
        rwMov.Item("ValInc") = 0
        rwMov.Item("CContaInc") = ""
        rwMov.Item("DEIL") = ""
        rwMov.Item("IncIR") = 0
        rwMov.Item("AnoR") = 0
        rwMov.Item("IncIS") = 0
        rwMov.Item("LiqIS") = 0
        rwMov.Item("ComIS") = 0
        rwMov.Item("LocIS") = ""
        rwMov.Item("TACP") = ""
        rwMov.Item("TMRG") = 0
        rwMov.Item("CMRG") = 0
        rwMov.Item("NPRg") = ""
        rwMov.Item("NMesRec") = 99
        rwMov.Item("GUID") = ""
        ' Day and month without padding: day 5 of month 3 gives "5/3".
        rwMov.Item("OBS") = Day(sData) & "/" & Month(sData)
        rwMov.Item("RiCDRCntb") = ""
        rwMov.Item("RiCDRCConta") = ""
        rwMov.Item("RiCDRTDOC") = 0
        rwMov.Item("RiCDRNDOC") = ""
        rwMov.Item("AnoMesDocRg") = ""
        rwMov.Item("ValIvaNDedM") = 0
        rwMov.Item("ValIvaNDed") = 0
        rwMov.Item("TemIvaNDedInc") = 0

        ' Same debit-first rule as D_C above: the amount goes on its own side and the other side
        ' gets 0.
        If dVd <> 0 Then
            rwMov.Item("ValM_D") = dVd
            rwMov.Item("ValM_C") = 0
        Else
            rwMov.Item("ValM_D") = 0
            rwMov.Item("ValM_C") = dVc
        End If
        rwMov.Item("CPais") = ""
        dtMov.Rows.Add(rwMov)
        oRecPag.GravaMovimento(dtMov)

        ''Actualiza os DebMes/CreMes do Plano de Contas
        Dim sCampoConta As String
        ' The field name is Deb or Cre followed by the month number, so a credit in month 3
        ' updates Cre3. When LerAcConta returns no row for the account, no total is updated.
        sCampoConta = sMovimento & Month(sData)

        dtMov = oRecPag.LerAcConta(sC)
        If dtMov.Rows.Count > 0 Then
            dtMov.Rows(0).Item(sCampoConta) = TransformaEmDouble(dtMov.Rows(0).Item(sCampoConta)) + dValor
            dtMov.Rows(0).Item("DBTS") = Now
            oRecPag.GravaAc(dtMov, sC)
        End If

    End Sub
    ''' <summary>
    ''' Writes the cost centre split of one account line: the whole amount goes to a single level-1
    ''' cost centre at 100 percent, levels 2 to 4 are left blank, and D_C follows the same
    ''' debit-first rule as GravaMovimentoGeral.
    ''' </summary>
    Public Sub GravaMovimentoCC(ByVal NoReg As Long, ByVal ix As Long, ByVal sData As String, ByVal sC As String, ByVal sCC As String, ByVal dVd As Decimal, ByVal dVc As Decimal)
        Dim dtMov As DataTable
        Dim rwMov As DataRow
        Dim dValor As Decimal
        Dim sMovimento As String

        If dVd <> 0 Then
            dValor = dVd
            sMovimento = "D"
        Else
            dValor = dVc
            sMovimento = "C"
        End If

        dtMov = oRecPag.LerMovimentoCC(-1)
        rwMov = dtMov.NewRow
        rwMov.Item("NReg") = NoReg
        rwMov.Item("NLin") = ix
        rwMov.Item("Num") = 1
        rwMov.Item("NMes") = Month(sData)
        rwMov.Item("Cntb") = "G"
        rwMov.Item("CConta") = sC
        rwMov.Item("TCeCu1") = 1
        rwMov.Item("CCeCu1") = sCC
        rwMov.Item("TCeCu2") = 0
        rwMov.Item("CCeCu2") = ""
        rwMov.Item("TCeCu3") = 0
        rwMov.Item("CCeCu3") = ""
        rwMov.Item("TCeCu4") = 0
        rwMov.Item("CCeCu4") = ""
        rwMov.Item("ValM") = dValor
        rwMov.Item("Moe") = "e"
        rwMov.Item("Val") = dValor
        rwMov.Item("D_C") = sMovimento
        rwMov.Item("ValP") = 100

        dtMov.Rows.Add(rwMov)
        oRecPag.GravaMovimentoCC(dtMov)
    End Sub
    ''' <summary>
    ''' Keeps running monthly totals per account and cost centre. An existing row gets the amount
    ''' added to its Deb or Cre month field; otherwise a new row is built with Deb1 to Deb15 and
    ''' Cre1 to Cre15 at 0 and only the current month filled. Example: a first credit of 100 in
    ''' month 3 creates a row with Cre3 = 100.
    ''' </summary>
    Public Sub GravaContaCC(ByVal sData As String, ByVal sC As String, ByVal sCC As String, ByVal dVd As Decimal, ByVal dVc As Decimal)
        Dim dtCC As DataTable
        Dim dValor As Decimal
        Dim sMovimento As String
        Dim sCampoMes As String
        Dim ii As Short

        If dVd <> 0 Then
            dValor = dVd
            sMovimento = "Deb"
        Else
            dValor = dVc
            sMovimento = "Cre"
        End If

        sCampoMes = sMovimento & Month(sData)

        dtCC = oRecPag.LerContaCC(sC, sCC)
        If dtCC.Rows.Count > 0 Then
            dtCC.Rows(0).Item(sCampoMes) = TransformaEmDouble(dtCC.Rows(0).Item(sCampoMes)) + dValor
        Else
            Dim rowReg1 As DataRow
            rowReg1 = dtCC.NewRow
            rowReg1.Item("Cntb") = "G"
            rowReg1.Item("TCeCu") = 1
            rowReg1.Item("CCeCu") = sCC
            rowReg1.Item("CConta") = sC
            ' All 15 pairs are set so every month field of the new row starts at 0.
            For ii = 1 To 15
                sCampoMes = "Deb" & ii
                rowReg1.Item(sCampoMes) = 0
                sCampoMes = "Cre" & ii
                rowReg1.Item(sCampoMes) = 0
            Next
            sCampoMes = sMovimento & Month(sData)
            rowReg1.Item(sCampoMes) = dValor
            dtCC.Rows.Add(rowReg1)
        End If
        oRecPag.GravaContaCC(dtCC, sC, sCC)

        ''Actualiza AC CC
        sCampoMes = sMovimento & Month(sData)
        ' The cost centre's own totals are updated only when LerAcCCusto finds a row; none is
        ' created here.
        dtCC = oRecPag.LerAcCCusto(sCC)
        If dtCC.Rows.Count > 0 Then
            dtCC.Rows(0).Item(sCampoMes) = TransformaEmDouble(dtCC.Rows(0).Item(sCampoMes)) + dValor
            oRecPag.GravaAcCCusto(dtCC, sCC)
        End If

    End Sub
    ''' <summary>
    ''' Writes the journal header for one register. With annual numbering the number is the N from
    ''' LerProximoNDiarAnual plus one, or 1 when there is no row or N is 0. With monthly numbering
    ''' the first entry of month m is m * 100000 + 1, so month 3 starts at 300001 and goes on 300002
    ''' and so on. The number is read again for every document, so each GravaCab must be visible to
    ''' the next read.
    ''' </summary>
    Public Sub GravaDiarioAcumulado(ByVal NoReg As Long, ByVal sData As String, ByVal sDescr As String, ByVal sNoDoc As String, ByVal sTpDoc As String, ByVal dValor As Decimal)
        Dim dtDiar As DataTable
        Dim rwDiar As DataRow
        Dim lNumero As Long
        Dim dtProximoNum As DataTable
        ''Tipo de Numeração do Diário
        If iTipoNumero = 0 Then
            dtProximoNum = oRecPag.LerProximoNDiarAnual(Tb_Diario.Text)
            If dtProximoNum.Rows.Count > 0 Then
                If dtProximoNum.Rows(0).Item("N") = 0 Then
                    lNumero = 1
                Else
                    lNumero = dtProximoNum.Rows(0).Item("N") + 1
                End If
            Else
                lNumero = 1
            End If
        Else
            dtProximoNum = oRecPag.LerProximoNDiarMensal(Tb_Diario.Text, Month(sData))
            If dtProximoNum.Rows.Count > 0 Then
                If dtProximoNum.Rows(0).Item("N") = 0 Then
                    lNumero = Month(sData) * 100000 + 1
                Else
                    lNumero = dtProximoNum.Rows(0).Item("N") + 1
                End If
            Else
                lNumero = Month(sData) * 100000 + 1
            End If

        End If


        dtDiar = oRecPag.LerCab(-1)

        rwDiar = dtDiar.NewRow()
        rwDiar.Item("NReg") = NoReg
        rwDiar.Item("DR") = Tb_Diario.Text
        rwDiar.Item("NInt") = lNumero
        rwDiar.Item("Cntb") = "G"
        rwDiar.Item("NMes") = Month(sData)
        rwDiar.Item("Data") = sData
        rwDiar.Item("TLan") = sTipoLan
        ' The description is limited to 100 characters and the document number to 20.
        rwDiar.Item("Descr") = Mid(sDescr, 1, 100)
        rwDiar.Item("EDeRic") = 0
        ' Debit and credit totals are both Valor plus Iva, matching the four lines written for the
        ' register.
        rwDiar.Item("Cntb_D") = dValor
        rwDiar.Item("Cntb_C") = dValor
        rwDiar.Item("Anali_D") = 0
        rwDiar.Item("Anali_C") = 0
        rwDiar.Item("TDoc1") = sTpDoc
        rwDiar.Item("NDoc1") = Mid(sNoDoc, 1, 20)
        rwDiar.Item("DatCria") = Now
        rwDiar.Item("COpCria") = "Externo"
        rwDiar.Item("GID") = ""
        rwDiar.Item("DBTS") = Now
        rwDiar.Item("DatD1") = sData
        rwDiar.Item("Anul") = 0

        dtDiar.Rows.Add(rwDiar)
        oRecPag.GravaCab(dtDiar)

    End Sub
    ''' <summary>
    ''' Creates the import parameter table on the session connection. Its column names match the
    ''' fields this form reads from GetParametros: Diario, and Sigla, TpDoc and the four account
    ''' columns.
    ''' </summary>
    Public Sub CriarTabelas()
        Dim SQL As String = String.Empty
        Dim sc As New Geral.AcessoDados With {.ConectionString = mySession.ConnectionString.ToString}

        SQL = "CREATE Table [dbo].[isi_IMP_Parametros]("
        SQL = SQL & " [Tipo] [smallint] Not NULL,    [Diario] [smallint] NULL,    [CC] [nvarchar](10) NULL,    [CCusto] [nvarchar](10) NULL,    [Sigla] [nvarchar](10) NULL,"
        SQL = SQL & " [TpDoc] [smallint] NULL,    [ContaTerc] [nvarchar](19) NULL,    [ContaCompras] [nvarchar](19) NULL,    [IvaLiq] [nvarchar](19) NULL,"
        SQL = SQL & " [IvaDed] [nvarchar](19) NULL"
        SQL = SQL & " ) ON [PRIMARY]"
        sc.ExecutaSql(SQL)

    End Sub
    ''' <summary>
    ''' Builds the key "$type$#number#" and scans sDocs; a match sets bExiste and returns, otherwise
    ''' the key is appended. The delimiters keep type 1 with number 23 apart from type 12 with
    ''' number 3. bExiste is only ever set to True, so the caller must start it at False.
    ''' </summary>
    Public Sub DocumentoRepetido(ByVal sTp As String, ByVal sNDoc As String, ByRef bExiste As Boolean, ByRef sDocs() As String)
        Dim iPos1, iPos2 As Short
        Dim sLTR As String = "$" & sTp & "$#" & sNDoc & "#"

        iPos2 = UBound(sDocs)
        For iPos1 = 0 To iPos2
            If sDocs(iPos1) = sLTR Then
                bExiste = True
                Exit Sub
            End If
        Next
        ' The grown array replaces the caller's array through ByRef, so later calls see all
        ' earlier keys.
        ReDim Preserve sDocs(UBound(sDocs) + 1)
        sDocs(UBound(sDocs)) = sLTR

    End Sub
End Class

' The forms share one screen and one database: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests' own database, calvitor_testes (tests/run.sh makes it), made anew from src/schema.sql
''' for each test, and the session connection string set on it as Sub Main sets it.
''' </summary>
Public Module Base
    Private ReadOnly oDados As New AcessoDados With {.ConectionString = "Server=127.0.0.1;Port=3306;Database=calvitor_testes;User ID=calvitor_testes;Password=calvitor_testes"}

    Public Sub Preparar(ParamArray sqls() As String)
        Dim sPasta As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(sPasta, "src", "schema.sql"))
            sPasta = Path.GetDirectoryName(sPasta.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        oDados.ExecutaSql("DROP DATABASE calvitor_testes; CREATE DATABASE calvitor_testes; USE calvitor_testes; " & File.ReadAllText(Path.Combine(sPasta, "src", "schema.sql")))
        mySession.ConnectionString = oDados.ConectionString
        Executar(sqls)
    End Sub

    Public Sub Executar(ParamArray sqls() As String)
        For Each sSql As String In sqls
            oDados.ExecutaSql(sSql)
        Next
    End Sub

    Public Function Ler(ByVal sSql As String) As DataTable
        Return oDados.DataTable_Get(sSql)
    End Function

    Public Function Valor(ByVal sSql As String) As Object
        Return Ler(sSql).Rows(0)(0)
    End Function
End Module

''' <summary>
''' Answers the dialogs the program opens while a test runs: each message box is read into
''' Mensagens and closed; any other modal form is handed to Responder.
''' </summary>
Public Class Ecra
    Implements IDisposable

    Public ReadOnly Mensagens As New List(Of String)
    Private ReadOnly Responder As Action(Of Form)
    Private oMostrado As Form
    Private ReadOnly Atendidos As New HashSet(Of Form)
    Private WithEvents oRelogio As New Timer With {.Interval = 50}

    Public Sub New(Optional ByVal responder As Action(Of Form) = Nothing)
        Me.Responder = responder
        oRelogio.Start()
    End Sub

    Private Sub oRelogio_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles oRelogio.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
            If f.GetType().Name = "MessageBoxForm" Then
                If Atendidos.Add(f) Then Mensagens.Add(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                f.Close()
            ElseIf f.Modal AndAlso f Is Form.ActiveForm AndAlso f IsNot oMostrado AndAlso Responder IsNot Nothing AndAlso Atendidos.Add(f) Then
                Responder(f)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oRelogio.Dispose()
    End Sub

    ''' <summary>Answers the file dialogs with these files, one each.</summary>
    Public Shared Function Ficheiro(ParamArray ficheiros() As String) As Action(Of Form)
        Dim fila As New Queue(Of String)(ficheiros)
        Return Sub(f)
                   f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fila.Dequeue()
                   f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Shows f modally, as the program's own message loop runs it (Tab and Enter move the focus
    ''' only there), and runs the steps one by one, each once the keys and dialogs of the one
    ''' before have run and f is active again; then closes it. A step's exception, or f not active
    ''' again within 20 seconds, is thrown here.
    ''' </summary>
    Public Sub Mostrar(ByVal f As Form, ParamArray passos() As Action)
        Dim fila As New Queue(Of Action)(passos)
        oMostrado = f
        Dim oErro As Exception = Nothing
        Dim dLimite As Date = Now.AddSeconds(20)
        Using oPassos As New Timer With {.Interval = 250}
            AddHandler oPassos.Tick, Sub()
                                         oPassos.Stop()
                                         Try
                                             If Form.ActiveForm IsNot f AndAlso Now < dLimite Then
                                             ElseIf fila.Count = 0 OrElse oErro IsNot Nothing OrElse Now >= dLimite Then
                                                 If oErro Is Nothing AndAlso Now >= dLimite Then oErro = New TimeoutException("O ecrã não voltou a estar activo.")
                                                 f.Close()
                                             Else
                                                 fila.Dequeue()()
                                                 dLimite = Now.AddSeconds(20)
                                             End If
                                         Catch ex As Exception
                                             oErro = ex
                                         End Try
                                         oPassos.Start()
                                     End Sub
            AddHandler f.Shown, Sub() oPassos.Start()
            f.ShowDialog()
        End Using
        If oErro IsNot Nothing Then Throw New Exception(oErro.Message, oErro)
    End Sub
End Class

''' <summary>
''' Writes a one-sheet .xlsx of the given rows: a String is a text cell, a number a number cell,
''' Nothing an empty cell.
''' </summary>
Public Module Livro
    Public Function Gravar(ParamArray linhas()() As Object) As String
        Dim sFicheiro As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".xlsx")
        Dim sFolha As String = ""
        For Each linha As Object() In linhas
            sFolha &= "<row>"
            For Each celula As Object In linha
                If celula Is Nothing Then
                    sFolha &= "<c/>"
                ElseIf TypeOf celula Is String Then
                    sFolha &= "<c t=""inlineStr""><is><t>" & SecurityElement.Escape(celula) & "</t></is></c>"
                Else
                    sFolha &= "<c><v>" & Convert.ToString(celula, CultureInfo.InvariantCulture) & "</v></c>"
                End If
            Next
            sFolha &= "</row>"
        Next
        Const Rel As String = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Const Pacote As String = "http://schemas.openxmlformats.org/package/2006/relationships"
        Const Folha As String = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Using zip As ZipArchive = ZipFile.Open(sFicheiro, ZipArchiveMode.Create)
            Escrever(zip, "[Content_Types].xml", "<Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>")
            Escrever(zip, "_rels/.rels", "<Relationships xmlns=""" & Pacote & """><Relationship Id=""rId1"" Type=""" & Rel & "/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            Escrever(zip, "xl/workbook.xml", "<workbook xmlns=""" & Folha & """ xmlns:r=""" & Rel & """><sheets><sheet name=""Folha1"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>")
            Escrever(zip, "xl/_rels/workbook.xml.rels", "<Relationships xmlns=""" & Pacote & """><Relationship Id=""rId1"" Type=""" & Rel & "/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>")
            Escrever(zip, "xl/worksheets/sheet1.xml", "<worksheet xmlns=""" & Folha & """><sheetData>" & sFolha & "</sheetData></worksheet>")
        End Using
        Return sFicheiro
    End Function

    Private Sub Escrever(ByVal zip As ZipArchive, ByVal sNome As String, ByVal sXml As String)
        Using escritor As New StreamWriter(zip.CreateEntry(sNome).Open())
            escritor.Write(sXml)
        End Using
    End Sub
End Module

' Stand-in for Geral, the maker's shared library (not to be had): only the members this program
' calls. AcessoDados runs the program's SQL Server statements on the MariaDB that stands in for
' its database (stubs/mariadb.sh), through the MySqlConnector package.

Namespace Geral

    Public Class Sessao
        Public Property ConnectionString As String
    End Class

    Public Module Variaveis
        Public mySession As New Sessao
    End Module

    Public Module Conversoes
        ' The number in a text or cell value, read in the current culture; 0 when there is none.
        Public Function TransformaEmDouble(ByVal valor As Object) As Double
            Dim dValor As Double
            Double.TryParse(Convert.ToString(valor), NumberStyles.Any, CultureInfo.CurrentCulture, dValor)
            Return dValor
        End Function

        Public Function TransformaEmDecimal(ByVal valor As Object) As Decimal
            Dim dValor As Decimal
            Decimal.TryParse(Convert.ToString(valor), NumberStyles.Any, CultureInfo.CurrentCulture, dValor)
            Return dValor
        End Function

        Public Function TransformaEmInteiro(ByVal valor As Object) As Integer
            Dim iValor As Integer
            Integer.TryParse(Convert.ToString(valor), NumberStyles.Any, CultureInfo.CurrentCulture, iValor)
            Return iValor
        End Function
    End Module

    Public Class AcessoDados
        Public Property ConectionString As String

        Public Function DataTable_Get(ByVal sSql As String) As DataTable
            Dim dt As New DataTable
            Using da As New MySqlDataAdapter(ParaMariaDb(sSql), ConectionString)
                da.Fill(dt)
            End Using
            Return dt
        End Function

        ' Writes the added and changed rows of dt back to the rows of the SELECT, matched on their
        ' primary key.
        Public Function DataTable_Set(ByVal dt As DataTable, ByVal sSql As String) As Boolean
            Try
                Using da As New MySqlDataAdapter(ParaMariaDb(sSql), ConectionString)
                    Using cb As New MySqlCommandBuilder(da) With {.ConflictOption = ConflictOption.OverwriteChanges}
                        da.Update(dt)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub ExecutaSql(ByVal sSql As String)
            Using cn As New MySqlConnection(ConectionString)
                cn.Open()
                Using cmd As New MySqlCommand(ParaMariaDb(sSql), cn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ' All statements in one transaction: False, and nothing written, when one fails.
        Public Function ExecutaSqlEmTransacao(ByVal sqlLista As List(Of String)) As Boolean
            Using cn As New MySqlConnection(ConectionString)
                cn.Open()
                Using tr As MySqlTransaction = cn.BeginTransaction()
                    Try
                        For Each sSql As String In sqlLista
                            Using cmd As New MySqlCommand(ParaMariaDb(sSql), cn, tr)
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                        tr.Commit()
                        Return True
                    Catch ex As Exception
                        tr.Rollback()
                        Return False
                    End Try
                End Using
            End Using
        End Function

        ' Turns the SQL Server forms of the given SQL into MariaDB's, outside quoted literals:
        ' [dbo]. and ON [PRIMARY] go, [names] and [types] lose their brackets, and
        ' Convert(DateTime, x, 102) becomes CAST(x AS DATETIME).
        Private Shared Function ParaMariaDb(ByVal sSql As String) As String
            Dim literais As New List(Of String)
            sSql = Regex.Replace(sSql, "'(?:[^']|'')*'", Function(m)
                                                             literais.Add(m.Value)
                                                             Return ChrW(1) & (literais.Count - 1) & ChrW(1)
                                                         End Function)
            sSql = Regex.Replace(sSql, "\[dbo\]\.|\s*\bON\s+\[PRIMARY\]", "", RegexOptions.IgnoreCase)
            sSql = Regex.Replace(sSql, "\[([^\]]*)\]", "$1")
            sSql = Regex.Replace(sSql, "Convert\s*\(\s*DateTime\s*,\s*([^,]+?)\s*,\s*102\s*\)", "CAST($1 AS DATETIME)", RegexOptions.IgnoreCase)
            Return Regex.Replace(sSql, ChrW(1) & "(\d+)" & ChrW(1), Function(m) literais(CInt(m.Groups(1).Value)))
        End Function
    End Class

    ' The list dialog: shows a table and returns the row the user picks with a double-click or
    ' Enter, Nothing when it is closed without a pick.
    Public Class Lista
        Inherits Form

        Public ReadOnly Property Grelha As New GridGroupingControl
        Private oEscolhido As Record

        Public Sub New()
            Grelha.Dock = DockStyle.Fill
            Grelha.ReadOnly = True
            Grelha.AllowUserToAddRows = False
            Grelha.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            Controls.Add(Grelha)
            StartPosition = FormStartPosition.CenterScreen
            AddHandler Grelha.CellDoubleClick, Sub(s, e) Escolher()
        End Sub

        Public Property Titulo As String
            Get
                Return Text
            End Get
            Set(ByVal value As String)
                Text = value
            End Set
        End Property

        Public Property LarguraDaJanela As Integer
            Get
                Return Width
            End Get
            Set(ByVal value As Integer)
                Width = value
            End Set
        End Property

        Public Sub Lista_Prepara(ByVal dt As DataTable)
            Grelha.DataSource = dt
        End Sub

        ' The form that opened the list is active again on return, as on Windows, so that the keys
        ' its caller sends reach it.
        Public Function Lista_Mostra() As Record
            Dim oChamador As Form = Form.ActiveForm
            ShowDialog()
            If oChamador IsNot Nothing Then
                oChamador.Activate()
                Dim dLimite As Date = Now.AddSeconds(2)
                Do While Form.ActiveForm IsNot oChamador AndAlso Now < dLimite
                    Application.DoEvents()
                Loop
            End If
            Return oEscolhido
        End Function

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            If keyData = Keys.Enter Then
                Escolher()
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        Private Sub Escolher()
            If Grelha.CurrentRow IsNot Nothing Then
                oEscolhido = New Record(Grelha.CurrentRow.Tag)
                Close()
            End If
        End Sub
    End Class

End Namespace

' Stand-in for Syncfusion.XlsIO, a paid library (its packages need a paid licence key): only the
' members this program calls. It reads the sheets of an .xls or .xlsx through the ExcelDataReader
' package and exports the used range of one to a DataTable.

Namespace Syncfusion.XlsIO

    <Flags>
    Public Enum ExcelExportDataTableOptions
        None = 0
        ColumnNames = 1
    End Enum

    Public Class ExcelEngine
        Implements IDisposable

        Public ReadOnly Property Excel As New IApplication
        Public Property ThrowNotSavedOnDestroy As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class IApplication
        Public ReadOnly Property Workbooks As New IWorkbooks
    End Class

    Public Class IWorkbooks
        Public Function Open(ByVal sFicheiro As String) As IWorkbook
            Dim oLivro As New IWorkbook
            Using fs As FileStream = File.Open(sFicheiro, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using leitor As IExcelDataReader = ExcelReaderFactory.CreateReader(fs)
                    Do
                        Dim linhas As New List(Of Object())
                        While leitor.Read()
                            Dim valores(leitor.FieldCount - 1) As Object
                            leitor.GetValues(valores)
                            linhas.Add(valores)
                        End While
                        oLivro.Worksheets.Add(New IWorksheet(linhas))
                    Loop While leitor.NextResult()
                End Using
            End Using
            Return oLivro
        End Function
    End Class

    Public Class IWorkbook
        Public ReadOnly Property Worksheets As New List(Of IWorksheet)

        Public Sub Close()
        End Sub
    End Class

    ' The cells from A1 to the last row and the last column that hold a value.
    Public Class IRange
        Friend ReadOnly Linhas As New List(Of Object())
        Friend Colunas As Integer
    End Class

    Public Class IWorksheet
        Public ReadOnly Property UsedRange As New IRange

        Friend Sub New(ByVal linhas As List(Of Object()))
            Dim iLinhas As Integer
            For iLinha As Integer = 0 To linhas.Count - 1
                For iColuna As Integer = 0 To linhas(iLinha).Length - 1
                    If linhas(iLinha)(iColuna) IsNot Nothing AndAlso Not IsDBNull(linhas(iLinha)(iColuna)) Then
                        UsedRange.Colunas = Math.Max(UsedRange.Colunas, iColuna + 1)
                        iLinhas = iLinha + 1
                    End If
                Next
            Next
            UsedRange.Linhas.AddRange(linhas.Take(iLinhas))
        End Sub

        ' Columns of type Object hold the cells as read; an empty cell is DBNull. With ColumnNames
        ' the first row gives the names of the columns.
        Public Function ExportDataTable(ByVal oRange As IRange, ByVal opcoes As ExcelExportDataTableOptions) As DataTable
            Dim dt As New DataTable
            Dim iPrimeira As Integer = If(opcoes.HasFlag(ExcelExportDataTableOptions.ColumnNames), 1, 0)
            For iColuna As Integer = 0 To oRange.Colunas - 1
                Dim sNome As String = ""
                If iPrimeira = 1 AndAlso iColuna < oRange.Linhas(0).Length Then sNome = Convert.ToString(oRange.Linhas(0)(iColuna))
                If sNome = "" OrElse dt.Columns.Contains(sNome) Then sNome = "Column" & (iColuna + 1)
                dt.Columns.Add(sNome, GetType(Object))
            Next
            For iLinha As Integer = iPrimeira To oRange.Linhas.Count - 1
                Dim valores(oRange.Colunas - 1) As Object
                Array.Copy(oRange.Linhas(iLinha), valores, Math.Min(oRange.Colunas, oRange.Linhas(iLinha).Length))
                dt.Rows.Add(valores)
            Next
            Return dt
        End Function
    End Class

End Namespace

' Stand-in for Syncfusion's grouping grid, a paid UI library (its packages need a paid licence
' key): a DataGridView with only the members this program calls. The records, the rights to add,
' edit and delete rows, the column settings and the conditional formats work; the other settings
' (visual styles, optimisations, caption and filter-bar options, alignments) are kept as they are
' given.

Namespace Syncfusion.Windows.Forms
    Public Enum GridVisualStyles
        SystemTheme = 0
        Office2007Blue = 9
    End Enum
End Namespace

Namespace Syncfusion.Drawing
    Public Class BrushInfo
        Public ReadOnly Property BackColor As Color

        Public Sub New(ByVal cor As Color)
            BackColor = cor
        End Sub
    End Class
End Namespace

Namespace Syncfusion.Grouping
    Public Enum EngineOptimizations
        None = 0
        DisableCounters = 1
    End Enum

    ' One row of the grid, read through the row of the table it stands for.
    Public Class Record
        Private ReadOnly oLinha As DataRow

        Friend Sub New(ByVal oLinha As DataRow)
            Me.oLinha = oLinha
        End Sub

        Public Function GetValue(ByVal sColuna As String) As Object
            Return oLinha(sColuna)
        End Function
    End Class
End Namespace

Namespace Syncfusion.GridHelperClasses
    ' The stand-in grid draws no filter bar.
    Public Class GridDynamicFilter
        Public Sub WireGrid(ByVal oGrelha As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl)
        End Sub
    End Class
End Namespace

Namespace Syncfusion.Windows.Forms.Grid
    Public Enum GridShowCurrentCellBorder
        GrayWhenLostFocus
        HideFloodFillBorder
    End Enum

    <Flags>
    Public Enum GridSelectionFlags
        None = 0
        Row = 1
        AlphaBlend = 2
    End Enum

    Public Enum GridHorizontalAlignment
        Left
        Center
        Right
    End Enum

    Public Enum GridVerticalAlignment
        Top
        Middle
        Bottom
    End Enum

    Public Enum GridShowButtons
        Hide
        Show
    End Enum

    Public Class GridModelOptions
        Public Property AlphaBlendSelectionColor As Color
    End Class

    Public Class GridTableModel
        Public ReadOnly Property Options As New GridModelOptions
    End Class

    ' A cell style: Format, TextColor and Interior go to the DataGridView style it stands on.
    Public Class GridStyleInfo
        Friend ReadOnly Estilo As DataGridViewCellStyle
        Private oInterior As Syncfusion.Drawing.BrushInfo

        Friend Sub New(ByVal estilo As DataGridViewCellStyle)
            Me.Estilo = estilo
        End Sub

        Public Property Format As String
            Get
                Return Estilo.Format
            End Get
            Set(ByVal value As String)
                Estilo.Format = value
            End Set
        End Property

        Public Property TextColor As Color
            Get
                Return Estilo.ForeColor
            End Get
            Set(ByVal value As Color)
                Estilo.ForeColor = value
            End Set
        End Property

        Public Property Interior As Syncfusion.Drawing.BrushInfo
            Get
                Return oInterior
            End Get
            Set(ByVal value As Syncfusion.Drawing.BrushInfo)
                oInterior = value
                Estilo.BackColor = value.BackColor
            End Set
        End Property

        Public Property HorizontalAlignment As GridHorizontalAlignment
        Public Property VerticalAlignment As GridVerticalAlignment
        Public Property ShowButtons As GridShowButtons
        ''' <summary>
        ''' ShowButtons and MaxLength are only stored, so typed text is not cut to MaxLength here as
        ''' it is in Syncfusion's cell editor.
        ''' </summary>
        Public Property MaxLength As Integer
    End Class

    Public Class GridAppearance
        Public ReadOnly Property AnyRecordFieldCell As GridStyleInfo

        Friend Sub New(ByVal estilo As DataGridViewCellStyle)
            AnyRecordFieldCell = New GridStyleInfo(estilo)
        End Sub
    End Class
End Namespace

Namespace Syncfusion.Windows.Forms.Grid.Grouping
    Public Enum GridListBoxSelectionColorOptions
        None
        OfficeColors
    End Enum

    Public Class GridGroupingControl
        Inherits DataGridView

        Public ReadOnly Property Table As GridTable
        Public ReadOnly Property TableDescriptor As GridTableDescriptor
        Public ReadOnly Property TableOptions As New GridTableOptions
        Public ReadOnly Property TopLevelGroupOptions As New GridGroupOptions
        Public ReadOnly Property TableModel As New GridTableModel
        Public Property AlphaBlendSelectionColor As Color
        Public Property ShowCurrentCellBorderBehavior As GridShowCurrentCellBorder
        Public Property UseRightToLeftCompatibleTextBox As Boolean
        Public Property VersionInfo As String
        Public Property GridVisualStyles As Global.Syncfusion.Windows.Forms.GridVisualStyles
        Public Property EnableAutoSize As Boolean
        Public Property AllowedOptimizations As EngineOptimizations

        Public Sub New()
            Table = New GridTable(Me)
            TableDescriptor = New GridTableDescriptor(Me)
        End Sub

        ' The grid shows the table's rows unbound, each row's Tag holding its DataRow, and writes
        ' the user's edits back to the table, a new row included (Mono's DataGridView loses the
        ' first value typed into the new row of a bound table).
        Public Shadows Property DataSource As Object
            Get
                Return oTabela
            End Get
            Set(ByVal value As Object)
                ' A value other than a DataTable or Nothing throws an InvalidCastException in this
                ' stub, whereas Syncfusion's grid also binds to other list sources, such as a
                ' DataView.
                oTabela = value
                Rows.Clear()
                Columns.Clear()
                If oTabela Is Nothing Then Return
                For Each oColuna As DataColumn In oTabela.Columns
                    Columns.Add(New DataGridViewTextBoxColumn With {.Name = oColuna.ColumnName, .HeaderText = oColuna.ColumnName, .ValueType = oColuna.DataType})
                Next
                For Each oLinha As DataRow In oTabela.Rows
                    Rows(Rows.Add(oLinha.ItemArray)).Tag = oLinha
                Next
                Pintar()
            End Set
        End Property
        Private oTabela As DataTable

        Protected Overrides Sub OnCellValueChanged(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellValueChanged(e)
            If e.RowIndex < 0 OrElse Rows(e.RowIndex).IsNewRow OrElse Rows(e.RowIndex).Tag Is Nothing Then Return
            Rows(e.RowIndex).Tag(e.ColumnIndex) = If(Rows(e.RowIndex).Cells(e.ColumnIndex).Value, DBNull.Value)
        End Sub

        ' The row of the table that a row of the grid stands for; a row the user added gets one.
        Friend Function LinhaDaTabela(ByVal oLinha As DataGridViewRow) As DataRow
            If oLinha.Tag Is Nothing Then
                Dim oNova As DataRow = oTabela.NewRow()
                For Each oCelula As DataGridViewCell In oLinha.Cells
                    oNova(oCelula.ColumnIndex) = If(oCelula.Value, DBNull.Value)
                Next
                oTabela.Rows.Add(oNova)
                oLinha.Tag = oNova
            End If
            Return oLinha.Tag
        End Function

        ' Paints every row that a conditional format's expression selects with its colours.
        Friend Sub Pintar()
            ' Formats are applied only when DataSource is set or a format is added, so an edit
            ' does not repaint, and a row keeps colours it no longer matches; Syncfusion applies
            ' its formats again as the data changes.
            If oTabela Is Nothing Then Return
            For Each oFormato As GridConditionalFormatDescriptor In TableDescriptor.ConditionalFormats
                Dim marcadas As New HashSet(Of DataRow)(oTabela.Select(oFormato.Expression))
                For Each oLinha As DataGridViewRow In Rows
                    If oLinha.Tag IsNot Nothing AndAlso marcadas.Contains(oLinha.Tag) Then
                        oLinha.DefaultCellStyle.ApplyStyle(oFormato.Appearance.AnyRecordFieldCell.Estilo)
                    End If
                Next
            Next
        End Sub
    End Class

    Public Class GridTable
        Private ReadOnly oGrelha As GridGroupingControl

        Friend Sub New(ByVal oGrelha As GridGroupingControl)
            Me.oGrelha = oGrelha
        End Sub

        ''' <summary>
        ''' Both row heights are only stored, and the DataGridView's rows keep their own heights; in
        ''' Syncfusion these values set the heights that are drawn.
        ''' </summary>
        Public Property DefaultRecordRowHeight As Integer
        Public Property DefaultColumnHeaderRowHeight As Integer

        ' The table's rows in the grid's order, the rows the user added included.
        Public ReadOnly Property Records As GridRecordCollection
            Get
                oGrelha.EndEdit()
                Return New GridRecordCollection(oGrelha)
            End Get
        End Property
    End Class

    ' Each record is read from its row of the grid when it is asked for, the new row at the end
    ' left out.
    Public Class GridRecordCollection
        Implements IEnumerable(Of Record)
        Private ReadOnly oGrelha As GridGroupingControl

        Friend Sub New(ByVal oGrelha As GridGroupingControl)
            Me.oGrelha = oGrelha
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return oGrelha.Rows.Count - If(oGrelha.NewRowIndex >= 0, 1, 0)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iIndice As Integer) As Record
            Get
                Return New Record(oGrelha.LinhaDaTabela(oGrelha.Rows(iIndice)))
            End Get
        End Property

        Public Iterator Function GetEnumerator() As IEnumerator(Of Record) Implements IEnumerable(Of Record).GetEnumerator
            For iIndice As Integer = 0 To Count - 1
                Yield Item(iIndice)
            Next
        End Function

        Private Function GetEnumeratorSemTipo() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class GridTableOptions
        Public Property ListBoxSelectionMode As SelectionMode
        Public Property ListBoxSelectionColorOptions As GridListBoxSelectionColorOptions
        Public Property AllowSelection As GridSelectionFlags
    End Class

    Public Class GridGroupOptions
        Public Property ShowCaption As Boolean
        Public Property ShowFilterBar As Boolean
        Public Property ShowAddNewRecordAfterDetails As Boolean
        Public Property ShowAddNewRecordBeforeDetails As Boolean
    End Class

    Public Class GridTableDescriptor
        Private ReadOnly oGrelha As GridGroupingControl

        Public ReadOnly Property Columns As GridColumnDescriptorCollection
        Public ReadOnly Property VisibleColumns As GridVisibleColumnDescriptorCollection
        Public ReadOnly Property ConditionalFormats As GridConditionalFormatDescriptorCollection
        Public ReadOnly Property TopLevelGroupOptions As New GridGroupOptions

        Friend Sub New(ByVal oGrelha As GridGroupingControl)
            Me.oGrelha = oGrelha
            Columns = New GridColumnDescriptorCollection(oGrelha)
            VisibleColumns = New GridVisibleColumnDescriptorCollection(oGrelha)
            ConditionalFormats = New GridConditionalFormatDescriptorCollection(oGrelha)
        End Sub

        Public Property AllowEdit As Boolean
            Get
                Return Not oGrelha.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                oGrelha.ReadOnly = Not value
            End Set
        End Property

        Public Property AllowNew As Boolean
            Get
                Return oGrelha.AllowUserToAddRows
            End Get
            Set(ByVal value As Boolean)
                oGrelha.AllowUserToAddRows = value
            End Set
        End Property

        Public Property AllowRemove As Boolean
            Get
                Return oGrelha.AllowUserToDeleteRows
            End Get
            Set(ByVal value As Boolean)
                oGrelha.AllowUserToDeleteRows = value
            End Set
        End Property
    End Class

    Public Class GridColumnDescriptor
        Private ReadOnly oColuna As DataGridViewColumn

        Public ReadOnly Property Appearance As GridAppearance
        ''' <summary>
        ''' AllowFilter is only stored, on a descriptor made anew at each lookup, so a value set
        ''' through Columns(name) is lost at once; Syncfusion keeps one descriptor object per
        ''' column.
        ''' </summary>
        Public Property AllowFilter As Boolean

        Friend Sub New(ByVal oColuna As DataGridViewColumn)
            Me.oColuna = oColuna
            Appearance = New GridAppearance(oColuna.DefaultCellStyle)
        End Sub

        Public Property Width As Integer
            Get
                Return oColuna.Width
            End Get
            Set(ByVal value As Integer)
                oColuna.Width = value
            End Set
        End Property

        Public Property HeaderText As String
            Get
                Return oColuna.HeaderText
            End Get
            Set(ByVal value As String)
                oColuna.HeaderText = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return oColuna.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                oColuna.ReadOnly = value
            End Set
        End Property
    End Class

    Public Class GridColumnDescriptorCollection
        Private ReadOnly oGrelha As GridGroupingControl

        Friend Sub New(ByVal oGrelha As GridGroupingControl)
            Me.oGrelha = oGrelha
        End Sub

        Default Public ReadOnly Property Item(ByVal sNome As String) As GridColumnDescriptor
            Get
                Return New GridColumnDescriptor(oGrelha.Columns(sNome))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iIndice As Integer) As GridColumnDescriptor
            Get
                Return New GridColumnDescriptor(oGrelha.Columns(iIndice))
            End Get
        End Property

        Public Function GetEnumerator() As GridColumnDescriptorCollectionEnumerator
            Return New GridColumnDescriptorCollectionEnumerator(oGrelha)
        End Function
    End Class

    Public Class GridColumnDescriptorCollectionEnumerator
        Private ReadOnly oGrelha As GridGroupingControl
        Private iIndice As Integer = -1

        Friend Sub New(ByVal oGrelha As GridGroupingControl)
            Me.oGrelha = oGrelha
        End Sub

        Public Function MoveNext() As Boolean
            iIndice += 1
            Return iIndice < oGrelha.Columns.Count
        End Function

        Public ReadOnly Property Current As GridColumnDescriptor
            Get
                Return New GridColumnDescriptor(oGrelha.Columns(iIndice))
            End Get
        End Property
    End Class

    Public Class GridVisibleColumnDescriptorCollection
        Private ReadOnly oGrelha As GridGroupingControl

        Friend Sub New(ByVal oGrelha As GridGroupingControl)
            Me.oGrelha = oGrelha
        End Sub

        Public Sub Remove(ByVal sNome As String)
            oGrelha.Columns(sNome).Visible = False
        End Sub
    End Class

    Public Class GridConditionalFormatDescriptor
        Public ReadOnly Property Appearance As New GridAppearance(New DataGridViewCellStyle)
        Public Property Expression As String
    End Class

    Public Class GridConditionalFormatDescriptorCollection
        Inherits List(Of GridConditionalFormatDescriptor)
        Private ReadOnly oGrelha As GridGroupingControl

        Friend Sub New(ByVal oGrelha As GridGroupingControl)
            Me.oGrelha = oGrelha
        End Sub

        ''' <summary>
        ''' Only Add repaints here: Remove and Clear, inherited from List, leave the painted colours
        ''' in place, unlike Syncfusion, where a removed format is no longer drawn.
        ''' </summary>
        Public Shadows Sub Add(ByVal oFormato As GridConditionalFormatDescriptor)
            MyBase.Add(oFormato)
            oGrelha.Pintar()
        End Sub
    End Class
End Namespace

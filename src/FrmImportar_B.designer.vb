<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImportar_B
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImportar_B))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Lb_Diario = New System.Windows.Forms.Label()
        Me.Tb_Diario = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Tb_Folder = New System.Windows.Forms.TextBox()
        Me.lb_Pasta = New System.Windows.Forms.Label()
        Me.Bt_Folder = New System.Windows.Forms.Button()
        Me.Grid = New Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl()
        Me.Bt_sair = New System.Windows.Forms.Button()
        Me.btCancGerar = New System.Windows.Forms.Button()
        Me.BtGerar = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Lb_Diario)
        Me.GroupBox1.Controls.Add(Me.Tb_Diario)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Tb_Folder)
        Me.GroupBox1.Controls.Add(Me.lb_Pasta)
        Me.GroupBox1.Controls.Add(Me.Bt_Folder)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 5)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1135, 102)
        Me.GroupBox1.TabIndex = 805
        Me.GroupBox1.TabStop = False
        '
        'Lb_Diario
        '
        Me.Lb_Diario.Location = New System.Drawing.Point(183, 16)
        Me.Lb_Diario.Name = "Lb_Diario"
        Me.Lb_Diario.Size = New System.Drawing.Size(207, 20)
        Me.Lb_Diario.TabIndex = 857
        Me.Lb_Diario.Text = "TpDoc"
        '
        'Tb_Diario
        '
        Me.Tb_Diario.Location = New System.Drawing.Point(100, 13)
        Me.Tb_Diario.MaxLength = 4
        Me.Tb_Diario.Name = "Tb_Diario"
        Me.Tb_Diario.Size = New System.Drawing.Size(55, 20)
        Me.Tb_Diario.TabIndex = 852
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(15, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 20)
        Me.Label1.TabIndex = 801
        Me.Label1.Text = "Diário"
        '
        'Tb_Folder
        '
        Me.Tb_Folder.Enabled = False
        Me.Tb_Folder.Location = New System.Drawing.Point(100, 49)
        Me.Tb_Folder.MaxLength = 0
        Me.Tb_Folder.Name = "Tb_Folder"
        Me.Tb_Folder.Size = New System.Drawing.Size(455, 20)
        Me.Tb_Folder.TabIndex = 798
        '
        'lb_Pasta
        '
        Me.lb_Pasta.Location = New System.Drawing.Point(15, 50)
        Me.lb_Pasta.Name = "lb_Pasta"
        Me.lb_Pasta.Size = New System.Drawing.Size(69, 20)
        Me.lb_Pasta.TabIndex = 799
        Me.lb_Pasta.Text = "Excel"
        '
        'Bt_Folder
        '
        Me.Bt_Folder.CausesValidation = False
        Me.Bt_Folder.Location = New System.Drawing.Point(556, 48)
        Me.Bt_Folder.Name = "Bt_Folder"
        Me.Bt_Folder.Size = New System.Drawing.Size(21, 22)
        Me.Bt_Folder.TabIndex = 855
        Me.Bt_Folder.TabStop = False
        Me.Bt_Folder.Text = "..."
        Me.Bt_Folder.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Bt_Folder.UseVisualStyleBackColor = True
        '
        'Grid
        '
        Me.Grid.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.Grid.BackColor = System.Drawing.SystemColors.Control
        Me.Grid.Location = New System.Drawing.Point(5, 120)
        Me.Grid.Name = "Grid"
        Me.Grid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.Grid.Size = New System.Drawing.Size(1135, 445)
        Me.Grid.TabIndex = 811
        Me.Grid.TableDescriptor.TopLevelGroupOptions.ShowAddNewRecordAfterDetails = False
        Me.Grid.Text = "GridGroupingControl1"
        Me.Grid.TopLevelGroupOptions.ShowAddNewRecordAfterDetails = False
        Me.Grid.TopLevelGroupOptions.ShowAddNewRecordBeforeDetails = False
        Me.Grid.UseRightToLeftCompatibleTextBox = True
        Me.Grid.VersionInfo = "16.4460.0.42"
        '
        'Bt_sair
        '
        Me.Bt_sair.CausesValidation = False
        Me.Bt_sair.Location = New System.Drawing.Point(1065, 580)
        Me.Bt_sair.Name = "Bt_sair"
        Me.Bt_sair.Size = New System.Drawing.Size(75, 23)
        Me.Bt_sair.TabIndex = 818
        Me.Bt_sair.Text = "&Sair"
        Me.Bt_sair.UseVisualStyleBackColor = True
        '
        'btCancGerar
        '
        Me.btCancGerar.Location = New System.Drawing.Point(86, 580)
        Me.btCancGerar.Name = "btCancGerar"
        Me.btCancGerar.Size = New System.Drawing.Size(75, 23)
        Me.btCancGerar.TabIndex = 817
        Me.btCancGerar.Text = "Ca&ncelar"
        Me.btCancGerar.UseVisualStyleBackColor = True
        '
        'BtGerar
        '
        Me.BtGerar.Location = New System.Drawing.Point(5, 580)
        Me.BtGerar.Name = "BtGerar"
        Me.BtGerar.Size = New System.Drawing.Size(75, 23)
        Me.BtGerar.TabIndex = 816
        Me.BtGerar.Text = "&Gerar"
        Me.BtGerar.UseVisualStyleBackColor = True
        '
        'FrmImportar_B
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1147, 610)
        Me.Controls.Add(Me.Bt_sair)
        Me.Controls.Add(Me.btCancGerar)
        Me.Controls.Add(Me.BtGerar)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmImportar_B"
        Me.Text = "Importar"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Lb_Diario As System.Windows.Forms.Label
    Friend WithEvents Tb_Diario As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Tb_Folder As System.Windows.Forms.TextBox
    Friend WithEvents lb_Pasta As System.Windows.Forms.Label
    Friend WithEvents Bt_Folder As System.Windows.Forms.Button
    Friend WithEvents Grid As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl
    Friend WithEvents Bt_sair As System.Windows.Forms.Button
    Friend WithEvents btCancGerar As System.Windows.Forms.Button
    Friend WithEvents BtGerar As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmParametros_B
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmParametros_B))
        Me.lb_Pasta = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Tb_Diario = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Tb_DedFat = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Tb_LiqFat = New System.Windows.Forms.TextBox()
        Me.Tb_CmpFat = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Tb_TercFat = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Tb_DocFat = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Tb_SiglaFat = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Tb_DedNC = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Tb_LiqNC = New System.Windows.Forms.TextBox()
        Me.Tb_CmpNC = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Tb_TercNC = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Tb_DocNC = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Tb_SiglaNC = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Grid = New Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl()
        Me.Bt_Sair = New System.Windows.Forms.Button()
        Me.Bt_Conf = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lb_Pasta
        '
        Me.lb_Pasta.Location = New System.Drawing.Point(14, 31)
        Me.lb_Pasta.Name = "lb_Pasta"
        Me.lb_Pasta.Size = New System.Drawing.Size(39, 20)
        Me.lb_Pasta.TabIndex = 800
        Me.lb_Pasta.Text = "Diário"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Tb_Diario)
        Me.GroupBox1.Controls.Add(Me.lb_Pasta)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(558, 77)
        Me.GroupBox1.TabIndex = 801
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Diário"
        '
        'Tb_Diario
        '
        Me.Tb_Diario.Location = New System.Drawing.Point(59, 29)
        Me.Tb_Diario.MaxLength = 4
        Me.Tb_Diario.Name = "Tb_Diario"
        Me.Tb_Diario.Size = New System.Drawing.Size(55, 20)
        Me.Tb_Diario.TabIndex = 861
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Tb_DedFat)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Tb_LiqFat)
        Me.GroupBox2.Controls.Add(Me.Tb_CmpFat)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Tb_TercFat)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Tb_DocFat)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Tb_SiglaFat)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(10, 95)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(275, 180)
        Me.GroupBox2.TabIndex = 802
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Fatura"
        '
        'Tb_DedFat
        '
        Me.Tb_DedFat.Location = New System.Drawing.Point(102, 144)
        Me.Tb_DedFat.MaxLength = 19
        Me.Tb_DedFat.Name = "Tb_DedFat"
        Me.Tb_DedFat.Size = New System.Drawing.Size(109, 20)
        Me.Tb_DedFat.TabIndex = 872
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 144)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(84, 20)
        Me.Label6.TabIndex = 871
        Me.Label6.Text = "Iva Dedutível"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 114)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(84, 20)
        Me.Label5.TabIndex = 870
        Me.Label5.Text = "Iva Liquidado"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Tb_LiqFat
        '
        Me.Tb_LiqFat.Location = New System.Drawing.Point(102, 114)
        Me.Tb_LiqFat.MaxLength = 19
        Me.Tb_LiqFat.Name = "Tb_LiqFat"
        Me.Tb_LiqFat.Size = New System.Drawing.Size(109, 20)
        Me.Tb_LiqFat.TabIndex = 869
        '
        'Tb_CmpFat
        '
        Me.Tb_CmpFat.Location = New System.Drawing.Point(102, 84)
        Me.Tb_CmpFat.MaxLength = 19
        Me.Tb_CmpFat.Name = "Tb_CmpFat"
        Me.Tb_CmpFat.Size = New System.Drawing.Size(109, 20)
        Me.Tb_CmpFat.TabIndex = 868
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 84)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 20)
        Me.Label4.TabIndex = 867
        Me.Label4.Text = "Conta Compras"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Tb_TercFat
        '
        Me.Tb_TercFat.Location = New System.Drawing.Point(102, 54)
        Me.Tb_TercFat.MaxLength = 19
        Me.Tb_TercFat.Name = "Tb_TercFat"
        Me.Tb_TercFat.Size = New System.Drawing.Size(109, 20)
        Me.Tb_TercFat.TabIndex = 866
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 20)
        Me.Label3.TabIndex = 865
        Me.Label3.Text = "Conta Terc."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Tb_DocFat
        '
        Me.Tb_DocFat.Location = New System.Drawing.Point(205, 27)
        Me.Tb_DocFat.MaxLength = 4
        Me.Tb_DocFat.Name = "Tb_DocFat"
        Me.Tb_DocFat.Size = New System.Drawing.Size(55, 20)
        Me.Tb_DocFat.TabIndex = 864
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(140, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 20)
        Me.Label2.TabIndex = 863
        Me.Label2.Text = "Tipo Doc."
        '
        'Tb_SiglaFat
        '
        Me.Tb_SiglaFat.Location = New System.Drawing.Point(57, 24)
        Me.Tb_SiglaFat.MaxLength = 4
        Me.Tb_SiglaFat.Name = "Tb_SiglaFat"
        Me.Tb_SiglaFat.Size = New System.Drawing.Size(55, 20)
        Me.Tb_SiglaFat.TabIndex = 862
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 20)
        Me.Label1.TabIndex = 801
        Me.Label1.Text = "Sigla"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Tb_DedNC)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Tb_LiqNC)
        Me.GroupBox3.Controls.Add(Me.Tb_CmpNC)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Tb_TercNC)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Controls.Add(Me.Tb_DocNC)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Tb_SiglaNC)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Location = New System.Drawing.Point(291, 95)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(275, 180)
        Me.GroupBox3.TabIndex = 803
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Nota Crédito"
        '
        'Tb_DedNC
        '
        Me.Tb_DedNC.Location = New System.Drawing.Point(102, 144)
        Me.Tb_DedNC.MaxLength = 19
        Me.Tb_DedNC.Name = "Tb_DedNC"
        Me.Tb_DedNC.Size = New System.Drawing.Size(109, 20)
        Me.Tb_DedNC.TabIndex = 872
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 144)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(84, 20)
        Me.Label7.TabIndex = 871
        Me.Label7.Text = "Iva Dedutível"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(12, 114)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(84, 20)
        Me.Label8.TabIndex = 870
        Me.Label8.Text = "Iva Liquidado"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Tb_LiqNC
        '
        Me.Tb_LiqNC.Location = New System.Drawing.Point(102, 114)
        Me.Tb_LiqNC.MaxLength = 19
        Me.Tb_LiqNC.Name = "Tb_LiqNC"
        Me.Tb_LiqNC.Size = New System.Drawing.Size(109, 20)
        Me.Tb_LiqNC.TabIndex = 869
        '
        'Tb_CmpNC
        '
        Me.Tb_CmpNC.Location = New System.Drawing.Point(102, 84)
        Me.Tb_CmpNC.MaxLength = 19
        Me.Tb_CmpNC.Name = "Tb_CmpNC"
        Me.Tb_CmpNC.Size = New System.Drawing.Size(109, 20)
        Me.Tb_CmpNC.TabIndex = 868
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(12, 84)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(84, 20)
        Me.Label9.TabIndex = 867
        Me.Label9.Text = "Conta Compras"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Tb_TercNC
        '
        Me.Tb_TercNC.Location = New System.Drawing.Point(102, 54)
        Me.Tb_TercNC.MaxLength = 19
        Me.Tb_TercNC.Name = "Tb_TercNC"
        Me.Tb_TercNC.Size = New System.Drawing.Size(109, 20)
        Me.Tb_TercNC.TabIndex = 866
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(12, 54)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(84, 20)
        Me.Label10.TabIndex = 865
        Me.Label10.Text = "Conta Terc."
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Tb_DocNC
        '
        Me.Tb_DocNC.Location = New System.Drawing.Point(205, 27)
        Me.Tb_DocNC.MaxLength = 4
        Me.Tb_DocNC.Name = "Tb_DocNC"
        Me.Tb_DocNC.Size = New System.Drawing.Size(55, 20)
        Me.Tb_DocNC.TabIndex = 864
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(140, 27)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(59, 20)
        Me.Label11.TabIndex = 863
        Me.Label11.Text = "Tipo Doc."
        '
        'Tb_SiglaNC
        '
        Me.Tb_SiglaNC.Location = New System.Drawing.Point(57, 24)
        Me.Tb_SiglaNC.MaxLength = 4
        Me.Tb_SiglaNC.Name = "Tb_SiglaNC"
        Me.Tb_SiglaNC.Size = New System.Drawing.Size(55, 20)
        Me.Tb_SiglaNC.TabIndex = 862
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(12, 24)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(39, 20)
        Me.Label12.TabIndex = 801
        Me.Label12.Text = "Sigla"
        '
        'Grid
        '
        Me.Grid.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(120, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.Grid.BackColor = System.Drawing.SystemColors.Control
        Me.Grid.Location = New System.Drawing.Point(8, 303)
        Me.Grid.Name = "Grid"
        Me.Grid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFloodFillBorder
        Me.Grid.Size = New System.Drawing.Size(379, 177)
        Me.Grid.TabIndex = 804
        Me.Grid.Text = "GridGroupingControl1"
        Me.Grid.TopLevelGroupOptions.ShowAddNewRecordAfterDetails = True
        Me.Grid.TopLevelGroupOptions.ShowAddNewRecordBeforeDetails = False
        Me.Grid.UseRightToLeftCompatibleTextBox = True
        Me.Grid.VersionInfo = "16.4460.0.42"
        '
        'Bt_Sair
        '
        Me.Bt_Sair.CausesValidation = False
        Me.Bt_Sair.Location = New System.Drawing.Point(491, 497)
        Me.Bt_Sair.Name = "Bt_Sair"
        Me.Bt_Sair.Size = New System.Drawing.Size(75, 23)
        Me.Bt_Sair.TabIndex = 915
        Me.Bt_Sair.Text = "&Sair"
        Me.Bt_Sair.UseVisualStyleBackColor = True
        '
        'Bt_Conf
        '
        Me.Bt_Conf.Location = New System.Drawing.Point(13, 497)
        Me.Bt_Conf.Name = "Bt_Conf"
        Me.Bt_Conf.Size = New System.Drawing.Size(75, 23)
        Me.Bt_Conf.TabIndex = 914
        Me.Bt_Conf.Text = "&Confirmar"
        Me.Bt_Conf.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(7, 278)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(243, 20)
        Me.Label13.TabIndex = 916
        Me.Label13.Text = "Correspondência de Centros de Custos"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FrmParametros_B
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(575, 532)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Bt_Sair)
        Me.Controls.Add(Me.Bt_Conf)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmParametros_B"
        Me.Text = "Parâmetros"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lb_Pasta As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Tb_Diario As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Tb_TercFat As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Tb_DocFat As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Tb_SiglaFat As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Tb_DedFat As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Tb_LiqFat As System.Windows.Forms.TextBox
    Friend WithEvents Tb_CmpFat As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Tb_DedNC As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Tb_LiqNC As System.Windows.Forms.TextBox
    Friend WithEvents Tb_CmpNC As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Tb_TercNC As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Tb_DocNC As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Tb_SiglaNC As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Grid As Syncfusion.Windows.Forms.Grid.Grouping.GridGroupingControl
    Friend WithEvents Bt_Sair As System.Windows.Forms.Button
    Friend WithEvents Bt_Conf As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
End Class

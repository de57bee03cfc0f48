<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.出力項目名 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.キー = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.列番号1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.項目名1 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.列番号2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.項目名2 = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.固定値 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.数式 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txtInfile1 = New System.Windows.Forms.TextBox()
        Me.txtInfile2 = New System.Windows.Forms.TextBox()
        Me.cmbPattern = New System.Windows.Forms.ComboBox()
        Me.btnBrowse1 = New System.Windows.Forms.Button()
        Me.btnBrowse2 = New System.Windows.Forms.Button()
        Me.chkMatch = New System.Windows.Forms.CheckBox()
        Me.chkHeader = New System.Windows.Forms.CheckBox()
        Me.btnSubmit = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnPatternAdd = New System.Windows.Forms.Button()
        Me.btnPatternUpdate = New System.Windows.Forms.Button()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(464, 31)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(236, 27)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CSVマッチングツール"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(80, 119)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "入力ファイル1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(80, 162)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "入力ファイル2"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(80, 75)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(107, 15)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "マッチングパターン"
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.出力項目名, Me.キー, Me.列番号1, Me.項目名1, Me.列番号2, Me.項目名2, Me.固定値, Me.数式})
        Me.dgv.Location = New System.Drawing.Point(27, 212)
        Me.dgv.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.dgv.Name = "dgv"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgv.RowHeadersVisible = False
        Me.dgv.RowTemplate.Height = 21
        Me.dgv.Size = New System.Drawing.Size(1153, 400)
        Me.dgv.TabIndex = 9
        '
        '出力項目名
        '
        Me.出力項目名.FillWeight = 110.0!
        Me.出力項目名.HeaderText = "出力項目名"
        Me.出力項目名.Name = "出力項目名"
        Me.出力項目名.Width = 120
        '
        'キー
        '
        Me.キー.HeaderText = "キー"
        Me.キー.Name = "キー"
        Me.キー.Width = 50
        '
        '列番号1
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.列番号1.DefaultCellStyle = DataGridViewCellStyle3
        Me.列番号1.HeaderText = "列1"
        Me.列番号1.Name = "列番号1"
        Me.列番号1.Width = 50
        '
        '項目名1
        '
        Me.項目名1.HeaderText = "入力1項目名"
        Me.項目名1.Name = "項目名1"
        Me.項目名1.Width = 130
        '
        '列番号2
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.列番号2.DefaultCellStyle = DataGridViewCellStyle4
        Me.列番号2.HeaderText = "列2"
        Me.列番号2.Name = "列番号2"
        Me.列番号2.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.列番号2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.列番号2.Width = 50
        '
        '項目名2
        '
        Me.項目名2.HeaderText = "入力2項目名"
        Me.項目名2.Name = "項目名2"
        Me.項目名2.Width = 130
        '
        '固定値
        '
        Me.固定値.HeaderText = "固定値"
        Me.固定値.Name = "固定値"
        Me.固定値.Width = 130
        '
        '数式
        '
        Me.数式.HeaderText = "数式"
        Me.数式.Name = "数式"
        Me.数式.Width = 200
        '
        'txtInfile1
        '
        Me.txtInfile1.Location = New System.Drawing.Point(220, 118)
        Me.txtInfile1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtInfile1.Name = "txtInfile1"
        Me.txtInfile1.Size = New System.Drawing.Size(465, 22)
        Me.txtInfile1.TabIndex = 4
        '
        'txtInfile2
        '
        Me.txtInfile2.Location = New System.Drawing.Point(220, 161)
        Me.txtInfile2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.txtInfile2.Name = "txtInfile2"
        Me.txtInfile2.Size = New System.Drawing.Size(465, 22)
        Me.txtInfile2.TabIndex = 7
        '
        'cmbPattern
        '
        Me.cmbPattern.FormattingEnabled = True
        Me.cmbPattern.Location = New System.Drawing.Point(220, 74)
        Me.cmbPattern.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.cmbPattern.Name = "cmbPattern"
        Me.cmbPattern.Size = New System.Drawing.Size(205, 23)
        Me.cmbPattern.TabIndex = 2
        '
        'btnBrowse1
        '
        Me.btnBrowse1.Location = New System.Drawing.Point(733, 110)
        Me.btnBrowse1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnBrowse1.Name = "btnBrowse1"
        Me.btnBrowse1.Size = New System.Drawing.Size(133, 31)
        Me.btnBrowse1.TabIndex = 5
        Me.btnBrowse1.Text = "参照"
        Me.btnBrowse1.UseVisualStyleBackColor = True
        '
        'btnBrowse2
        '
        Me.btnBrowse2.Location = New System.Drawing.Point(733, 159)
        Me.btnBrowse2.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnBrowse2.Name = "btnBrowse2"
        Me.btnBrowse2.Size = New System.Drawing.Size(133, 31)
        Me.btnBrowse2.TabIndex = 8
        Me.btnBrowse2.Text = "参照"
        Me.btnBrowse2.UseVisualStyleBackColor = True
        '
        'chkMatch
        '
        Me.chkMatch.AutoSize = True
        Me.chkMatch.Location = New System.Drawing.Point(640, 644)
        Me.chkMatch.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkMatch.Name = "chkMatch"
        Me.chkMatch.Size = New System.Drawing.Size(116, 19)
        Me.chkMatch.TabIndex = 10
        Me.chkMatch.Text = "マッチのみ出力"
        Me.chkMatch.UseVisualStyleBackColor = True
        '
        'chkHeader
        '
        Me.chkHeader.AutoSize = True
        Me.chkHeader.Location = New System.Drawing.Point(813, 644)
        Me.chkHeader.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.chkHeader.Name = "chkHeader"
        Me.chkHeader.Size = New System.Drawing.Size(118, 19)
        Me.chkHeader.TabIndex = 11
        Me.chkHeader.Text = "タイトル行出力"
        Me.chkHeader.UseVisualStyleBackColor = True
        '
        'btnSubmit
        '
        Me.btnSubmit.Location = New System.Drawing.Point(667, 694)
        Me.btnSubmit.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnSubmit.Name = "btnSubmit"
        Me.btnSubmit.Size = New System.Drawing.Size(133, 31)
        Me.btnSubmit.TabIndex = 12
        Me.btnSubmit.Text = "データ出力"
        Me.btnSubmit.UseVisualStyleBackColor = True
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(933, 694)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(133, 31)
        Me.btnExit.TabIndex = 13
        Me.btnExit.Text = "終了"
        Me.btnExit.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label5.Location = New System.Drawing.Point(979, 22)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(170, 17)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "ITサポーターRenrebex"
        '
        'btnPatternAdd
        '
        Me.btnPatternAdd.Location = New System.Drawing.Point(469, 68)
        Me.btnPatternAdd.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnPatternAdd.Name = "btnPatternAdd"
        Me.btnPatternAdd.Size = New System.Drawing.Size(133, 31)
        Me.btnPatternAdd.TabIndex = 15
        Me.btnPatternAdd.Text = "パターン登録"
        Me.btnPatternAdd.UseVisualStyleBackColor = True
        '
        'btnPatternUpdate
        '
        Me.btnPatternUpdate.Location = New System.Drawing.Point(640, 68)
        Me.btnPatternUpdate.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnPatternUpdate.Name = "btnPatternUpdate"
        Me.btnPatternUpdate.Size = New System.Drawing.Size(133, 31)
        Me.btnPatternUpdate.TabIndex = 16
        Me.btnPatternUpdate.Text = "パターン更新"
        Me.btnPatternUpdate.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1205, 751)
        Me.Controls.Add(Me.btnPatternUpdate)
        Me.Controls.Add(Me.btnPatternAdd)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnSubmit)
        Me.Controls.Add(Me.chkHeader)
        Me.Controls.Add(Me.chkMatch)
        Me.Controls.Add(Me.btnBrowse2)
        Me.Controls.Add(Me.btnBrowse1)
        Me.Controls.Add(Me.cmbPattern)
        Me.Controls.Add(Me.txtInfile2)
        Me.Controls.Add(Me.txtInfile1)
        Me.Controls.Add(Me.dgv)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents 出力項目名 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents キー As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents 列番号1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents 項目名1 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents 列番号2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents 項目名2 As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents 固定値 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents 数式 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents txtInfile1 As System.Windows.Forms.TextBox
    Friend WithEvents txtInfile2 As System.Windows.Forms.TextBox
    Friend WithEvents cmbPattern As System.Windows.Forms.ComboBox
    Friend WithEvents btnBrowse1 As System.Windows.Forms.Button
    Friend WithEvents btnBrowse2 As System.Windows.Forms.Button
    Friend WithEvents chkMatch As System.Windows.Forms.CheckBox
    Friend WithEvents chkHeader As System.Windows.Forms.CheckBox
    Friend WithEvents btnSubmit As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnPatternAdd As System.Windows.Forms.Button
    Friend WithEvents btnPatternUpdate As System.Windows.Forms.Button

End Class

' Turns two Shift-JIS CSV files into one joined CSV, driven by a matching pattern that the user
' picks from the Excel workbooks in the "layout" folder beside the executable. Each row of the
' grid dgv is one output field: its name, a key flag, 1-based column numbers into input 1 and
' input 2 (0 meaning unset), the combo cells that choose those columns, a fixed value and a
' formula. Patterns are read through OLE DB by XlRead and written through Excel automation by
' patternAdd and patternUpdate. On submit, editData matches each input-1 row to the first input-2
' row with equal key values and builds the line, and usrFunction applies "@" formulas. saveflg
' passes a one-shot signal from patternAdd to the pattern combo's change handler.
Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Public Class Form1

    ''' <summary>
    ''' Parsed input CSVs, with headers as column names. InitProc sets both to Nothing, and the
    ''' pattern change handler then skips reapplying combo choices until a CSV has been browsed.
    ''' </summary>
    Dim InDataTable1 As DataTable = New DataTable
    Dim InDataTable2 As DataTable = New DataTable
    ''' <summary>
    ''' Combo columns listing CSV headers. Each browse replaces the object, so these always point at
    ''' the column currently in the grid.
    ''' </summary>
    Dim cmbColumn1 As New DataGridViewComboBoxColumn
    Dim cmbColumn2 As New DataGridViewComboBoxColumn
    Dim intSeqLen As Integer = 0
    ''' <summary>
    ''' Editing controls currently hooked for SelectedIndexChanged. EditingControlShowing sets them
    ''' and CellEndEdit clears them, so a handler stays attached only while one cell is being
    ''' edited.
    ''' </summary>
    Dim dataGridViewComboBox1 As DataGridViewComboBoxEditingControl = Nothing
    Dim dataGridViewComboBox2 As DataGridViewComboBoxEditingControl = Nothing
    ''' <summary>
    ''' Set by patternAdd after a successful save. The next pattern selection change consumes it and
    ''' skips reloading the grid.
    ''' </summary>
    Dim saveflg As Boolean = False

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        InitProc()
    End Sub
    ''' <summary>
    ''' Startup: enforces the expiry setting, lists patterns, loads the first one into the grid and
    ''' resets the buttons and check boxes.
    ''' </summary>
    Private Sub InitProc()
        Dim strToday, strExpired, strLayout As String
        Dim dirPath As DirectoryInfo
        strToday = Date.Now.ToShortDateString()
        strExpired = Date.Now.AddMonths(1).ToShortDateString()

        ' 試用期限の処理
        If My.Settings.ExpireDate = "" Then
            ' On first run, with an empty setting, the expiry is stored as the short date one
            ' month from today and persisted, so later runs compare against it.
            My.Settings.ExpireDate = strExpired
            My.Settings.Save()
        Else
            ' The two short date strings are compared as text; when today's is greater, a message
            ' is shown and the application is asked to exit.
            If strToday > My.Settings.ExpireDate Then
                System.Windows.Forms.MessageBox.Show("使用期限が過ぎましたのでこのプログラムは起動できません")
                Application.Exit()   ' 使用期限切れの場合終了
            End If
        End If

        ' Pattern workbooks live in a "layout" folder under the executable's directory; the
        ' pattern change handler, patternAdd and patternUpdate build the same path.
        strLayout = Reflection.Assembly.GetExecutingAssembly().Location  ' 実行中のプログラムのパスを取得
        strLayout = System.IO.Path.GetDirectoryName(strLayout)     ' パスを取得
        dirPath = New DirectoryInfo(strLayout & "\layout\")     ' layoutフォルダのパス＋ファイル名を設定

        ' PCmbSet fills cmbPattern and returns its first entry, or "" when the folder holds no
        ' usable workbook.
        Dim patternItem As String = PCmbSet(dirPath)  ' comboBox1へのデータセット
        cmbPattern.SelectedText = patternItem         ' 最初の一つをデフォルトにする
        Dim filePath As String = dirPath.FullName & patternItem & ".xlsx"    ' ファイルのパス＋ファイル名を設定
        PatternRead(filePath, patternItem)    ' マッチングパターンの読込

        ' Discards the tables so that no combo choices are applied until the user browses both
        ' CSVs.
        InDataTable1 = Nothing
        InDataTable2 = Nothing

        ' Add, update and submit stay disabled until both input files are chosen, or until a
        ' pattern is selected for add and update.
        btnPatternAdd.Enabled = False
        btnPatternUpdate.Enabled = False
        btnSubmit.Enabled = False
        chkMatch.Checked = False
        chkHeader.Checked = True

    End Sub

    ' マッチングパターンコンボボックスの表示内容設定
    Private Function PCmbSet(ByRef Path As DirectoryInfo) As String
        Try
            ' "*.xls*" matches both .xls and .xlsx names in the folder itself, not in subfolders.
            Dim fis As FileInfo() = Path.GetFiles("*.xls*", SearchOption.TopDirectoryOnly)
            Dim fileName As String

            cmbPattern.Items.Clear()   'PatternのComboBoxクリア
            For Each fi As FileInfo In fis
                fileName = fi.Name   'ファイル名を取得する
                ' InStrRev gives the 1-based position of the last dot, so Substring(0, pos - 1)
                ' keeps the name before it; "Pattern1.xlsx" has its dot at 9 and yields
                ' "Pattern1".
                fileName = fileName.Substring(0, InStrRev(fileName, ".") - 1)   '拡張子を除外
                ' Names containing "$" are not offered as patterns.
                If InStr(fileName, "$") = 0 Then            ' シート名の一部と飾緒をドロップする
                    cmbPattern.Items.Add(fileName)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        ' After an exception the list may be empty or partial; the first entry, or "", becomes the
        ' default pattern.
        If cmbPattern.Items.Count > 0 Then
            Return cmbPattern.Items(0).ToString
        Else
            Return ""
        End If

    End Function


    '===========================================================
    '   マッチングパターンの読み込み表示
    '===========================================================
    Private Sub PatternRead(ByVal fileName As String, ByVal patternName As String)
        ' XlRead uses HDR=YES, so the sheet's first row supplies column names and each DataRow is
        ' one field definition, read by position: name, key, column 1, column 2, fixed value,
        ' formula.
        Dim xlData As DataTable = XlRead(fileName, patternName)

        ' The grid is rebuilt from scratch, which also drops any combo selections; the pattern
        ' change handler reapplies them afterwards.
        dgv.Rows.Clear()

        Dim i As Integer = 0
        For Each xlRec As DataRow In xlData.Rows
            Dim xlDataRow As DataGridViewRow
            dgv.Rows.Add()
            xlDataRow = dgv.Rows(i)
            xlDataRow.Cells(0).Value = xlRec(0).ToString  ' 列1 ： 出力項目名
            xlDataRow.Cells(1).Value = xlRec(1).ToString  ' 列2 ： キー
            ' Empty column numbers become 0, meaning unset. Any other text goes through
            ' Integer.Parse, which throws on non-numeric input.
            If xlRec(2).ToString = "" Then
                xlDataRow.Cells(2).Value = 0
            Else
                ' Sheet columns 3 and 4 go to grid cells 2 and 4, leaving cells 3 and 5 for the
                ' combo columns that InDataSet1 and InDataSet2 fill.
                xlDataRow.Cells(2).Value = Integer.Parse(xlRec(2).ToString)   ' 列3 ： 入力1列番号
            End If
            If xlRec(3).ToString = "" Then
                xlDataRow.Cells(4).Value = 0
            Else
                xlDataRow.Cells(4).Value = Integer.Parse(xlRec(3).ToString)   ' 列5 ： 入力2列番号
            End If
            xlDataRow.Cells(6).Value = xlRec(4).ToString  ' 列7 ： 固定値
            xlDataRow.Cells(7).Value = xlRec(5).ToString  ' 列8 ： 数式
            xlDataRow = Nothing
            i = i + 1
        Next

        ' The name and column-number cells are not edited directly; the numbers change only
        ' through the combo handlers, which write the selected index back into cells 2 and 4.
        dgv.Columns(0).ReadOnly = True
        dgv.Columns(2).ReadOnly = True
        dgv.Columns(4).ReadOnly = True
        dgv.Columns(0).DefaultCellStyle.BackColor = Color.LightGray
        dgv.Columns(2).DefaultCellStyle.BackColor = Color.LightGray
        dgv.Columns(4).DefaultCellStyle.BackColor = Color.LightGray

    End Sub



    '===========================================================
    '  Excel Read
    '===========================================================
    Private Function XlRead(ByVal xlFileName As String, ByVal xlSheetName As String) As DataTable
        'InfilePattern1.xlsxから一部を取得
        Dim cn As New OleDb.OleDbConnection()
        Dim cmd As New OleDb.OleDbCommand
        Dim cnString As String
        ' InStrRev is 1-based and Substring is 0-based, so Substring(extPos) returns the text
        ' after the dot: in "a.xls" the dot is at 2 and Substring(2) is "xls".
        Dim extPos As Integer = InStrRev(xlFileName, ".")

        ' Only an exact "xls" extension selects the Jet provider; every other extension uses ACE.
        If xlFileName.Substring(extPos) = "xls" Then
            cnString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + xlFileName +
                       ";Extended Properties=""Excel 8.0;HDR=YES;"""
        Else
            cnString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + xlFileName +
                       ";Extended Properties=""Excel 12.0 Xml;HDR=YES"""
        End If

        Dim tbl As DataTable = New DataTable()

        Try
            Dim da As New OleDb.OleDbDataAdapter()

            cn.ConnectionString = cnString
            cmd.Connection = cn
            ' The sheet is addressed by the pattern name, so a pattern workbook must have a sheet
            ' of the same name; patternAdd renames its sheet to match.
            cmd.CommandText = "SELECT * FROM [" + xlSheetName + "$]"
            da.SelectCommand = cmd
            ' Fill opens and closes the connection itself. On failure the message is shown and
            ' whatever was filled, possibly an empty table, is returned.
            da.Fill(tbl)

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            ' The command and the connection are disposed whether or not the read succeeded.
            If Not cmd Is Nothing Then
                cmd.Dispose()
            End If
            If Not cn Is Nothing Then
                cn.Dispose()
            End If

        End Try

        Return tbl
    End Function

    '=============================================================================
    ' 拡張エクセルファイルのためのシート名
    '=============================================================================
    Private Function GetSheetName(ByVal xlFileName As String) As String
        ' Picks the provider by extension the same way as XlRead, then reads the workbook's list
        ' of sheets from the OLE DB schema.
        Dim cn As New OleDb.OleDbConnection()
        Dim extPos As Integer = InStrRev(xlFileName, ".")

        If xlFileName.Substring(extPos) = "xls" Then
            cn = New OleDb.OleDbConnection("Provider = Microsoft.Jet.OLEDB.4.0; Data Source=" &
                 xlFileName & ";Extended Properties=""Excel 8.0;HDR=YES;""")
        Else
            cn = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" &
                     xlFileName & ";Extended Properties=""Excel 12.0 xml;HDR=YES;""")
        End If

        cn.Open()
        ' Excelシートの一覧を取得
        Dim dt As DataTable = cn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables,
                                                    New Object() {Nothing, Nothing, Nothing, "TABLE"})

        ' Takes the first listed table and strips every "$", e.g. "Sheet1$" becomes "Sheet1"; an
        ' empty schema table makes Rows(0) throw.
        Return dt.Rows(0)("TABLE_NAME").ToString.Replace("$", "")
    End Function

    '===========================================================
    ' マッチングパターンコンボボックス選択変更イベント処理
    '===========================================================
    Private Sub cmbPattern_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPattern.SelectedIndexChanged
        ' Consumes the flag left by patternAdd, whose setting of cmbPattern.Text raises this
        ' event; the grid already shows the just-saved pattern.
        If saveflg = True Then
            saveflg = False
            Exit Sub
        End If
        Dim strLayout As String
        Dim dirPath As DirectoryInfo

        strLayout = Reflection.Assembly.GetExecutingAssembly().Location  ' 実行中のプログラムのパスを取得
        strLayout = System.IO.Path.GetDirectoryName(strLayout)     ' パスを取得
        dirPath = New DirectoryInfo(strLayout & "\layout\")     ' layoutフォルダのパス＋ファイル名を設定

        ' The file path is built from the displayed text plus ".xlsx", so the selected name must
        ' match a workbook in the layout folder.
        Dim patternItem As String = cmbPattern.Text

        Dim filePath As String = dirPath.FullName & patternItem & ".xlsx"    ' ファイルのパス＋ファイル名を設定
        PatternRead(filePath, patternItem)    ' マッチングパターンの読込

        ' PatternRead cleared the grid, so the combo cells are refilled from the freshly loaded
        ' column numbers for each CSV already read.
        If Not InDataTable1 Is Nothing Then
            InDataSet1()                        ' データセット
        End If
        If Not InDataTable2 Is Nothing Then
            InDataSet2()                        ' データセット
        End If

        txtInfile1.Select()
        btnPatternAdd.Enabled = True
        btnPatternUpdate.Enabled = True

    End Sub


    '===========================================================
    ' パターン選択の初期値設定
    '===========================================================
    Private Sub InDataSet1()
        ' Maps each row's stored column number in cell 2 to an item of the input-1 combo in cell
        ' 3. Item 0 is the blank placeholder, so number n selects item n, the nth CSV header; e.g.
        ' 2 selects the second header.
        For i As Integer = 0 To dgv.Rows.Count - 1
            ' CStr turns 0 into "0" and Nothing into "", so both unset forms show the blank item.
            If CStr(dgv.Rows(i).Cells(2).Value) = "0" Or CStr(dgv.Rows(i).Cells(2).Value) = "" Then
                dgv.Rows(i).Cells(3).Value = cmbColumn1.Items(0)
            ElseIf CInt(dgv.Rows(i).Cells(2).Value) < cmbColumn1.Items.Count Then
                dgv.Rows(i).Cells(3).Value = cmbColumn1.Items(CInt(dgv.Rows(i).Cells(2).Value))
            Else
                dgv.Rows(i).Cells(3).Value = cmbColumn1.Items(0)
            End If

        Next

    End Sub
    ''' <summary>
    ''' Same mapping for input 2: the number in cell 4 selects an item of cmbColumn2 shown in cell
    ''' 5.
    ''' </summary>
    Private Sub InDataSet2()
        For i As Integer = 0 To dgv.Rows.Count - 1
            If CStr(dgv.Rows(i).Cells(4).Value) = "0" Or CStr(dgv.Rows(i).Cells(4).Value) = "" Then
                dgv.Rows(i).Cells(5).Value = cmbColumn2.Items(0)
            ElseIf CInt(dgv.Rows(i).Cells(4).Value) < cmbColumn2.Items.Count Then
                dgv.Rows(i).Cells(5).Value = cmbColumn2.Items(CInt(dgv.Rows(i).Cells(4).Value))
            Else
                dgv.Rows(i).Cells(5).Value = cmbColumn2.Items(0)
            End If
        Next

    End Sub


    '===========================================================
    '  「参照」ボタンクリックイベント処理
    '===========================================================
    Private Sub btnBrowse1_Click(sender As Object, e As EventArgs) Handles btnBrowse1.Click
        ' Lets the user pick the input-1 CSV, then rebuilds the input-1 combo column from its
        ' headers.
        Dim fDialog As New OpenFileDialog()
        fDialog.Filter = "CSVファイル(*.csv)|*.csv"
        fDialog.FilterIndex = 1
        fDialog.Title = "入力ファイル1のCSVファイルを選択してください"
        fDialog.RestoreDirectory = True
        fDialog.CheckFileExists = True
        fDialog.CheckPathExists = True

        If fDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtInfile1.Text = fDialog.FileName
            ' Whatever CsvRead returns, even a partial table after an error, becomes input 1.
            InDataTable1 = CsvRead(txtInfile1.Text)
            CmbDataCreate1(InDataTable1)
            ' The new combo column is inserted where the column named 項目名1 sits and the old one is
            ' removed. Renaming the new column to 項目名1 lets the next browse, CellEnter and
            ' EditingControlShowing find it again.
            dgv.Columns.Insert(dgv.Columns("項目名1").Index, cmbColumn1)
            dgv.Columns.Remove("項目名1")
            cmbColumn1.Name = "項目名1"
            cmbColumn1.Width = 130

            ' The new column's cells start empty; this fills them from the column numbers already
            ' in the grid.
            InDataSet1()
            dgv.CurrentCell = Nothing

            ' Submit and pattern saving need both inputs, so the buttons are enabled only once
            ' both paths are filled in.
            If txtInfile1.Text <> "" And txtInfile2.Text <> "" Then
                btnPatternAdd.Enabled = True
                btnPatternUpdate.Enabled = True
                btnSubmit.Enabled = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' Mirror of the input-1 browse, working on input 2, cmbColumn2 and the column named 項目名2.
    ''' </summary>
    Private Sub btnBrowse2_Click(sender As Object, e As EventArgs) Handles btnBrowse2.Click
        Dim fDialog As New OpenFileDialog()
        fDialog.Filter = "CSVファイル(*.csv)|*.csv"
        fDialog.FilterIndex = 1
        fDialog.Title = "入力ファイル2のCSVファイルを選択してください"
        fDialog.RestoreDirectory = True
        fDialog.CheckFileExists = True
        fDialog.CheckPathExists = True

        If fDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            txtInfile2.Text = fDialog.FileName
            InDataTable2 = CsvRead(txtInfile2.Text)
            CmbDataCreate2(InDataTable2)
            dgv.Columns.Insert(dgv.Columns("項目名2").Index, cmbColumn2)
            dgv.Columns.Remove("項目名2")
            cmbColumn2.Name = "項目名2"
            cmbColumn2.Width = 130

            InDataSet2()
            dgv.CurrentCell = Nothing

            If txtInfile1.Text <> "" And txtInfile2.Text <> "" Then
                btnPatternAdd.Enabled = True
                btnPatternUpdate.Enabled = True
                btnSubmit.Enabled = True
            End If

        End If
    End Sub


    '===========================================================
    '  CSV Read
    '===========================================================
    Private Function CsvRead(ByVal csvFileName As String) As DataTable
        ' TextFieldParser splits comma-delimited fields and handles quoted fields; the file is
        ' read as Shift-JIS.
        Dim cr As New FileIO.TextFieldParser(csvFileName, System.Text.Encoding.GetEncoding("shift_jis"))
        Dim line As String()
        Dim tbl As DataTable = New DataTable()
        Dim cntRow As Integer = 0
        Dim cntCol As Integer = 0
        Dim lpCnt As Integer
        Dim fChk As Boolean = True

        ' フィールドが文字で区切られているとする
        cr.TextFieldType = FileIO.FieldType.Delimited
        ' 区切り文字を「,」とする
        cr.SetDelimiters(",")

        Try
            ' テキストの最後まで、1行ずつ読み込む
            Do Until cr.EndOfData
                line = cr.ReadFields()   ' 1行読み込む
                ' The first record supplies column names, and every later record is a data row.
                If fChk Then
                    For Each strData In line
                        ' Duplicate header names get the smallest free numeric suffix: three "名前"
                        ' headers become "名前", "名前1" and "名前2".
                        If tbl.Columns.Contains(strData) Then   ' 重複項目名をチェックする
                            lpCnt = 1
                            While tbl.Columns.Contains(strData & lpCnt)
                                lpCnt = lpCnt + 1
                            End While
                            tbl.Columns.Add(strData & lpCnt)
                        Else
                            tbl.Columns.Add(strData)            ' 項目名を設定する
                        End If
                        cntCol = cntCol + 1
                    Next
                    fChk = False
                Else
                    ' An empty row is added first and filled by index. A record with more fields
                    ' than headers throws; the catch shows the message and the rows read so far
                    ' are returned. Missing trailing fields stay DBNull.
                    tbl.Rows.Add()
                    ' 見出し以外の場合（データ）
                    For Each strData In line
                        tbl.Rows(cntRow)(cntCol) = strData   ' 1行読み込む
                        cntCol = cntCol + 1
                    Next
                    cntRow = cntRow + 1                   ' 2行目以降（見出しを除く）
                End If
                ' Reset for every record, header included, so each data record fills from column
                ' 0.
                cntCol = 0
            Loop
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' The parser is closed on success and on error alike.
            cr.Close()
        End Try
        Return tbl
    End Function

    '===========================================================
    '   入力1ComboBox table作成
    '===========================================================
    Private Sub CmbDataCreate1(ByVal csvDataTable As DataTable)
        ' A new column object is built on each browse. Item 0 is a single-space placeholder, so
        ' each header's item index equals its 1-based CSV column number, which is the value stored
        ' in grid cell 2.
        cmbColumn1 = New DataGridViewComboBoxColumn
        ' This name is replaced with 項目名1 by btnBrowse1_Click once the column is in the grid.
        cmbColumn1.Name = "Infile1"
        cmbColumn1.Items.Clear()
        cmbColumn1.Items.Add(" ")
        For i As Integer = 0 To csvDataTable.Columns.Count - 1
            cmbColumn1.Items.Add(csvDataTable.Columns(i).ColumnName)
        Next
    End Sub
    '===========================================================
    '   入力2ComboBox table作成
    '===========================================================
    Private Sub CmbDataCreate2(ByVal csvDataTable As DataTable)
        ' Same construction as CmbDataCreate1 for input 2; index n is the nth column of input 2
        ' and is stored in cell 4.
        cmbColumn2 = New DataGridViewComboBoxColumn
        cmbColumn2.Name = "Infile2"
        cmbColumn2.Items.Clear()
        cmbColumn2.Items.Add(" ")
        For i As Integer = 0 To csvDataTable.Columns.Count - 1
            cmbColumn2.Items.Add(csvDataTable.Columns(i).ColumnName)
        Next
    End Sub

    '===========================================================
    '   DataGridViewのセル入力の終了
    '===========================================================
    Private Sub dgv_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellEnter
        ' On entering one of the two header-choice cells, F4 is sent to open the dropdown at once.
        ' The TypeOf check skips the columns until a CSV has replaced them with combo columns.
        Dim dGrid As DataGridView = CType(sender, DataGridView)

        If dGrid.Columns(e.ColumnIndex).Name = "項目名1" Then
            If TypeOf dGrid.Columns(e.ColumnIndex) Is DataGridViewComboBoxColumn Then
                SendKeys.Send("{F4}")
            End If
        End If
        If dGrid.Columns(e.ColumnIndex).Name = "項目名2" Then
            If TypeOf dGrid.Columns(e.ColumnIndex) Is DataGridViewComboBoxColumn Then
                SendKeys.Send("{F4}")
            End If
        End If

    End Sub

    '===========================================================
    '   DataGridViewのコンボボックスを選択後セル入力の終了
    '===========================================================
    Private Sub dgv_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellEndEdit
        ' The grid reuses its editing control, so the handler is removed when the edit ends;
        ' otherwise each later edit would attach another copy and also write into rows the user
        ' did not choose.
        If Not dataGridViewComboBox1 Is Nothing Then
            RemoveHandler dataGridViewComboBox1.SelectedIndexChanged, AddressOf dataGridViewComboBox1_SelectedIndexChanged
            dataGridViewComboBox1 = Nothing
        End If
        If Not dataGridViewComboBox2 Is Nothing Then
            RemoveHandler dataGridViewComboBox2.SelectedIndexChanged, AddressOf dataGridViewComboBox2_SelectedIndexChanged
            dataGridViewComboBox2 = Nothing
        End If
    End Sub

    '===========================================================
    '   DataGridViewのコンボボックスのインデックス設定
    '===========================================================
    Private Sub dgv_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles dgv.EditingControlShowing
        ' Hooks the shown editing control to the handler for its column, so that a change of
        ' choice writes the column number back into the current row while the edit is still open.
        If TypeOf e.Control Is DataGridViewComboBoxEditingControl Then
            Dim dGrid As DataGridView = CType(sender, DataGridView)

            If dGrid.CurrentCell.OwningColumn.Name = "項目名1" Then
                dataGridViewComboBox1 = CType(e.Control, DataGridViewComboBoxEditingControl)
                AddHandler dataGridViewComboBox1.SelectedIndexChanged, New EventHandler(AddressOf dataGridViewComboBox1_SelectedIndexChanged)
            End If
            If dGrid.CurrentCell.OwningColumn.Name = "項目名2" Then
                dataGridViewComboBox2 = CType(e.Control, DataGridViewComboBoxEditingControl)
                AddHandler dataGridViewComboBox2.SelectedIndexChanged, New EventHandler(AddressOf dataGridViewComboBox2_SelectedIndexChanged)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Choosing the blank item 0 stores 0 through either branch, marking the column unset. Any
    ''' other choice stores its index, which CmbDataCreate1 made equal to the 1-based CSV column,
    ''' e.g. the third header stores 3.
    ''' </summary>
    Private Sub dataGridViewComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim comboBox As DataGridViewComboBoxEditingControl = CType(sender, DataGridViewComboBoxEditingControl)
        Dim row As DataGridViewRow = dgv.CurrentRow
        ' コンボボックス以降のセルにコンボボックスの情報をセット
        If comboBox.SelectedText.ToString = " " Then
            row.Cells(2).Value = 0
        Else
            row.Cells(2).Value = comboBox.SelectedIndex
        End If
        row = Nothing
    End Sub

    ''' <summary>
    ''' Same write-back for input 2 into cell 4, which editData reads as the input-2 column.
    ''' </summary>
    Private Sub dataGridViewComboBox2_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim comboBox As DataGridViewComboBoxEditingControl = CType(sender, DataGridViewComboBoxEditingControl)
        Dim row As DataGridViewRow = dgv.CurrentRow
        ' コンボボックス以降のセルにコンボボックスの情報をセット
        If comboBox.SelectedText.ToString = " " Then
            row.Cells(4).Value = 0
        Else
            row.Cells(4).Value = comboBox.SelectedIndex
        End If
        row = Nothing
    End Sub

    '===========================================================
    ' 終了ボタンのイベント
    '===========================================================
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Application.Exit()
    End Sub

    '===========================================================
    ' Submit ボタンのイベント
    '===========================================================
    Private Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click
        Dim strOutData As String
        ' Both paths are checked again because the text boxes may have changed since browsing.
        If Not File.Exists(txtInfile1.Text) Then
            MessageBox.Show("入力ファイル1が存在しません")
            txtInfile1.Select()
            Exit Sub
        End If
        If Not File.Exists(txtInfile2.Text) Then
            MessageBox.Show("入力ファイル2が存在しません")
            txtInfile2.Select()
            Exit Sub
        End If

        Dim sfdFile As New SaveFileDialog()
        sfdFile.Title = "マッチング後の出力ファイルを指定してください"
        sfdFile.Filter = "テキストファイル(*.csv)|*.csv|すべてのファイル(*.*)|*.*"
        sfdFile.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        'ダイアログを表示し、戻り値が[OK]の場合は選択したディレクトリを表示する
        If sfdFile.ShowDialog() = DialogResult.OK Then

            ' The output file is overwritten, not appended, and written in Shift-JIS like the
            ' inputs.
            Dim sw As StreamWriter = New StreamWriter(sfdFile.FileName, False, System.Text.Encoding.GetEncoding("shift_jis"))

            strOutData = ""
            ' The optional header line is the grid's field names in row order, one per output
            ' field.
            If chkHeader.Checked = True Then
                strOutData = editHeader()
                sw.WriteLine(strOutData)
            End If

            Dim HitCount As Integer = 0
            Dim OutCount As Integer = 0
            Try
                ' One output line per input-1 row. editData raises HitCount through its ByRef
                ' argument whenever that row found a match.
                For i = 0 To InDataTable1.Rows.Count - 1
                    strOutData = editData(i, HitCount)
                    ' Lines of one character or less are not written, which includes the empty
                    ' string editData returns for rows filtered out by chkMatch.
                    If strOutData.Length > 1 Then
                        sw.WriteLine(strOutData)
                        OutCount = OutCount + 1
                        ' Output is flushed every five lines written.
                        If (OutCount Mod 5 = 0) Then
                            sw.Flush()
                        End If
                    End If
                Next
            Finally
                ' The writer is closed even if building a line throws; the summary message is then
                ' not shown.
                sw.Close()
            End Try
            sw = Nothing
            ' Submit stays disabled until another CSV is browsed.
            btnSubmit.Enabled = False
            MessageBox.Show("マッチング件数は" & HitCount & "件です" & vbCrLf & "出力件数は" & OutCount & "件です")
        End If

    End Sub

    ''' <summary>
    ''' Joins the field names in grid cell 0 with commas; the names are written without CSV quoting.
    ''' </summary>
    Private Function editHeader() As String
        Dim strTitle As String = ""

        For i As Integer = 0 To dgv.Rows.Count - 1
            If strTitle.Length > 0 Then
                strTitle = strTitle & "," & dgv.Rows(i).Cells(0).Value
            Else
                strTitle = dgv.Rows(i).Cells(0).Value
            End If

        Next
        Return strTitle

    End Function


    ''' <summary>
    ''' Builds the output line for input-1 row i: collects the key columns from the grid, finds the
    ''' first input-2 row whose key values are equal, then emits one field per grid row. mCount is
    ''' raised by one when a match is found.
    ''' </summary>
    Private Function editData(ByVal i As Integer, ByRef mCount As Integer) As String
        Dim strResult As String = ""
        Dim matchFlg As Boolean = False
        ' Both arrays start with one element holding 0, so with no key rows the first columns of
        ' both inputs are compared.
        Dim colNo1(0) As Integer
        Dim colNo2(0) As Integer
        Dim inData2 As DataRow = Nothing

        Dim inData1 As DataRow = InDataTable1.Rows(i)

        Dim intKeyCount As Integer = 0

        For j As Integer = 0 To dgv.Rows.Count - 1
            Dim gdr As DataGridViewRow = dgv.Rows(j)

            ' A key row counts only when both of its columns are set. Stored numbers are 1-based,
            ' with 0 meaning unset.
            If IsNumeric(gdr.Cells(1).Value) And gdr.Cells(2).Value > 0 And gdr.Cells(4).Value > 0 Then ' キーが設定されている
                ' With intKeyCount pinned to 1 after the first key, the arrays hold at most two
                ' entries: index 0 is the first key row and index 1 the last of any later key
                ' rows, so UBound is 0 or 1.
                ReDim Preserve colNo1(intKeyCount)
                ReDim Preserve colNo2(intKeyCount)
                colNo1(intKeyCount) = CInt(gdr.Cells(2).Value) - 1  ' 0ベースの列番号(入力1CSV)
                colNo2(intKeyCount) = CInt(gdr.Cells(4).Value) - 1  ' 0ベースの列番号(入力２CSV)

                intKeyCount = 1 ' 暫定：キーの列は１列のみに設定
            End If
        Next
        ' A linear scan over input 2 for each input-1 row; Exit For keeps the first match in
        ' inData2. With no match, inData2 is left on the last row scanned and matchFlg stays
        ' False.
        For j As Integer = 0 To InDataTable2.Rows.Count - 1
            inData2 = InDataTable2.Rows(j)

            Select Case UBound(colNo1)
                Case 0  ' キーが一つ２列のデータ
                    ' Key values are compared as objects with VB's =, so, for example, "A01" in
                    ' input 1 matches "A01" in input 2 only when both texts are identical.
                    If inData1(colNo1(0)) = inData2(colNo2(0)) Then
                        matchFlg = True
                        mCount = mCount + 1
                        Exit For  ' Key合致
                    End If
                Case 1  ' キーが２つ３列のデータ
                    If inData1(colNo1(0)) = inData2(colNo2(0)) And inData1(colNo1(1)) = inData2(colNo2(1)) Then
                        matchFlg = True
                        mCount = mCount + 1
                        Exit For  ' Key合致
                    End If
                Case 2
                    If inData1(colNo1(0)) = inData2(colNo2(0)) And inData1(colNo1(1)) = inData2(colNo2(1)) And inData1(colNo1(2)) = inData2(colNo2(2)) Then
                        matchFlg = True
                        mCount = mCount + 1
                        Exit For  ' Key合致
                    End If
            End Select

        Next


        ' 出力データの作成
        For j As Integer = 0 To dgv.Rows.Count - 1
            ' The grid's column numbers are 1-based with 0 for unset, so subtracting 1 gives a
            ' 0-based index, with -1 meaning unset.
            Dim gdr As DataGridViewRow = dgv.Rows(j)
            Dim Data1Col As Integer = CInt(gdr.Cells(2).Value) - 1  ' 0ベースの列番号(入力1CSV)
            Dim Data2Col As Integer = CInt(gdr.Cells(4).Value) - 1  ' 0ベースの列番号(入力２CSV)
            ' Key rows with an input-1 column always output its value, whether matched or not.
            If gdr.Cells(1).Value > "0" And Data1Col >= 0 Then  ' キーの列
                ' Grid row 0 starts the line and every later row adds a comma first, so each grid
                ' row produces exactly one field even when it is empty.
                If j > 0 Then
                    strResult = strResult & "," & CsvField(inData1(Data1Col).ToString)
                Else
                    strResult = CsvField(inData1(Data1Col).ToString)
                End If
            Else
                ' For a matched row the field source is chosen in this order: fixed value, then
                ' input 2 when both columns are set, then input 2 alone, then input 1 alone, else
                ' an empty field.
                If matchFlg = True Then
                    If gdr.Cells(6).Value <> "" Then  ' 固定値がセットされていたら固定値をセットする
                        If j > 0 Then
                            strResult = strResult & "," & gdr.Cells(6).Value
                        Else
                            strResult = gdr.Cells(6).Value
                        End If
                    ElseIf gdr.Cells(2).Value > 0 And gdr.Cells(4).Value > 0 Then  ' 両方のCSV列が設定されていた場合
                        Dim cData2 As String = CsvField(inData2(Data2Col).ToString)  ' コンボボックスで選択されていた項目データ
                        Dim tData As String = cData2
                        ' A formula containing "@" transforms the chosen value through
                        ' usrFunction; a result containing a comma is wrapped in quotes to keep it
                        ' a single field.
                        If InStr(gdr.Cells(7).Value, "@") > 0 Then
                            ' i, the input-1 row index, is passed through for @SEQ numbering.
                            tData = usrFunction(gdr.Cells(7).Value, cData2, Data2Col, i, inData2)
                            If InStr(tData, ",") > 0 Then
                                tData = """" & tData & """"
                            End If
                        End If
                        If j > 0 Then
                            strResult = strResult & "," & tData
                        Else
                            strResult = tData
                        End If
                    ElseIf gdr.Cells(4).Value > 0 Then  ' 入力２のCSV列が設定されていた場合
                        Dim cData2 As String = CsvField(inData2(Data2Col).ToString)  ' コンボボックスで選択されていた項目データ
                        Dim tData As String = cData2
                        If InStr(gdr.Cells(7).Value, "@") > 0 Then
                            tData = usrFunction(gdr.Cells(7).Value, cData2, Data2Col, i, inData2)
                            If InStr(tData, ",") > 0 Then
                                tData = """" & tData & """"
                            End If
                        End If
                        If j > 0 Then
                            strResult = strResult & "," & tData
                        Else
                            strResult = tData
                        End If
                    ElseIf gdr.Cells(2).Value > 0 Then  ' 入力１のCSV列が設定されていた場合
                        Dim cData1 As String = CsvField(inData1(Data1Col).ToString)  ' コンボボックスで選択されていた項目データ
                        Dim tData As String = cData1
                        If InStr(gdr.Cells(7).Value, "@") > 0 Then
                            tData = usrFunction(gdr.Cells(7).Value, cData1, Data1Col, i, inData1)
                            If InStr(tData, ",") > 0 Then
                                tData = """" & tData & """"
                            End If
                        End If
                        If j > 0 Then
                            strResult = strResult & "," & tData
                        Else
                            strResult = tData
                        End If
                    Else
                        If j > 0 Then
                            strResult = strResult & ","
                        Else
                            strResult = ""
                        End If
                    End If
                Else
                    ' For an unmatched row only input-1 values are emitted; fixed values and
                    ' formulas are not applied, and input-2-only fields are left empty.
                    If gdr.Cells(2).Value > 0 Then
                        If j > 0 Then
                            strResult = strResult & "," & CsvField(inData1(Data1Col).ToString)
                        Else
                            strResult = CsvField(inData1(Data1Col).ToString)
                        End If
                    Else
                        If j > 0 Then
                            strResult = strResult & ","
                        Else
                            strResult = ""
                        End If
                    End If
                End If
            End If
        Next

        ' With chkMatch checked, unmatched rows return "", which btnSubmit_Click does not write.
        If matchFlg = False And chkMatch.Checked = True Then
            strResult = ""
        End If
        Return strResult
    End Function

    '===========================================================
    ' CSVの項目データ（,"改行を含む場合は""で囲む）
    '===========================================================
    Private Function CsvField(ByVal strData As String) As String
        ' Fields containing a comma, quote, CR or LF are quoted with inner quotes doubled: a"b
        ' becomes "a""b".
        If strData.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
            Return """" & strData.Replace("""", """""") & """"
        End If
        Return strData
    End Function

    '===========================================================
    ' DataGridViewの列ごとの背景色設定
    '===========================================================
    Private Sub dgv_CellFormatting(sender As Object, e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles dgv.CellFormatting
        ' Colors column-number cells by name. Only Integer values are colored, which is what
        ' PatternRead and the combo handlers store.
        Dim dGrid As DataGridView = CType(sender, DataGridView)
        If dGrid.Columns(e.ColumnIndex).Name = "列番号2" Then  ' 入力２列
            If TypeOf e.Value Is Integer Then
                ' Cell 2 is the input-1 number of the same row; it is turned yellow when it is set
                ' and the input-2 number is 0. This is a persistent cell style, unlike
                ' e.CellStyle, which lasts for this paint only.
                Dim cell As DataGridViewCell = dgv.Rows(e.RowIndex).Cells(2)
                If (e.Value = 0) Then
                    e.CellStyle.BackColor = Color.LightGray
                    ' 入力２列が未指定で入力１列が指定されていたら処理
                    If (cell.Value > 0) Then
                        cell.Style.BackColor = Color.Yellow
                    End If

                Else
                    e.CellStyle.BackColor = Color.Yellow
                End If
                cell = Nothing
            End If
        End If

        If dGrid.Columns(e.ColumnIndex).Name = "列番号1" Then  ' 入力１列
            If TypeOf e.Value Is Integer Then
                ' 入力１列が未指定で入力２列が指定されていたら処理
                If (e.Value = 0) Then
                    e.CellStyle.BackColor = Color.LightGray
                Else
                    ' A set input-1 column is grayed when a fixed value exists, since editData
                    ' emits the fixed value first for matched rows.
                    If dgv.Rows(e.RowIndex).Cells(6).Value <> "" Then
                        e.CellStyle.BackColor = Color.LightGray
                    Else
                        e.CellStyle.BackColor = Color.Yellow
                    End If
                End If
            End If
        End If

        ' Marks rows that carry a fixed value.
        If dGrid.Columns(e.ColumnIndex).Name = "固定値" Then  ' 条件文字列の設定
            If TypeOf e.Value Is String Then
                If (e.Value = "") Then
                    e.CellStyle.BackColor = Color.White
                Else
                    e.CellStyle.BackColor = Color.Yellow
                End If
            End If
        End If
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Leaves no cell selected once the form is shown.
        dgv.CurrentCell = Nothing

    End Sub

    '===========================================================
    ' パターン登録ボタンクリック処理
    '===========================================================
    Private Sub btnPatternAdd_Click(sender As Object, e As EventArgs) Handles btnPatternAdd.Click
        Dim patternName As String
        ' InputBox returns "" on Cancel, which skips registration.
        patternName = InputBox("登録するパターン名を入力してください", "パターン登録")
        If patternName <> "" Then
            ' Names are checked for an exact, case-sensitive duplicate among the listed patterns
            ' before a file is created.
            For Each patItem As String In cmbPattern.Items
                If patternName = patItem Then
                    MessageBox.Show("既に登録されているパターン名です" & vbCrLf & "パターン登録ボタンをクリックして別のパターンを入力してください")
                    Exit Sub
                End If
            Next
            patternAdd(patternName)   ' パターンファイルの作成
            ' patternAdd sets saveflg only after a successful save; a failed save leaves it False
            ' and nothing is added to the list.
            If saveflg = False Then Exit Sub   ' 保存できなかったパターンは登録しない
            cmbPattern.Items.Add(patternName)   'パターン名の追加
            ' Setting Text here raises SelectedIndexChanged, which consumes saveflg instead of
            ' reloading the grid.
            cmbPattern.Text = patternName      ' コンボボックスにパターン名表示
            MessageBox.Show("パターンが「" & patternName & "」という名前で保存されました")
        End If

    End Sub

    '===========================================================
    ' パターン更新ボタンクリック処理
    '===========================================================
    Private Sub btnPatternUpdate_Click(sender As Object, e As EventArgs) Handles btnPatternUpdate.Click

        ' Rewrites the currently displayed pattern's workbook from the grid after confirmation.
        If DialogResult.Yes = MessageBox.Show("パターンを更新してもいいですか", "更新の確認",
                                              MessageBoxButtons.YesNo) Then
            Dim patternName As String
            patternName = cmbPattern.Text  ' コンボボックスからパターン名表示取得
            If patternUpdate(patternName) Then  ' パターン更新
                MessageBox.Show("パターンが「" & patternName & "」が更新されました")
            End If

        End If

    End Sub

    '===========================================================
    ' パターン名の登録
    '===========================================================
    Private Sub patternAdd(ByVal patternName As String)
        Dim strLayout As String
        Dim dirPath As DirectoryInfo
        Dim xlFileName As String

        ' Writes the grid as a new workbook in the layout folder under the pattern name.
        strLayout = Reflection.Assembly.GetExecutingAssembly().Location  ' 実行中のプログラムのパスを取得
        strLayout = System.IO.Path.GetDirectoryName(strLayout)     ' パスを取得
        dirPath = New DirectoryInfo(strLayout & "\layout\")     ' layoutフォルダのパス＋ファイル名を設定

        ' ファイルが存在しないのでExcelオブジェクトを使ってワークブックを作成する
        Dim xlApp As New Excel.Application()
        ' A new Excel instance and workbook are created through Excel automation; only the first
        ' worksheet is used.
        Dim xlBooks As Excel.Workbooks = xlApp.Workbooks
        Dim xlBook As Excel.Workbook = xlBooks.Add()
        Dim xlSheet As Excel.Worksheet = CType(xlBook.Worksheets(1),
                                               Excel.Worksheet)  '処理対象のシートを選択する

        ' 「ファイル名.xlsx」という名前でブックを保存
        Dim rNum As Integer = 1
        ' Header row with the six columns that XlRead and PatternRead read back by position.
        xlSheet.Cells(rNum, 1) = "出力項目名"
        xlSheet.Cells(rNum, 2) = "キー"
        xlSheet.Cells(rNum, 3) = "列番号1"
        xlSheet.Cells(rNum, 4) = "列番号2"
        xlSheet.Cells(rNum, 5) = "固定値"
        xlSheet.Cells(rNum, 6) = "数式"
        ' The sheet carries the pattern name because XlRead selects the sheet "[name$]".
        xlSheet.Name = patternName

        Dim endRow As Integer
        endRow = dgv.Rows.Count + 1

        ' Rows 2 through the last data row are formatted as text in the name, key, fixed-value and
        ' formula columns, so an entry like "001" keeps its leading zeros.
        xlSheet.Range(xlSheet.Cells(2, 1), xlSheet.Cells(endRow, 2)).NumberFormat = "@"
        xlSheet.Range(xlSheet.Cells(2, 5), xlSheet.Cells(endRow, 6)).NumberFormat = "@"

        For i As Integer = 0 To dgv.Rows.Count - 1
            rNum = rNum + 1
            Dim xlDataRow As DataGridViewRow = dgv.Rows(i)
            xlSheet.Cells(rNum, 1) = xlDataRow.Cells(0).Value
            xlSheet.Cells(rNum, 2) = xlDataRow.Cells(1).Value
            ' Grid cells 2 and 4 are saved as sheet columns 3 and 4; the combo cells 3 and 5 are
            ' not saved, since InDataSet1 and InDataSet2 rebuild them from the numbers.
            xlSheet.Cells(rNum, 3) = CType(xlDataRow.Cells(2).Value, Integer)
            xlSheet.Cells(rNum, 4) = CType(xlDataRow.Cells(4).Value, Integer)
            xlSheet.Cells(rNum, 5) = xlDataRow.Cells(6).Value
            xlSheet.Cells(rNum, 6) = xlDataRow.Cells(7).Value
            xlDataRow = Nothing
        Next

        Try
            xlFileName = dirPath.FullName & patternName & ".xlsx"
            ' An existing file with this name makes SaveAs throw or prompt through Excel; the add
            ' button's duplicate check covers only names listed in the combo.
            xlBook.SaveAs(xlFileName)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Exit Sub inside Catch still runs Finally, which closes the workbook and quits Excel,
            ' and it skips setting saveflg.
            Exit Sub
        Finally
            '使った変数を解放
            xlBook.Close()
            xlApp.Quit()
            xlBook = Nothing
            xlSheet = Nothing
        End Try
        ' This is reached only when SaveAs succeeded, and the caller adds the pattern only then. It
        ' then sets cmbPattern.Text, and the SelectedIndexChanged it raises is skipped, so the grid
        ' is not reloaded from the file just written.
        saveflg = True
    End Sub

    '===========================================================
    '   パターン更新
    '===========================================================
    Private Function patternUpdate(ByVal patternName As String) As Boolean
        ' Opens the pattern's existing workbook and rewrites its first sheet from the grid;
        ' returns True only when every cell was written.
        Dim strLayout As String
        Dim dirPath As DirectoryInfo

        strLayout = Reflection.Assembly.GetExecutingAssembly().Location  ' 実行中のプログラムのパスを取得
        strLayout = System.IO.Path.GetDirectoryName(strLayout)     ' パスを取得
        dirPath = New DirectoryInfo(strLayout & "\layout\")     ' layoutフォルダのパス＋ファイル名を設定

        Dim xlApp As New Excel.Application()
        Dim xlBook As Excel.Workbook = Nothing  'Nothingで初期化
        Dim xlSheet As Excel.Worksheet
        Dim xlFileName As String = patternName & ".xlsx"
        Dim xlFilePath As String = dirPath.FullName & xlFileName

        Try
            Dim lastRow As Integer
            Dim lastCol As Integer

            xlBook = xlApp.Workbooks.Open(xlFilePath)
            xlSheet = xlBook.Worksheets(1)                  '処理対象のシートを選択する

            ' End(xlDown) and End(xlToRight) from A1 find the edge of the contiguous block, which
            ' is cleared before the grid is written again.
            lastRow = xlSheet.Range("A1").End(Excel.XlDirection.xlDown).Row
            lastCol = xlSheet.Range("A1").End(Excel.XlDirection.xlToRight).Column
            xlSheet.Range(xlSheet.Cells(1, 1), xlSheet.Cells(lastRow, lastCol)).Clear()

            Dim rNum As Integer = 1

            xlSheet.Cells(rNum, 1) = "出力項目名"
            xlSheet.Cells(rNum, 2) = "キー"
            xlSheet.Cells(rNum, 3) = "列番号1"
            xlSheet.Cells(rNum, 4) = "列番号2"
            xlSheet.Cells(rNum, 5) = "固定値"
            xlSheet.Cells(rNum, 6) = "数式"
            ' Renaming keeps the sheet name equal to the pattern name that XlRead queries.
            xlSheet.Name = patternName

            Dim endRow As Integer
            endRow = dgv.Rows.Count + 1

            xlSheet.Range(xlSheet.Cells(2, 1), xlSheet.Cells(endRow, 2)).NumberFormat = "@"
            xlSheet.Range(xlSheet.Cells(2, 5), xlSheet.Cells(endRow, 6)).NumberFormat = "@"

            For i As Integer = 0 To dgv.Rows.Count - 1
                rNum = rNum + 1
                Dim xlDataRow As DataGridViewRow = dgv.Rows(i)
                xlSheet.Cells(rNum, 1) = xlDataRow.Cells(0).Value
                xlSheet.Cells(rNum, 2) = xlDataRow.Cells(1).Value
                xlSheet.Cells(rNum, 3) = CType(xlDataRow.Cells(2).Value, Integer)
                xlSheet.Cells(rNum, 4) = CType(xlDataRow.Cells(4).Value, Integer)
                xlSheet.Cells(rNum, 5) = xlDataRow.Cells(6).Value
                xlSheet.Cells(rNum, 6) = xlDataRow.Cells(7).Value
                xlDataRow = Nothing
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' Return inside Catch still runs Finally, so a workbook opened before the error is
            ' saved, partly written, and closed.
            Return False
        Finally
            ' xlBook is Nothing only when Open failed; Excel is quit in every case.
            If xlBook IsNot Nothing Then
                xlBook.Save()
                xlBook.Close()
            End If
            xlApp.Quit()
            xlBook = Nothing
            xlSheet = Nothing
        End Try
        Return True

    End Function


    '===========================================================
    ' DataGridViewの数式セルの処理
    '===========================================================
    Private Function usrFunction(ByVal strFunc As String, ByVal chkText As String, ByVal dataCol As Integer, ByVal i As Integer, ByRef inData As DataRow) As String
        ' strArgs keeps the original case for date formats and separators, while strFunc is
        ' upper-cased only to recognize the function name.
        Dim strArgs As String = strFunc   ' 引数は入力のまま使う
        strFunc = strFunc.ToUpper      ' 比較用関数名を大文字に変更
        Dim strTemp As String = ""
        Dim dataDate As DateTime = Nothing

        ' Quotes are stripped, so quoting added by CsvField is removed before the transform;
        ' editData re-quotes results that contain a comma.
        chkText = chkText.Replace("""", "")   ' 文字列データの”を取り除く

        ' Applies when the value parses as a date and "@DATE" occurs anywhere in the formula.
        ' Characters after the first five, with parentheses removed, form the format:
        ' "@DATE(yyyy/MM/dd)" gives "yyyy/MM/dd". A value that is not a date falls through to the
        ' checks below.
        If DateTime.TryParse(chkText, dataDate) And InStr(strFunc, "@DATE") > 0 Then
            Dim strform As String = strArgs.Substring(5)  ' フォーマット文字列を取得
            strform = strform.Replace("(", "")            ' フォーマット文字列の括弧を取り除く
            strform = strform.Replace(")", "")
            strTemp = Format(dataDate, strform)
        ElseIf InStr(strFunc, "@SEQ") = 1 Then
            Dim intWork As Integer

            ' The width is read on every call, e.g. "@SEQ(3)" sets 3. No width or a failed parse
            ' sets 0.
            intSeqLen = 0
            ' Text after "@SEQ" with parentheses removed holds the width; the formula is
            ' upper-cased here, which does not affect digits.
            Dim strLen As String = strFunc.Substring(4)  ' 文字列長を取得
            strLen = strLen.Replace("(", "")            '括弧を取り除く
            strLen = strLen.Replace(")", "")

            If strLen.Length > 0 Then
                Integer.TryParse(strLen, intSeqLen)    ' 長さ文字列を数字に変換
            End If

            ' The number is the 1-based input-1 row index, not the output line count; e.g. i = 6
            ' with "@SEQ(3)" gives "007". Widths 1 to 5 zero-pad, and any other width gives plain
            ' digits.
            intWork = i + 1
            Select Case intSeqLen
                Case 1
                    strTemp = intWork.ToString("0")
                Case 2
                    strTemp = intWork.ToString("00")
                Case 3
                    strTemp = intWork.ToString("000")
                Case 4
                    strTemp = intWork.ToString("0000")
                Case 5
                    strTemp = intWork.ToString("00000")
                Case Else
                    strTemp = intWork.ToString
            End Select
        ElseIf InStr(strFunc, "@LEFT") = 1 Then
            ' "@LEFT(3)" keeps the first three characters; a value shorter than that is returned
            ' whole.
            Dim sLen As String  ' ,区切りなしの長さデータ

            sLen = strFunc.Substring(5)
            sLen = sLen.Replace("(", "")
            sLen = sLen.Replace(")", "")
            ' Only the first parameter is used, so "@LEFT(3,x)" acts like "@LEFT(3)".
            If InStr(sLen, ",") > 0 Then   ' 長さパラメータに「,」がある場合
                sLen = sLen.Split(",")(0)  ' 最初のパラメータのみ処理
            End If

            ' A negative column, i.e. none set, and a non-numeric length both return the value
            ' unchanged.
            If dataCol >= 0 Then  ' 入力２のCSV列が設定されていた場合
                If IsNumeric(sLen) Then
                    If chkText.Length >= CInt(sLen) Then
                        strTemp = chkText.Substring(0, sLen)
                    Else
                        strTemp = chkText
                    End If
                Else
                    strTemp = chkText
                End If
            Else   ' 入力２のCSV列が設定されていない場合
                strTemp = chkText
            End If
        ElseIf InStr(strFunc, "@RIGHT") = 1 Then
            ' "@RIGHT(2)" on "ABCDE" starts at 5 - 2 = 3 and gives "DE"; a shorter value is
            ' returned whole.
            Dim sLen As String  ' ,区切りなしの長さデータ

            sLen = strFunc.Substring(6)
            sLen = sLen.Replace("(", "")
            sLen = sLen.Replace(")", "")

            If dataCol >= 0 Then  ' 入力２のCSV列が設定されていた場合
                ' Unlike @LEFT, a comma in the length makes it non-numeric, so the value is
                ' returned unchanged.
                If IsNumeric(sLen) Then
                    Dim intLen As Integer = sLen
                    If chkText.Length >= intLen Then
                        Dim intPos As Integer = chkText.Length - intLen
                        strTemp = chkText.Substring(intPos)
                    Else
                        strTemp = chkText
                    End If
                Else
                    strTemp = chkText
                End If
            Else   ' 入力２のCSV列が設定されていない場合
                strTemp = chkText
            End If
        ElseIf InStr(strFunc, "@SPLIT") = 1 Then
            ' Arguments come from strArgs, the original case, with parentheses and quotes removed,
            ' then split on commas: the separator first, then a 1-based piece number.
            ' "@SPLIT(-,2)" on "AB-CD-EF" gives ary {"-", "2"} and returns "CD".
            Dim ary As String() = strArgs.Substring(6).Replace("(", "").Replace(")", "").Replace("""", "").Split(",")
            If InStr(chkText, ary(0)) > 0 Then  ' 区切り文字が存在する場合
                If ary.Count > 1 Then   ' 配列２つ以上の場合
                    Dim index As Integer = CType(ary(1), Integer) - 1
                    Dim aryData As String() = chkText.Split(New String() {ary(0)}, StringSplitOptions.None)
                    ' A piece number beyond the pieces present yields an empty field.
                    If aryData.Count > index Then
                        strTemp = aryData(index)
                    Else
                        strTemp = ""
                    End If
                ElseIf ary.Count = 1 Then
                    Dim aryData As String() = chkText.Split(New String() {ary(0)}, StringSplitOptions.None)
                    strTemp = aryData(0)
                Else
                    strTemp = chkText
                End If
            Else
                ' When the separator does not occur, the whole value counts as piece 1; any other
                ' piece number gives "".
                If ary.Count = 1 OrElse CInt(ary(1)) = 1 Then
                    strTemp = chkText
                Else
                    strTemp = ""
                End If
            End If
        End If
        ' A formula with "@" but no recognized function, or "@DATE" on a non-date value, returns
        ' "", so the field is emitted empty.
        Return strTemp

    End Function

End Class

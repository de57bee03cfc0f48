Imports CsvMatching

' Each test starts Form1 as the program does (Show runs its Load, and so InitProc with the trial
' check), then reaches its handlers and private members through reflection. A MessageBox or
' InputBox is reached only inside Answering; no test may reach a file dialog.
<TestFixture>
Public Class Form1Tests

    ''' <summary>
    ''' Both access levels are included so Member and Run can reach Form1's private controls, fields
    ''' and handlers as well as its public ones.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Private form As Form1
    Private folder As DirectoryInfo
    Private csv1, csv2 As String

    <SetUp>
    Public Sub Start()
        ' Each test gets its own randomly named folder under the temp path, so CSV files never
        ' clash between tests and TearDown can remove them all at once.
        folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
        ' The first input repeats the header 名前, which the items test expects back as 名前 and 名前1.
        ' The second input holds only IDs 1 and 2, so input row 3 never finds a match.
        csv1 = WriteCsv("in1.csv", "ID,名前,名前" & vbCrLf & "1,佐藤,x" & vbCrLf & "2,鈴木,y" & vbCrLf & "3,高橋,z" & vbCrLf)
        csv2 = WriteCsv("in2.csv", "ID,住所,名前" & vbCrLf & "1,東京,佐藤" & vbCrLf & "2,大阪,田中" & vbCrLf)
        form = New Form1()
        ' Show is needed, not just New, because Load runs only when the form is shown, and every
        ' test relies on the pattern list and grid that Load fills.
        form.Show()
    End Sub

    <TearDown>
    Public Sub Close()
        form.Dispose()
        ' Delete(True) removes the folder together with every CSV file written into it.
        folder.Delete(True)
    End Sub

    Private Function WriteCsv(name As String, text As String) As String
        Dim file As String = Path.Combine(folder.FullName, name)
        ' The inputs are written as Shift_JIS text, the encoding in which CsvRead is handed them
        ' here.
        IO.File.WriteAllText(file, text, System.Text.Encoding.GetEncoding("shift_jis"))
        Return file
    End Function

    Private Shared Function LayoutFile(name As String) As String
        ' Patterns live as one .xlsx per name in a layout folder beside Form1's assembly. Tests
        ' that add patterns delete their files in Finally, so a later start again lists only
        ' sample.
        Return Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "layout", name & ".xlsx")
    End Function

    Private Function Member(name As String) As Object
        Dim field As FieldInfo = GetType(Form1).GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(form)
        ' A field is tried first, and a property only when no field has that name; if neither
        ' exists, GetProperty returns Nothing and this line throws.
        Return GetType(Form1).GetProperty(name, Flags).GetValue(form)
    End Function

    Private Function Run(name As String, ParamArray args() As Object) As Object
        ' The method is found by name alone. Invoke writes ByRef parameters back into the args
        ' array, which Output depends on.
        Return GetType(Form1).GetMethod(name, Flags).Invoke(form, args)
    End Function

    Private ReadOnly Property Grid As DataGridView
        Get
            Return CType(Member("dgv"), DataGridView)
        End Get
    End Property

    Private Function Column(index As Integer) As Object()
        ' Raw cell values are returned, not displayed text, so numeric cells compare as Integer in
        ' the assertions.
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(row) row.Cells(index).Value).ToArray()
    End Function

    Private Function Items(n As Integer) As Object()
        Return CType(Member("cmbColumn" & n), DataGridViewComboBoxColumn).Items.Cast(Of Object).ToArray()
    End Function

    ' What 参照 n does once its dialog has given the file.
    Private Sub Browse(n As Integer, file As String)
        CType(Member("txtInfile" & n), TextBox).Text = file
        Dim table As Object = Run("CsvRead", file)
        GetType(Form1).GetField("InDataTable" & n, Flags).SetValue(form, table)
        ' The combo column's items are built from the table just stored, before the column enters
        ' the grid.
        Run("CmbDataCreate" & n, table)
        Dim combo = CType(Member("cmbColumn" & n), DataGridViewComboBoxColumn)
        ' The combo column is inserted at the text column's index and takes its name, so later
        ' lookups by 項目名n find the combo column. InDataSet runs only after the table and column
        ' are in place.
        Grid.Columns.Insert(Grid.Columns("項目名" & n).Index, combo)
        Grid.Columns.Remove("項目名" & n)
        combo.Name = "項目名" & n
        Run("InDataSet" & n)
    End Sub

    ' Runs action, answering each MessageBox or InputBox it opens with its first button, after
    ' typing answer into an InputBox.
    Private Function Answering(answer As String, action As Func(Of Object)) As Object
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ' Every open form other than the tested one is treated as a dialog. ToArray
                    ' takes a snapshot, since clicking a button closes the form during the loop.
                    For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(open) open IsNot form).ToArray()
                        For Each box In dialog.Controls.OfType(Of TextBox)() : box.Text = answer : Next
                        ' First throws if a dialog has no button, which fails the test rather than
                        ' hanging it.
                        dialog.Controls.OfType(Of Button)().First().PerformClick()
                    Next
                End Sub
            timer.Start()
            ' The modal dialog's message loop keeps the timer ticking while action is still
            ' running, so each Tick can answer it.
            Return action()
        End Using
    End Function

    ' editData for each input-1 row, as データ出力 calls it; count is the match count.
    Private Function Output(ByRef count As Integer) As String()
        ' One array is reused for every row. Invoke writes editData's ByRef count back into
        ' args(1), and the next call receives it, so the count accumulates; for the two sample
        ' inputs, rows 1 and 2 match and it ends at 2.
        Dim args As Object() = {0, 0}
        Dim lines As New List(Of String)
        For i As Integer = 0 To CType(Member("InDataTable1"), DataTable).Rows.Count - 1
            args(0) = i
            lines.Add(CStr(Run("editData", args)))
        Next
        count = CInt(args(1))
        Return lines.ToArray()
    End Function

    <Test>
    Public Sub StartListsPatternsAndLoadsTheFirst()
        Assert.AreEqual({"sample"}, CType(Member("cmbPattern"), ComboBox).Items)
        Assert.AreEqual({"ID", "氏名", "住所", "区分"}, Column(0))
        ' Columns 2 and 4 hold the column numbers for input 1 and input 2, with 0 meaning none. ID
        ' is column 1 of each input, 氏名 is input 1's column 2, and 住所 is input 2's column 2.
        Assert.AreEqual({1, 2, 0, 0}, Column(2))
        Assert.AreEqual({1, 0, 2, 0}, Column(4))
        Assert.AreEqual({"", "", "", "A"}, Column(6))
    End Sub

    <Test>
    Public Sub ChoosingAnotherPatternReloadsTheGrid()
        Dim patterns = CType(Member("cmbPattern"), ComboBox)
        ' Dropping 区分 before saving gives the second pattern three rows, which tells it apart when
        ' reloaded.
        Grid.Rows.RemoveAt(3)
        Run("patternAdd", "second")
        Try
            ' As パターン登録 does: the change this raises is skipped.
            patterns.Items.Add("second")
            patterns.Text = "second"
            Browse(1, csv1)
            patterns.SelectedIndex = 0
            Assert.AreEqual({"ID", "氏名", "住所", "区分"}, Column(0))
            patterns.SelectedIndex = 1
            Assert.AreEqual({"ID", "氏名", "住所"}, Column(0))
            ' Item names in column 3 are resolved against the browsed input 1; " " marks a row
            ' with no column chosen.
            Assert.AreEqual({"ID", "名前", " "}, Column(3))
        Finally
            File.Delete(LayoutFile("second"))
        End Try
    End Sub

    <Test>
    Public Sub BrowsedHeadersBecomeTheItemsAndSelectTheStoredColumns()
        Browse(1, csv1)
        Browse(2, csv2)
        ' The leading " " item stands for no column.
        Assert.AreEqual({" ", "ID", "名前", "名前1"}, Items(1))
        Assert.AreEqual({"ID", "名前", " ", " "}, Column(3))
        Assert.AreEqual({" ", "ID", "住所", "名前"}, Items(2))
        Assert.AreEqual({"ID", " ", "住所", " "}, Column(5))
    End Sub

    <Test>
    Public Sub ChoosingAnItemSetsItsColumnNumber()
        Browse(1, csv1)
        Browse(2, csv2)
        Grid.CurrentCell = Grid.Rows(2).Cells(0)
        ' Each choice is {combo number, selected index, grid column}: combo 1 writes column 2 and
        ' combo 2 writes column 4, and index 0, the " " item, writes 0.
        For Each choice In {({1, 3, 2}), ({1, 0, 2}), ({2, 3, 4}), ({2, 0, 4})}
            Dim editor As New DataGridViewComboBoxEditingControl()
            editor.Items.AddRange(Items(choice(0)))
            editor.SelectedIndex = choice(1)
            Run("dataGridViewComboBox" & choice(0) & "_SelectedIndexChanged", editor, EventArgs.Empty)
            Assert.AreEqual(choice(1), Grid.Rows(2).Cells(choice(2)).Value)
        Next
    End Sub

    <Test>
    Public Sub OutputHasTheTitleAndOneLinePerInputRow()
        Browse(1, csv1)
        Browse(2, csv2)
        Dim count As Integer
        Assert.AreEqual("ID,氏名,住所,区分", Run("editHeader"))
        Assert.AreEqual({"1,佐藤,東京,A", "2,鈴木,大阪,A", "3,高橋,,"}, Output(count))
        Assert.AreEqual(2, count)
        CType(Member("chkMatch"), CheckBox).Checked = True
        ' With chkMatch checked, the unmatched row 3 gives an empty line instead of its own
        ' fields.
        Assert.AreEqual({"1,佐藤,東京,A", "2,鈴木,大阪,A", ""}, Output(count))
    End Sub

    <Test>
    Public Sub KeyRowsDecideTheMatch()
        Browse(1, csv1)
        Browse(2, csv2)
        Dim count As Integer
        ' A key row without a column in one of the files is not compared.
        Grid.Rows(1).Cells(1).Value = "2"
        Grid.Rows(2).Cells(1).Value = "3"
        Assert.AreEqual({"1,佐藤,東京,A", "2,鈴木,大阪,A", "3,高橋,,"}, Output(count))
        Assert.AreEqual(2, count)
        Grid.Rows(2).Cells(1).Value = ""
        ' Two key rows: ID and the name must both agree, so 2,鈴木 does not match 2,田中.
        Grid.Rows(1).Cells(1).Value = "2"
        ' The value 3 points the 氏名 row at input 2's third column, 名前, as a second key.
        Grid.Rows(1).Cells(4).Value = 3
        Output(count)
        Assert.AreEqual(1, count)
        ' No key row: the first columns are compared.
        Grid.Rows(0).Cells(1).Value = ""
        Grid.Rows(1).Cells(1).Value = ""
        Output(count)
        Assert.AreEqual(2, count)
    End Sub

    <Test>
    Public Sub RegisteringWritesAPatternThatReadsBack()
        Grid.Rows(1).Cells(6).Value = "B"
        Dim before = {Column(0), Column(1), Column(2), Column(4), Column(6), Column(7)}
        ' A directory where the pattern file would go makes the save fail, exercising the unsaved
        ' path.
        Directory.CreateDirectory(LayoutFile("unsaved"))
        Try
            ' A pattern that could not be saved is not listed, and the grid stays.
            Answering("unsaved", Function() Run("btnPatternAdd_Click", Nothing, EventArgs.Empty))
            Assert.AreEqual({"sample"}, CType(Member("cmbPattern"), ComboBox).Items)
            Assert.AreEqual(before(0), Column(0))
            Run("patternAdd", "added")
            Using book As New ClosedXML.Excel.XLWorkbook(LayoutFile("added"))
                Assert.AreEqual("added", book.Worksheet(1).Name)
            End Using
            Grid.Rows.Clear()
            ' Reading back into an emptied grid must restore all six compared columns exactly.
            Run("PatternRead", LayoutFile("added"), "added")
            Assert.AreEqual(before, {Column(0), Column(1), Column(2), Column(4), Column(6), Column(7)})
        Finally
            File.Delete(LayoutFile("added"))
            Directory.Delete(LayoutFile("unsaved"))
        End Try
    End Sub

    <Test>
    Public Sub UpdatingLeavesOnlyTheGridsRows()
        Run("patternAdd", "updated")
        Try
            ' Rows are removed from the end first, so index 2 still means the same row.
            Grid.Rows.RemoveAt(3)
            Grid.Rows.RemoveAt(2)
            Grid.Rows(0).Cells(6).Value = "X"
            Run("patternUpdate", "updated")
            Run("PatternRead", LayoutFile("updated"), "updated")
            Assert.AreEqual({"ID", "氏名"}, Column(0))
            Assert.AreEqual({"X", ""}, Column(6))
            ' A pattern whose file is gone is not reported as updated.
            Assert.AreEqual(False, Answering("", Function() Run("patternUpdate", "missing")))
        Finally
            File.Delete(LayoutFile("updated"))
        End Try
    End Sub

    <Test>
    Public Sub FormulasCutAndFormatAsTyped()
        Dim formula = Function(text As String, data As String) Run("usrFunction", text, data, 0, 0, Nothing)
        Assert.AreEqual("2026/12/05", formula("@DATE(yyyy/MM/dd)", "2026/12/05"))
        Assert.AreEqual("b", formula("@SPLIT(""x"",2)", "axb"))
        Assert.AreEqual("c", formula("@SPLIT(""--"",2)", "a-b--c"))
        Assert.AreEqual("AB", formula("@LEFT(2)", "ABCDE"))
        Assert.AreEqual("DE", formula("@RIGHT(2)", "ABCDE"))
        ' The width holds for every row, also when the first row did not match.
        Assert.AreEqual("005", Run("usrFunction", "@SEQ(3)", "x", 0, 4, Nothing))
    End Sub

    <Test>
    Public Sub EachFieldKeepsItsPlace()
        ' Input row 1 has an empty ID, and row 2 has a quoted field holding a comma and doubled
        ' quotes. The output must keep the empty leading field and re-quote the second exactly as
        ' read.
        Browse(1, WriteCsv("in3.csv", "ID,名前" & vbCrLf & ",伊藤" & vbCrLf & "1,""佐,""""藤""""""" & vbCrLf))
        Browse(2, csv2)
        Assert.AreEqual({",伊藤,,", "1,""佐,""""藤"""""",東京,A"}, Output(0))
    End Sub

    <Test>
    Public Sub APatternNameKeepsItsDots()
        ' PCmbSet must strip only the .xlsx extension, so the inner dot in v1.2 survives.
        IO.File.WriteAllText(Path.Combine(folder.FullName, "v1.2.xlsx"), "")
        Assert.AreEqual("v1.2", Run("PCmbSet", folder))
    End Sub

End Class

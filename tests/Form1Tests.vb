Imports CsvMatching

' Each test starts Form1 as the program does (Show runs its Load, and so InitProc with the trial
' check), then reaches its handlers and private members through reflection.
<TestFixture>
Public Class Form1Tests

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Private form As Form1

    <SetUp>
    Public Sub Start()
        form = New Form1()
        form.Show()
    End Sub

    <TearDown>
    Public Sub Close()
        form.Dispose()
    End Sub

    Private Function Member(name As String) As Object
        Dim field As FieldInfo = GetType(Form1).GetField(name, Flags)
        If field IsNot Nothing Then Return field.GetValue(form)
        Return GetType(Form1).GetProperty(name, Flags).GetValue(form)
    End Function

    Private Function Run(name As String, ParamArray args() As Object) As Object
        Return GetType(Form1).GetMethod(name, Flags).Invoke(form, args)
    End Function

    Private ReadOnly Property Grid As DataGridView
        Get
            Return CType(Member("dgv"), DataGridView)
        End Get
    End Property

    Private Function Column(index As Integer) As Object()
        Return Grid.Rows.Cast(Of DataGridViewRow).Select(Function(row) row.Cells(index).Value).ToArray()
    End Function

    <Test>
    Public Sub StartListsPatternsAndLoadsTheFirst()
        Assert.AreEqual({"sample"}, CType(Member("cmbPattern"), ComboBox).Items)
        Assert.AreEqual({"ID", "氏名", "住所", "区分"}, Column(0))
        Assert.AreEqual({1, 2, 0, 0}, Column(2))
        Assert.AreEqual({1, 0, 2, 0}, Column(4))
        Assert.AreEqual({"", "", "", "A"}, Column(6))
    End Sub

End Class

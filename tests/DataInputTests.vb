''' <summary>
''' データ入力（Th1DDat1）から初期温度（Th1DDat3）と材料データ（Th1DDat4）へ。
''' </summary>
Public Class DataInputTests

    Private Function Column(ByVal grid As DataGridView) As String()
        ' Reads column 1 of every row as trimmed text.
        Return Enumerable.Range(0, grid.RowCount).Select(Function(i) CStr(grid.Item(1, i).Value).Trim()).ToArray()
    End Function

    <Fact>
    Public Sub PastedTemperaturesAndBandsAreHeldAfterSetting()
        Dim m = Menu()
        Dim f = Path.Combine(Dir, "wall.csv")
        File.Copy(Example, f, True)
        Open(m, f)
        m.Button3.PerformClick()
        Shown(Of Th1DDat1).Button1.PerformClick()
        Dim d3 = Shown(Of Th1DDat3)()
        ' Pressing Button5 before any paste only shows the operation-error message.
        Assert.Equal({"操作エラー"}, Modal(AddressOf d3.Button5.PerformClick))

        Clipboard.SetText("55" & vbCrLf & "66" & vbCrLf)
        d3.DataGrid1.CurrentCell = d3.DataGrid1.Item(1, 0)
        d3.Button4.PerformClick()
        ' The two pasted lines fill rows 1 and 2 down from the current cell; row 3 keeps the
        ' example's 20.
        Assert.Equal({"55", "66", "20"}, Column(d3.DataGrid1).Take(3))
        d3.Button5.PerformClick()
        ' Button5 puts back the values from before the paste.
        Assert.Equal({"20", "20", "20"}, Column(d3.DataGrid1).Take(3))
        ' Mono のグリッドのコピーと同じく LF だけで終わる行
        Clipboard.SetText(" 55" & vbLf & " 66" & vbLf)
        d3.Button4.PerformClick()
        ' The first Button1 keeps the form open with a five-row grid; the second closes it, and a
        ' material form is open afterwards.
        d3.Button1.PerformClick()
        Assert.Equal(5, d3.DataGrid1.RowCount)
        d3.Button1.PerformClick()
        Assert.True(d3.IsDisposed)

        Dim d4 = Shown(Of Th1DDat4)()
        Clipboard.SetText("900" & vbTab & "1.5" & vbTab & "999" & vbCrLf)
        d4.DataGrid1.CurrentCell = d4.DataGrid1.Item(1, 0)
        d4.Button4.PerformClick()
        ' 空の密度は Val で 0 となる
        d4.TextBox1.Text = ""
        d4.Button4.PerformClick()
        ' Button4 stores the density at once, before any Button1.
        Assert.Equal(0.0F, Rou(1))
        d4.TextBox1.Text = "2400"
        d4.Button1.PerformClick()
        ' LF-only lines paste two bands into the next material, starting from column 1 of the
        ' first row.
        Clipboard.SetText("1100" & vbTab & ".02" & vbTab & "30" & vbLf & "1400" & vbTab & ".05" & vbTab & "900" & vbLf)
        d4.DataGrid1.CurrentCell = d4.DataGrid1.Item(1, 0)
        d4.Button4.PerformClick()
        d4.Button1.PerformClick()
        Assert.True(d4.IsDisposed)
        Shown(Of Th1DDat1).Button3.PerformClick()
        Assert.Empty(Application.OpenForms.OfType(Of Th1DDat1))

        ' The LF paste gives 55 and 66 despite the leading spaces.
        Assert.Equal({55.0F, 66.0F, 20.0F}, {TempInit(1, 1), TempInit(1, 2), TempInit(1, 3)})
        Assert.Equal({2400.0F, 900.0F, 1.5F, 999.0F}, {Rou(1), Cspec(1, 1), Rlamda(1, 1), TempMat(1, 1)})
        Assert.Equal({1100.0F, 30.0F, 1400.0F, 900.0F}, {Cspec(2, 1), TempMat(2, 1), Cspec(2, 2), TempMat(2, 2)})
        ' The edits set the change flag; resetting it lets the menu close without a warning.
        Assert.Equal(1, KdataChange)
        KdataChange = 0
        m.Close()
    End Sub

    <Fact>
    Public Sub TemperaturesEnteredForAFileWithoutThemAreSaved()
        ' With no init argument, the file has no initial temperatures: one layer of 4 meshes.
        Dim f = DataFile("noinit.csv", {"1,0.1,4"}, {"1000|1000,1,1000"}, {"0|1,100,0|1,0,0"})
        Dim m = Menu()
        Open(m, f)
        Assert.Equal(0, InitData)
        m.Button3.PerformClick()
        Shown(Of Th1DDat1).Button1.PerformClick()
        Dim d3 = Shown(Of Th1DDat3)()
        Assert.Equal({"0", "0", "0", "0"}, Column(d3.DataGrid1))
        ' A comma inside a line also splits cells, so pasting at column 0 puts the mesh number in
        ' column 0 and the temperature in column 1.
        Clipboard.SetText("1,30" & vbCrLf & "2,40")
        d3.DataGrid1.CurrentCell = d3.DataGrid1.Item(0, 0)
        d3.Button4.PerformClick()
        d3.Button1.PerformClick()
        Shown(Of Th1DDat4).Button1.PerformClick()

        ' Saving writes InitData and the entered temperatures, and reading the file back checks
        ' both; mesh 3 keeps its zero.
        Modal(AddressOf m.Button2.PerformClick)
        DfileInputU(f)
        Assert.Equal(1, InitData)
        Assert.Equal({30.0F, 40.0F, 0.0F}, {TempInit(1, 1), TempInit(1, 2), TempInit(1, 3)})
        m.Close()
    End Sub
End Class

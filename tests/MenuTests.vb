''' <summary>
''' メニュー（Th1DMenu）から：開く、保存、最近使ったファイル、終了時の確認、計算実行。
''' </summary>
Public Class MenuTests

    Private Function Snapshot() As String
        ' Every loaded scalar and array element is joined into one string, so two loads compare
        ' exactly.
        Dim v As New List(Of Object) From {Title, NL, Nmat, Nstep, WidthL, InitData}
        For Each a As Array In {Mesh, NumMat, Rlength, NMdiv, Rou, Cspec, Rlamda, TempMat, TimeStep,
                                KindBoundL, BoundDataL, KindBoundR, BoundDataR, TempInit}
            v.AddRange(a.Cast(Of Object))
        Next
        Return String.Join(",", v)
    End Function

    Private Function CopyExample() As String
        Directory.CreateDirectory(Dir)
        Dim f = Path.Combine(Dir, "wall.csv")
        ' A fresh copy for each test, so saving never changes the example itself.
        File.Copy(Example, f, True)
        Return f
    End Function

    <Fact>
    Public Sub ExampleOpenedAndSavedReadsBackTheSame()
        Dim m = Menu()
        Dim f = CopyExample()
        ' Save stays disabled until a file is read and NL is above 0.
        Assert.False(m.Button2.Enabled)
        Assert.DoesNotContain("データエラー", Open(m, f))
        Assert.Equal("［データファイル］" & f, m.Label2.Text)
        Assert.True(m.Button2.Enabled)
        Dim held = Snapshot()
        Assert.Equal(2, NL)
        Assert.Equal(2, Nstep)

        Assert.Equal({"ファイル保存完了"}, Modal(AddressOf m.Button2.PerformClick))
        ' Clearing some state before rereading shows that the values come from the file.
        Title = "" : Rou = Nothing
        DfileInputU(f)
        ' An equal snapshot shows that DfileOutU and DfileInputU agree on every field.
        Assert.Equal(held, Snapshot())
        m.Close()
    End Sub

    <Fact>
    Public Sub FileOfAnotherKindKeepsTheData()
        Dim m = Menu()
        Dim f = CopyExample()
        Open(m, f)
        Dim held = Snapshot()
        Dim other = Path.Combine(Dir, "other.csv")
        ' 見出しの違うファイルと、別のプログラムのデータファイル
        For Each head In {"番号,名前", "プログラム名,Other"}
            ' One case has a wrong first line, the other the right label with another program
            ' name; both must leave the data, Fm and the recent list unchanged.
            File.WriteAllText(other, head & vbLf & "1,a" & vbLf)
            Assert.Equal("データエラー", Open(m, other).Last())
            Assert.Equal(held, Snapshot())
            Assert.Equal(f, Fm)
            Assert.Equal({f}, m.ListBox1.Items.Cast(Of String))
        Next
        m.Close()
    End Sub

    <Fact>
    Public Sub MostRecentFileOpenedAgainStaysOnceInTheList()
        Dim m = Menu()
        Dim f = CopyExample()
        Open(m, f)
        ' Reopens the only listed file through the list.
        m.ListBox1.SelectedIndex = 0

        Assert.Equal({f}, m.ListBox1.Items.Cast(Of String))
        ' The recent-file temp file holds the path just once.
        Assert.Equal({f}, File.ReadAllLines(Path.Combine(DirOpen, "Th1DUFileA.tmp")))
        Assert.Equal(f, File.ReadAllLines(Path.Combine(DirOpen, "Therm1D.tmp"))(0))
        m.Close()
    End Sub

    <Fact>
    Public Sub ClosingAfterAnEditAsksAndNoKeepsTheMenu()
        Dim m = Menu()
        Open(m, CopyExample())
        m.Button3.PerformClick()
        Shown(Of Th1DDat1).Button2.PerformClick()
        Dim d4 = Shown(Of Th1DDat4)()
        d4.TextBox1.Text = "2400"
        d4.Button1.PerformClick()
        d4.Button1.PerformClick()
        ' The edit sets the change flag, which makes closing ask.
        Assert.Equal(1, KdataChange)

        ' No cancels FormClosing; Yes lets the menu close after TmpFileOut.
        Assert.Equal({"データ変更の警告"}, Modal(AddressOf m.Close, "No"))
        Assert.False(m.IsDisposed)
        Assert.Equal({"データ変更の警告"}, Modal(AddressOf m.Close, "Yes"))
        Assert.True(m.IsDisposed)
    End Sub

    <Fact>
    Public Sub CalculationFromTheMenuWritesTheResultFile()
        Dim m = Menu()
        Open(m, CopyExample())
        Dim res = Path.Combine(Dir, "wall_res.csv")
        Assert.Equal(res, m.TextBox8.Text)
        File.Delete(res)
        ' Kind 0 requests a steady analysis.
        m.TextBox1.Text = "0"

        Assert.Equal({"計算確認"}, Modal(AddressOf m.Button4.PerformClick))
        Dim lines = File.ReadAllLines(res)
        ' This fourth line is the one Th1DPos4 reads to tell steady results from unsteady ones.
        Assert.Equal("解析種類（0:定常、1:非定常）, 0", lines(3))
        Assert.Equal(40, Values(lines, "-----")(0))
        Assert.StartsWith("END", lines.Last())
        ' Button4 stores the result file name before the calculation starts.
        Assert.Equal(res, File.ReadAllLines(Path.Combine(DirOpen, "Therm1D.tmp"))(1))
        m.Close()
    End Sub
End Class

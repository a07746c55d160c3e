''' <summary>
''' グラフデータ（Th1DPos4、Th1DPos5）を、試験で計算した結果ファイルから作る。
''' </summary>
Public Class GraphTests

    Private Function GraphFile() As String
        ' This derives the same name Th1DPos4 proposes when Fgraph is empty, which Menu() ensures.
        Return Path.ChangeExtension(Fy, Nothing) & "_graph.csv"
    End Function

    <Fact>
    Public Sub OneStepGivesARowPerOutputTime()
        ' Two layers of 5 meshes. In a block, 0 is the left surface, 1–5 layer 1, 6–10 layer 2, 11
        ' the right surface and 12 the interface.
        Dim f = DataFile("one.csv", {"1,0.1,5", "1,0.1,5"}, {"1000|1000,10,1000"}, {"0|1,100,0|0,0,0"}, "0")
        Dim res = Calc(f, 1, tmax:=100, nt:=4, dt0:=5, dtmax:=20)
        File.Delete(GraphFile())

        ' As the expected values below show, (1,0) reads the left surface, (2,0) the interface
        ' before layer 2 and (2,999) the right surface.
        Assert.Equal({"計算終了"}, Graph("4", {"1,0", "2,2", "2,0", "2,999"}))
        Dim g = File.ReadAllLines(GraphFile())
        Assert.Equal("点の数, 4", g(4))
        Assert.Equal("END", g.Last())
        Dim r = Rows(g)
        Assert.Equal(5, r.Count)
        For k = 0 To 4
            Dim v = Values(res, "＜時間メッシュ番号、時間＞," & k & ",")
            Assert.Equal({25.0F * k, v(0), v(7), v(12), v(11)}, r(k))
        Next
        ' By 100 s heat has reached the point in layer 2.
        Assert.True(r(4)(2) > 0)
    End Sub

    <Fact>
    Public Sub SeveralStepsGiveTheWrittenCycles()
        Dim f = DataFile("cyc.csv", {"1,0.1,5"}, {"1000|1000,10,1000"}, {"50|1,100,0|0,0,0", "50|1,0,0|0,0,0"}, "0")
        ' The rows follow the written outputs: time 0, then both step ends of cycles 3, 6, 9 and
        ' 10.
        Dim res = Calc(f, 1, ncyc:=10, idc:=3, dt0:=5, dtmax:=20)
        File.Delete(GraphFile())

        Assert.Equal({"計算終了"}, Graph("2", {"1,1", "1,999"}))
        Dim g = File.ReadAllLines(GraphFile())
        Assert.Equal("END", g.Last())
        Dim r = Rows(g)
        Assert.Equal({0.0F, 250, 300, 550, 600, 850, 900, 950, 1000}, r.Select(Function(x) x(0)))
        Dim v = Values(res, "＜サイクル番号、ステップ番号、時間＞,9,2,")
        ' Row 6 is cycle 9 step 2; with one 5-mesh layer, (1,1) is v(1) and (1,999) is the right
        ' surface v(6).
        Assert.Equal({900.0F, v(1), v(6)}, r(6))
    End Sub

    <Fact>
    Public Sub WrongPointsGiveAnInputErrorAndNoFile()
        Dim f = DataFile("two.csv", {"1,0.1,5", "1,0.1,5"}, {"1000|1000,10,1000"}, {"0|1,100,0|0,0,0"}, "0")
        ' A steady run writes kind 0 on the fourth line, which Th1DPos4 refuses.
        Calc(f, 0)
        ' 定常解析の結果ファイルと、ない結果ファイル
        For Each res In {Fy, Path.Combine(Dir, "none_res.csv")}
            Fy = res
            File.Delete(GraphFile())
            Assert.Equal({"入力エラー"}, Graph("2", {"1,1", "2,2"}))
            Assert.False(File.Exists(GraphFile()))
            Assert.False(Shown(Of Th1DPos4).IsDisposed)
        Next
        Calc(f, 1, tmax:=100, nt:=4, dt0:=5, dtmax:=20)
        File.Delete(GraphFile())

        ' Layer 3 of 2, mesh 6 of 5, a repeated point, and mesh 6 in layer 2 are each refused with
        ' no graph file.
        For Each points In {({"3,1", "1,1"}), ({"1,6", "1,1"}), ({"1,2", "1,2"}), ({"1,1", "2,6"})}
            Assert.Equal({"入力エラー"}, Graph("2", points))
            Assert.False(File.Exists(GraphFile()))
        Next

        ' Zero points stop in Th1DPos4, which stays open.
        Assert.Equal({"入力エラー"}, Graph("0", {}))
        Assert.False(Shown(Of Th1DPos4).IsDisposed)
    End Sub
End Class

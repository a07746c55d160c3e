''' <summary>
''' First step of the graph data: the result file, the number of points and the graph file.
''' </summary>
Public Class Th1DPos4

    Private Sub Th1DPos4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fxb As String = ""

        ' A missing graph name is derived from the result file, e.g. ...\wall_res.csv gives
        ' ...\wall_res_graph.csv.
        TextBox1.Text = Th1DCom.Fy
        TextBox2.Text = LTrim(Str(Th1DCom.NPgraph))
        TextBox3.Text = Th1DCom.Fgraph
        If TextBox3.Text = "" Then
            Call Th1DCom.FileName(Th1DCom.Fy, fxb)
            TextBox3.Text = fxb & "_graph.csv"
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim l As Integer

        ' The values are stored before validation, so a rejected count still stays in NPgraph.
        Th1DCom.Fy = TextBox1.Text
        Th1DCom.NPgraph = Val(TextBox2.Text)
        Th1DCom.Fgraph = TextBox3.Text
        ' KPgraph は20点まで
        If Th1DCom.NPgraph < 1 Or Th1DCom.NPgraph > 20 Then
            MsgBox("点の数は1～20です！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If
        ' 時間ごとの温度は非定常解析の結果ファイル（4行目の解析種類が0以外）にだけある
        Dim ca() As String = {}
        If IO.File.Exists(Th1DCom.Fy) Then ca = IO.File.ReadAllLines(Th1DCom.Fy)
        ' The appended comma makes Split return at least two parts, so a fourth line without a
        ' comma reads as 0; OrElse skips ca(3) for shorter files.
        If ca.Length < 4 OrElse Val((ca(3) & ",").Split(","c)(1)) = 0 Then
            MsgBox("非定常解析の計算結果ファイルではありません！", MsgBoxStyle.OkOnly, "入力エラー")
            Exit Sub
        End If

        ' Th1DPos5 が結果ファイルから読み込む配列（計算を実行していないときは未定義）
        Th1DCom.Nall = 0
        For l = 1 To Th1DCom.NL
            Th1DCom.Nall = Th1DCom.Nall + Th1DCom.Mesh(l)
        Next
        ReDim Th1DCom.Tu(Th1DCom.Nall)
        ReDim Th1DCom.TempLB(Th1DCom.NL)

        ' The form closes only after every check above has passed; on an error it stays open, as
        ' the tests check.
        Dim newWindow As New Th1DPos5()
        newWindow.Show()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub
End Class

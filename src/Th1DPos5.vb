''' <summary>
''' Lets the user pick graph points as layer and mesh numbers in a grid, checks them, then turns the
''' analysis result file into a comma separated table of temperature against time for those points.
''' Button1_Click validates the grid and stores the points in Th1DCom.KPgraph before calling
''' GDataMake2U. GDataMake2U reads the result file forward and, for each output time, calls
''' CfileInp2SU (steady) or CfileInp3SU (cycle and step). Those two fill Th1DCom's surface, mesh and
''' boundary temperatures and the shared TimeAnal field. Both readers share one StreamReader and
''' only scan forward, so they must be asked for time, cycle or step numbers in rising order.
''' Button2_Click opens Th1DPos4 instead.
''' </summary>
Public Class Th1DPos5
    ''' <summary>
    ''' Time of the block last read by CfileInp2SU or CfileInp3SU; GDataMake2U writes it as the
    ''' first field of each output row.
    ''' </summary>
    Dim TimeAnal As Single
    ''' <summary>
    ''' Grid contents bound to DataGrid1; replaced by the table built in Th1DPos5_Load and read back
    ''' by row index in Button1_Click.
    ''' </summary>
    Dim Dtx As New DataTable

    ''' <summary>
    ''' Moves sr forward to the steady block whose time mesh number equals kset, then reads that
    ''' block into Th1DCom: surface temperature 1, every mesh temperature, surface temperature 2
    ''' and, with more than one layer, the layer boundary temperatures. Lines before the match are
    ''' discarded, so a later call can only find a higher kset.
    ''' </summary>
    Private Sub CfileInp2SU(ByVal kset As Integer, ByVal sr As System.IO.StreamReader)

        Dim ca As String
        Dim i As Integer, j As Integer, k As Integer, ln As Integer
        Dim tim As Single
        Dim ca1() As String

        '  サイクル番号＝０のケース（定常）
        Do
            ' １行読み込む
            ca = sr.ReadLine()
            ca1 = ca.Split(","c)
            ca = ca1(0)
            If ca = "＜時間メッシュ番号、時間＞" Then
                ln = CType(ca1(1), Integer)
                tim = CSng(ca1(2))
                If ln = kset Then Exit Do
            End If
        Loop
        ' 該当メッシュ位置までスキップ

        TimeAnal = tim
        '１行空読み（表面温度１）
        ca = sr.ReadLine()
        ca1 = ca.Split(","c)
        Th1DCom.TempSurf(1) = CSng(ca1(2))
        '各層各メッシュの温度読み込み
        k = 0
        ' k runs on across layers, so Tu holds all meshes in one sequence: with Mesh(1)=3 and
        ' Mesh(2)=2, layer 1 fills Tu(1..3) and layer 2 fills Tu(4..5).
        For i = 1 To Th1DCom.NL
            '空読み（層番号
            ca = sr.ReadLine()
            '空読み（層温度ヘッダー）
            ca = sr.ReadLine()
            For j = 1 To Th1DCom.Mesh(i)
                k = k + 1
                ca = sr.ReadLine()
                ca1 = ca.Split(","c)
                Th1DCom.Tu(k) = CSng(ca1(1))
            Next
        Next
        '１行空読み（表面温度２）
        ca = sr.ReadLine()
        ca1 = ca.Split(","c)
        Th1DCom.TempSurf(2) = CSng(ca1(2))
        '１行空読み（境界温度）
        If Th1DCom.NL > 1 Then
            ca = sr.ReadLine()
            ' The line read just above is a header; one line per inner boundary follows, stored at
            ' the index of the layer it starts, so TempLB(1) is never filled here.
            For i = 2 To Th1DCom.NL
                ca = sr.ReadLine()
                ca1 = ca.Split(","c)
                Th1DCom.TempLB(i) = CSng(ca1(1))
            Next
        End If

    End Sub
    ''' <summary>
    ''' Same block layout as CfileInp2SU, but the block is found by cycle number kcb and step number
    ''' ksb, its time is the fourth field of the marker line, and the pair is kept in Th1DCom.Kcycle
    ''' and Kstep.
    ''' </summary>
    Private Sub CfileInp3SU(ByVal kcb As Integer, ByVal ksb As Integer, ByVal sr As System.IO.StreamReader)

        Dim ca As String
        Dim i As Integer, j As Integer, k As Integer, kc As Integer, ks As Integer
        Dim tim As Single
        Dim ca1() As String

        '  サイクル番号＞０のケース（非定常）
        '  まずサイクル番号とステップ番号を読む
        Do
            ' １行読み込む
            ca = sr.ReadLine()
            ca1 = ca.Split(","c)
            ca = ca1(0)
            If ca = "＜サイクル番号、ステップ番号、時間＞" Then
                kc = CType(ca1(1), Integer)
                ks = CType(ca1(2), Integer)
                If kc = kcb And ks = ksb Then Exit Do
            End If
        Loop
        '  該当サイクル・ステップまでスキップ
        tim = CSng(ca1(3))
        Th1DCom.Kcycle = kcb
        Th1DCom.Kstep = ksb
        TimeAnal = tim
        '１行空読み（表面温度１）
        ca = sr.ReadLine()
        ca1 = ca.Split(","c)
        Th1DCom.TempSurf(1) = CSng(ca1(2))
        '各層各メッシュの温度読み込み
        k = 0
        For i = 1 To Th1DCom.NL
            '空読み（層番号
            ca = sr.ReadLine()
            '空読み（層温度ヘッダー）
            ca = sr.ReadLine()
            For j = 1 To Th1DCom.Mesh(i)
                k = k + 1
                ca = sr.ReadLine()
                ca1 = ca.Split(","c)
                Th1DCom.Tu(k) = CSng(ca1(1))
            Next
        Next
        '１行空読み（表面温度２）
        ca = sr.ReadLine()
        ca1 = ca.Split(","c)
        Th1DCom.TempSurf(2) = CSng(ca1(2))
        '１行空読み（境界温度）
        If Th1DCom.NL > 1 Then
            ca = sr.ReadLine()
            For i = 2 To Th1DCom.NL
                ca = sr.ReadLine()
                ca1 = ca.Split(","c)
                Th1DCom.TempLB(i) = CSng(ca1(1))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes the graph file: header lines, a legend row, one row per output time with the time and
    ''' each point's temperature, then END. The result file's first four lines are skipped and the
    ''' fifth gives the time or cycle counts; Nstep = 1 picks the steady layout.
    ''' </summary>
    Private Sub GDataMake2U()

        Dim ca As String
        Dim i As Integer, j As Integer, kc As Integer, l As Integer, m As Integer, n As Integer, s As Integer
        Dim kcl As Integer, ksl As Integer
        Dim ncnt As Integer
        Dim temp As Single, cyc As Single
        Dim cav(Th1DCom.NPgraph) As String
        Dim kstl(Th1DCom.NL) As Integer '層累積メッシュ番号
        Dim sr1 As System.IO.StreamReader
        Dim sw1 As System.IO.StreamWriter

        '累積メッシュ番号のカウント
        kstl(1) = 0
        ' kstl(l) counts the meshes in layers before l, turning a layer-local mesh number into a
        ' Tu index; with Mesh(1)=3 and Mesh(2)=2, kstl(2)=3 and kstl(3)=5, so point (3,1) reads
        ' Tu(6).
        If Th1DCom.NL > 1 Then
            For l = 2 To Th1DCom.NL
                kstl(l) = kstl(l - 1) + Th1DCom.Mesh(l - 1)
            Next
        End If

        ProgressBar1.Visible = True

        sr1 = New System.IO.StreamReader(Th1DCom.Fy)
        sw1 = New System.IO.StreamWriter(Th1DCom.Fgraph)
        ' The Finally closes both files even when a read or parse fails part way.
        Try

        ca = "＜＜１次元熱伝導解析結果のグラフデータ＞＞"
        sw1.WriteLine(ca)
        sw1.WriteLine(Th1DCom.Title)
        ca = "［入力ﾃﾞｰﾀﾌｧｲﾙ］," & Th1DCom.Fm
        sw1.WriteLine(ca)
        ca = "［解析結果ﾌｧｲﾙ］," & Th1DCom.Fy
        sw1.WriteLine(ca)
        '点数の出力
        ca = "点の数," & Str(Th1DCom.NPgraph)
        sw1.WriteLine(ca)
        ca = "対象変数,温度"
        sw1.WriteLine(ca)
        'ヘッダー（凡例）の出力
        cav(0) = "時間"
        For i = 1 To Th1DCom.NPgraph
            ' Legend entries read as layer-mesh, e.g. 層2-1 for layer 2, mesh 1.
            cav(i) = "層" & LTrim(Str(Th1DCom.KPgraph(i, 1))) & "-" & LTrim(Str(Th1DCom.KPgraph(i, 2)))
        Next
        ca = cav(0)
        For i = 1 To Th1DCom.NPgraph
            ca = ca & "," & cav(i)
        Next
        sw1.WriteLine(ca)

        For i = 1 To 4 '１～４行空読み
            ca = sr1.ReadLine()
        Next

        kc = 0 ' サイクル番号の最小値
        If Th1DCom.Nstep = 1 Then '定常解析のケース
            ' ５行目読み込み ：  ＜時間の最大値、＞＜時間刻み数＞
            ca = sr1.ReadLine()
            Dim ca1() As String
            ca1 = ca.Split(","c)
            Th1DCom.TimeMax = CSng(ca1(1))
            Th1DCom.Ntime = CType(ca1(3), Integer)
            ' One row per time mesh 0 to Ntime, asked for in rising order to suit the forward-only
            ' reader.
            For s = kc To Th1DCom.Ntime
                '定常のケース
                Call CfileInp2SU(s, sr1) '出力番号ｓから温度情報を読む
                ' データ出力　最初に時間
                ca = Str(TimeAnal)
                '各点の温度の出力
                For i = 1 To Th1DCom.NPgraph
                    l = Th1DCom.KPgraph(i, 1)
                    m = Th1DCom.KPgraph(i, 2)
                    ' もし温度連続面なら始点（m = 0）は境界温度となる
                    Select Case m
                        Case Is = 0 '層始点
                            If l = 1 Then '表面なら
                                temp = Th1DCom.TempSurf(1)
                            Else
                                temp = Th1DCom.TempLB(l) '始点の温度
                            End If
                        Case Is = 999 '境界表面
                            temp = Th1DCom.TempSurf(2)
                        Case Else
                            If l = 1 Then
                                temp = Th1DCom.Tu(m)
                            Else
                                temp = Th1DCom.Tu(kstl(l) + m)
                            End If
                    End Select
                    ca = ca & ",  " & Str(temp)
                Next
                ' データの書き込み
                sw1.WriteLine(ca)
                ' Percent done: with Ntime=4, s=0 gives 20 and s=4 gives 100.
                n = CType(100.0 * (1.0 + s) / (Th1DCom.Ntime + 1), Integer)
                ProgressBar1.Value = n
                ' DoEvents lets the form repaint the progress bar while this loop runs.
                System.Windows.Forms.Application.DoEvents()
            Next

        Else
            '非定常解析のケース
            '５行目読み込み ：  サイクルデータ

            ca = sr1.ReadLine()
            Dim ca1() As String
            ca1 = ca.Split(","c)
            Th1DCom.Ncycle = CType(ca1(1), Integer)
            Th1DCom.Idcycle = CType(ca1(3), Integer)
            ' cyc is the count of written cycles. With Ncycle=10 and Idcycle=3, cycles 0, 3, 6, 9 and 10
            ' are written, so cyc=5 and the last one gives 100.
            cyc = (Th1DCom.Ncycle + Th1DCom.Idcycle - 1) \ Th1DCom.Idcycle + 1

            '読み込みステップの最小値、最大値
            '定常解(非定常計算のｻｲｸﾙNo.0に対応）を要求するかどうかのチェック
            '非定常解にｻｲｸﾙNo.0はなくサイクル数の整数倍のNo.となっている
            ncnt = 0
            ' kc is 0 here and the loop bounds are taken once, so reusing kc as the step counter
            ' below does not change this loop.
            For j = kc To Th1DCom.Ncycle
                If j Mod Th1DCom.Idcycle = 0 Or j = Th1DCom.Ncycle Then
                    ' Cycle 0 holds only step 0; every other written cycle is read for steps 1 to
                    ' Nstep, each step giving one row.
                    If j = 0 Then
                        kcl = 0
                        ksl = 0
                    Else
                        kcl = 1
                        ksl = Th1DCom.Nstep
                    End If
                    For kc = kcl To ksl
                        Call CfileInp3SU(j, kc, sr1)
                        ' ここでデータの出力を行う: 
                        ' まず時間の出力
                        ca = Str(TimeAnal)
                        For i = 1 To Th1DCom.NPgraph
                            l = Th1DCom.KPgraph(i, 1)
                            m = Th1DCom.KPgraph(i, 2)
                            ' もし温度連続面なら始点（m = 0）は境界温度となる
                            Select Case m
                                Case Is = 0 '層始点
                                    If l = 1 Then '表面なら
                                        temp = Th1DCom.TempSurf(1)
                                    Else
                                        temp = Th1DCom.TempLB(l) '始点の温度
                                    End If
                                Case Is = 999 '境界表面
                                    temp = Th1DCom.TempSurf(2)
                                Case Else
                                    If l = 1 Then
                                        temp = Th1DCom.Tu(m)
                                    Else
                                        temp = Th1DCom.Tu(kstl(l) + m)
                                    End If
                            End Select
                            ca = ca & ",  " & Str(temp)
                        Next

                        ' データの書き込み
                        sw1.WriteLine(ca)
                    Next
                    ncnt = ncnt + 1
                    ' Progress moves once per written cycle, not once per step.
                    n = CType(100.0 * ncnt / cyc, Integer)
                    ProgressBar1.Value = n
                    System.Windows.Forms.Application.DoEvents()
                End If

            Next

        End If

        sw1.WriteLine("END")
        Finally
            sr1.Close()
            sw1.Close()
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ''' 座標入力値を読み込む
        Dim i As Integer, j As Integer, kp As Integer

        ' Values go into KPgraph as soon as they are read, so an error exit leaves the earlier
        ' rows already stored. Val turns text that is not a number into 0, which fails the layer
        ' check.
        For i = 1 To Th1DCom.NPgraph
            kp = Val(Dtx.Rows(i - 1).Item(1))
            Th1DCom.KPgraph(i, 1) = kp
            If kp < 1 Or kp > Th1DCom.NL Then
                MsgBox("No." & LTrim(Str(i)) & "で層番号が間違っています！", MsgBoxStyle.OkOnly, "入力エラー")
                Exit Sub
            End If
            j = Val(Dtx.Rows(i - 1).Item(2))
            Th1DCom.KPgraph(i, 2) = j
            ' A mesh past the layer's meshes is refused in every layer; only in the last layer 999
            ' (boundary surface) passes. Mesh 0 (layer start) passes in any layer.
            If kp < Th1DCom.NL Or j <> 999 Then
                If j > Th1DCom.Mesh(kp) Then
                    MsgBox("No." & LTrim(Str(i)) & "でメッシュ番号が間違っています！", MsgBoxStyle.OkOnly, "入力エラー")
                    Exit Sub
                End If
            End If
        Next

        '重複入力をチェック

        For i = 1 To Th1DCom.NPgraph - 1
            ' Each pair of points is compared once; the first pair with equal layer and mesh
            ' numbers stops the run before any file is written.
            For j = i + 1 To Th1DCom.NPgraph
                If Th1DCom.KPgraph(j, 1) = Th1DCom.KPgraph(i, 1) _
                    AndAlso Th1DCom.KPgraph(j, 2) = Th1DCom.KPgraph(i, 2) Then
                    MsgBox("No." & LTrim(Str(i)) & "とNo." & LTrim(Str(j)) & "重複しています！", MsgBoxStyle.OkOnly, "入力エラー")
                    Exit Sub
                End If
            Next
        Next

        ' Reached only when every point passed both checks; the form closes after the file is
        ' written.
        Call GDataMake2U()

        MsgBox("グラフデータをファイル出力しました。", MsgBoxStyle.OkOnly, "計算終了")
        Close()
    End Sub

    ''' <summary>
    ''' Builds a three-column string table from KPgraph, one row per graph point numbered from 1,
    ''' and binds it to DataGrid1 through Dtx so Button1_Click can read the edits back by row index.
    ''' </summary>
    Private Sub Th1DPos5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim dt As New DataTable

        ProgressBar1.Visible = False
        dt.MinimumCapacity = Th1DCom.NPgraph
        dt.Columns.Add("No.", GetType(System.String))
        dt.Columns.Add("層番号", GetType(System.String))
        dt.Columns.Add("メッシュ番号", GetType(System.String))

        For i = 1 To Th1DCom.NPgraph
            Dim dr As DataRow = dt.NewRow()
            dr(0) = Str(i)
            dr(1) = Str(Th1DCom.KPgraph(i, 1))
            dr(2) = Str(Th1DCom.KPgraph(i, 2))
            dt.Rows.Add(dr)
        Next

        Dtx = dt
        DataGrid1.DataSource = Dtx

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Opens Th1DPos4 and closes this form without writing any graph data.
        Dim newWindow As New Th1DPos4()
        newWindow.Show()
        Me.Close()
    End Sub
End Class

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' 試験の共通処理：データファイルの作成、メニューの起動、モーダル画面の応答、計算とグラフの実行。
''' </summary>
Friend Module Helper
    ' ドットを含むフォルダ（FileName は拡張子だけを切る）
    Friend ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "therm1d.tests")
    ''' <summary>
    ''' Goes four folders up from the test output to the repository's examples folder.
    ''' </summary>
    Friend ReadOnly Example As String = Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "examples", "wall.csv")

    ''' <summary>
    ''' DfileOutU と同じ形式のデータファイルを書く。layers は「材料,長さ,メッシュ数」、mats は
    ''' 「密度|比熱,熱伝導率,上限温度|...」、steps は「時間|左の種類,データ1,データ2|右の...」、
    ''' init は全メッシュの初期温度（Nothing なら初期値データなし）。
    ''' </summary>
    Friend Function DataFile(ByVal name As String, ByVal layers() As String, ByVal mats() As String,
                             ByVal steps() As String, Optional ByVal init As String = Nothing) As String
        ' The second field of the first line names the program; the tests show that a file naming
        ' another program is refused.
        Dim t As New List(Of String) From {"プログラム名,Therm1D", "試験データ", "層の数," & layers.Length,
            "材料データ数," & mats.Length, "境界条件のステップ数," & steps.Length, "伝熱体の幅（作画用）,1",
            "初期値データの有無," & If(init Is Nothing, 0, 1), "各層の形状データ"}
        For i = 0 To layers.Length - 1 : t.Add(i + 1 & "," & layers(i)) : Next
        t.Add("各材料の物性区分数")
        ' The band count is the number of '|' parts after the density, e.g.
        ' "1000|1000,10,50|1000,1,1000" gives 2.
        For i = 0 To mats.Length - 1 : t.Add(i + 1 & "," & mats(i).Split("|"c).Length - 1) : Next
        t.Add("各材料の物性データ")
        For i = 0 To mats.Length - 1
            Dim p = mats(i).Split("|"c)
            t.AddRange({"材料番号," & i + 1, "密度," & p(0), "区分番号"})
            For j = 1 To p.Length - 1 : t.Add(j & "," & p(j)) : Next
        Next
        ' Step times are written only for more than one step.
        If steps.Length > 1 Then
            t.Add("境界条件のステップ時間")
            For i = 0 To steps.Length - 1 : t.Add(i + 1 & "," & steps(i).Split("|"c)(0)) : Next
        End If
        t.Add("両端境界のデータ")
        ' b=1 takes the left part and b=2 the right part, e.g. "0|1,100,0|1,0,0" gives left
        ' 1,100,0 and right 1,0,0.
        For b = 1 To 2
            t.AddRange({"境界番号," & b, "ステップ番号"})
            For i = 0 To steps.Length - 1 : t.Add(i + 1 & "," & steps(i).Split("|"c)(b)) : Next
        Next
        If init IsNot Nothing Then
            t.Add("初期温度データ")
            For i = 0 To layers.Length - 1
                t.Add("層番号," & i + 1)
                ' The mesh count comes from the third field of each layer spec, and every mesh
                ' gets the same temperature.
                For j = 1 To CInt(layers(i).Split(","c)(2)) : t.Add(j & "," & init) : Next
            Next
        End If
        Directory.CreateDirectory(Dir)
        Dim f = Path.Combine(Dir, name)
        ' Overwrites any earlier test's file of the same name.
        File.WriteAllLines(f, t)
        Return f
    End Function

    ''' <summary>
    ''' act の間に開いたモーダル画面（MsgBox、ファイル選択）に答え、その表題を返す。reply の
    ''' ボタンがあればそれを、なければ既定のボタンを押す。
    ''' </summary>
    Friend Function Modal(ByVal act As Action, Optional ByVal reply As String = "") As List(Of String)
        Dim seen As New List(Of String)
        ' A Forms timer ticks on the UI thread inside the modal dialog's message loop, so it can
        ' answer a MsgBox that act is waiting on.
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    ' One modal form is answered per tick, so dialogs that follow
                                    ' each other are handled on later ticks.
                                    If f.Modal Then
                                        seen.Add(f.Text)
                                        ' The match uses the exact button text, e.g. "No" or "Yes"
                                        ' in the close test.
                                        Dim b = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = reply)
                                        If b Is Nothing Then b = TryCast(f.AcceptButton, Button)
                                        If b Is Nothing Then f.Close() Else b.PerformClick()
                                        Exit For
                                    End If
                                Next
                            End Sub
        tm.Start()
        Try
            act()
        Finally
            ' Disposing stops the ticks even when act throws, so no later dialog is answered by
            ' this handler.
            tm.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' 前の試験の画面と記録を片付け、プログラムの始まりと同じくメニューを開く。
    ''' </summary>
    Friend Function Menu() As Th1DMenu
        ' Cleared before closing the forms, so the menu's close check does not ask about a
        ' previous test's edits.
        KdataChange = 0
        ' ToList takes a copy first, because closing forms changes OpenForms during the loop.
        For Each f In Application.OpenForms.Cast(Of Form).ToList() : f.Close() : Next
        For Each t In {"Therm1D.tmp", "Th1DUFileA.tmp"} : File.Delete(Path.Combine(Application.StartupPath, t)) : Next
        Array.Clear(UFileA, 0, UFileA.Length)
        ' With NL at 0, MenuDisp keeps Save, Input, Calculate and Graph disabled until a file is
        ' read.
        Fm = "" : Fy = "" : Fgraph = "" : NL = 0
        Dim m As New Th1DMenu
        m.Show()
        Return m
    End Function

    ' メニューの「開く」で f を選ぶ
    Friend Function Open(ByVal m As Th1DMenu, ByVal f As String) As List(Of String)
        ' Button1 passes this preset name to DataOpen once the dialog returns OK.
        m.OpenFileDialog1.FileName = f
        Return Modal(AddressOf m.Button1.PerformClick)
    End Function

    Friend Function Shown(Of T As Form)() As T
        ' Last returns the most recently opened form of type T and throws when none is open.
        Return Application.OpenForms.OfType(Of T).Last()
    End Function

    ''' <summary>
    ''' メニューの計算実行と同じく、条件を設定して Th1DCal3 を実行し、結果ファイルの行を返す。
    ''' </summary>
    Friend Function Calc(ByVal data As String, ByVal kind As Integer, Optional ByVal tmax As Single = 0,
                         Optional ByVal nt As Integer = 0, Optional ByVal ncyc As Integer = 0,
                         Optional ByVal idc As Integer = 0, Optional ByVal dt0 As Single = 1,
                         Optional ByVal dtmax As Single = 1) As String()
        ' A fresh menu, closed at once, clears the forms and state left by earlier tests.
        Menu().Close()
        DfileInputU(data)
        Mstat = kind : TimeMax = tmax : Ntime = nt : Ncycle = ncyc : Idcycle = idc
        DtimeInit = dt0 : DtempMax = dtmax
        Fm = data
        Fy = Path.ChangeExtension(data, Nothing) & "_res.csv"
        ' Exactly one message, titled 計算確認, must appear; the result file is read afterwards.
        Assert.Equal({"計算確認"}, Modal(Sub() Call New Th1DCal3().Show()))
        Return File.ReadAllLines(Fy)
    End Function

    ''' <summary>
    ''' 結果ファイルで head の行（空白を除いて比べる）に続くブロックの温度を、左表面、各メッシュ、
    ''' 右表面、層間の順に返す。
    ''' </summary>
    Friend Function Values(ByVal res() As String, ByVal head As String) As List(Of Single)
        Dim v As New List(Of Single)
        ' Spaces are removed before comparing, so the heads are written without the spaces found
        ' in the file's labels.
        Dim i = Array.FindIndex(res, Function(l) l.Replace(" ", "").StartsWith(head))
        Assert.True(i >= 0, head)
        For i = i + 1 To res.Length - 1
            Dim p = res(i).Split(","c)
            ' A line starting with --- ends the block; for a steady result, the first '-----' line
            ' is itself the head.
            If p(0).StartsWith("---") Then Exit For
            ' Boundary lines carry the surface temperature in the third field; other two-field
            ' lines not starting with ＜ hold mesh or interface values.
            If p(0).StartsWith("＜境界番号") Then
                v.Add(CSng(p(2)))
            ElseIf p.Length = 2 AndAlso Not p(0).StartsWith("＜") Then
                v.Add(CSng(p(1)))
            End If
        Next
        Return v
    End Function

    ''' <summary>
    ''' Th1DPos4 で点の数 n を設定し、Th1DPos5 で points（「層番号,メッシュ番号」）を入れて設定する。
    ''' 出たメッセージの表題を返す。
    ''' </summary>
    Friend Function Graph(ByVal n As String, ByVal points() As String) As List(Of String)
        Dim p4 As New Th1DPos4
        p4.Show()
        p4.TextBox2.Text = n
        Dim seen = Modal(AddressOf p4.Button1.PerformClick)
        ' On an input error Th1DPos4 stays open and Th1DPos5 is never shown, so the function
        ' returns here.
        If Not p4.IsDisposed Then Return seen
        Dim p5 = Shown(Of Th1DPos5)()
        Dim dt = CType(p5.DataGrid1.DataSource, DataTable)
        For i = 0 To points.Length - 1
            ' Column 1 takes the layer number and column 2 the mesh number.
            dt.Rows(i)(1) = points(i).Split(","c)(0)
            dt.Rows(i)(2) = points(i).Split(","c)(1)
        Next
        seen.AddRange(Modal(AddressOf p5.Button1.PerformClick))
        Return seen
    End Function

    ' グラフデータの行（時間と各点の温度）
    Friend Function Rows(ByVal g() As String) As List(Of Single())
        Dim i = Array.FindIndex(g, Function(l) l.StartsWith("時間"))
        ' Rows start after the line beginning 時間 and stop before END; each holds the time and then
        ' the point temperatures.
        Return g.Skip(i + 1).TakeWhile(Function(l) l <> "END").Select(Function(l) l.Split(","c).Select(Function(x) CSng(x)).ToArray()).ToList()
    End Function
End Module

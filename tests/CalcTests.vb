''' <summary>
''' 計算（Th1DCal3）の規則：定常の分布と境界、非定常の出力時刻とサイクル、物性の区分、熱放射。
''' </summary>
Public Class CalcTests

    ' ＜最低・最高温度データ＞の行（値、層番号、メッシュ番号）
    Private Function Range(ByVal res() As String, ByVal name As String) As String()
        ' Only the first matching line is used; First throws when none matches, which fails the
        ' test.
        Return res.First(Function(l) l.StartsWith(name)).Split(","c).Skip(1).Select(Function(x) x.Trim()).ToArray()
    End Function

    ''' <summary>
    ''' Counts are compared first, so a missing value fails before any index is read.
    ''' </summary>
    Private Sub Near(ByVal expected() As Single, ByVal actual As IEnumerable(Of Single), ByVal tol As Single)
        Assert.Equal(expected.Length, actual.Count)
        For i = 0 To expected.Length - 1
            Assert.True(Math.Abs(expected(i) - actual(i)) <= tol, $"{i}: {expected(i)} <> {actual(i)}")
        Next
    End Sub

    <Fact>
    Public Sub SteadyFixedEndsGiveAStraightLine()
        ' The layer is 0.1 long in 10 meshes with λ=1 and both ends fixed: the left surface, ten
        ' cell centres dropping 10 each (95 down to 5), then the right surface.
        Dim f = DataFile("line.csv", {"1,0.1,10"}, {"1000|1000,1,1000"}, {"0|1,100,0|1,0,0"})
        Dim res = Calc(f, 0)
        Near({100, 95, 85, 75, 65, 55, 45, 35, 25, 15, 5, 0}, Values(res, "-----"), 0.01)
        Assert.Equal({"100", "1", "L"}, Range(res, "TempMax"))
        Assert.Equal({"0", "1", "R"}, Range(res, "TempMin"))
    End Sub

    <Fact>
    Public Sub SteadyLayersFollowTheirConductances()
        Dim f = DataFile("layers.csv", {"1,0.1,10", "2,0.1,10"}, {"1000|1000,1,1000", "1000|1000,0.25,1000"}, {"0|1,100,0|1,0,0"})
        Dim v = Values(Calc(f, 0), "-----")
        ' q = 100/(0.1/1 + 0.1/0.25) = 200：層1は1メッシュに2度、層2は8度下がり、層間は80度
        Dim expected As New List(Of Single) From {100}
        expected.AddRange(Enumerable.Range(1, 10).Select(Function(j) 100 - 2.0F * (j - 0.5F)))
        expected.AddRange(Enumerable.Range(1, 10).Select(Function(j) 80 - 8.0F * (j - 0.5F)))
        ' The right surface at 0 comes last among the surfaces, then the single interface at 80.
        expected.AddRange({0, 80})
        Near(expected.ToArray(), v, 0.01)
    End Sub

    <Fact>
    Public Sub SteadyHeatTransferAndFluxBalanceAtTheSurfaces()
        ' 左：外気100度、熱伝達率10。右：熱流束200が出ていく。λ=1 なので勾配は200
        Dim f = DataFile("flux.csv", {"1,0.1,10"}, {"1000|1000,1,1000"}, {"0|2,100,10|3,200,0"})
        ' Left: 10*(100-Ts)=200 gives Ts=80. Right surface: 80-200*0.1=60.
        Dim v = Values(Calc(f, 0), "-----")
        Dim expected As New List(Of Single) From {80}
        expected.AddRange(Enumerable.Range(1, 10).Select(Function(j) 80 - 2.0F * (j - 0.5F)))
        expected.Add(60)
        Near(expected.ToArray(), v, 0.01)
    End Sub

    <Fact>
    Public Sub OneStepWritesEveryOutputTimeAndWarmsTowardsTheFixedSide()
        ' The right side is insulated (kind 0) and the start is 0. α=10/(1000*1000)=1e-5, so
        ' L²/α=1000 s, and outputs every 1000 s give αt/L²=1, 2, 3.
        Dim f = DataFile("warm.csv", {"1,0.1,5"}, {"1000|1000,10,1000"}, {"0|1,100,0|0,0,0"}, "0")
        ' 最初の100秒で表面近くは数十度変わる：許容値2では時間間隔が半分ずつになる
        Dim res = Calc(f, 1, tmax:=3000, nt:=3, dt0:=100, dtmax:=2)
        ' Each header holds the output index and the time; index 0 at time 0 is the initial state.
        Dim heads = res.Where(Function(l) l.StartsWith("＜時間メッシュ番号")).Select(Function(l) l.Split(","c).Skip(1).Select(Function(x) CSng(x)).ToArray()).ToList()
        Assert.Equal({0.0F, 1000, 2000, 3000}, heads.Select(Function(h) h(1)))
        Assert.Equal({0.0F, 1, 2, 3}, heads.Select(Function(h) h(0)))
        ' Index 5 is the fifth cell, after the left surface value, centred at 0.09 = 0.9L.
        Dim far = Enumerable.Range(0, 4).Select(Function(k) Values(res, "＜時間メッシュ番号、時間＞," & k & ",")(5)).ToList()
        Assert.Equal(0, far(0))
        ' 断熱側のメッシュ（x=0.9L）の厳密解の初項：α t/L^2 = k
        For k = 1 To 3
            ' This is the first series term for a slab fixed at one end and insulated at the
            ' other; at x/L=0.9 the sine factor is sin(0.45π).
            Dim exact = 100 * (1 - 4 / Math.PI * Math.Sin(0.45 * Math.PI) * Math.Exp(-Math.PI ^ 2 / 4 * k))
            Assert.True(Math.Abs(far(k) - exact) < 0.5, $"{k}: {far(k)} {exact}")
        Next
    End Sub

    <Fact>
    Public Sub SeveralStepsWriteTheChosenCyclesWithBothSteps()
        ' Each cycle has two 50 s steps, the left side at 100 and then at 0. Idcycle=3 writes
        ' cycles 3, 6 and 9 plus the final cycle 10, each at both step ends, e.g. cycle 3 gives
        ' 250 and 300.
        Dim f = DataFile("steps.csv", {"1,0.1,5"}, {"1000|1000,10,1000"}, {"50|1,100,0|0,0,0", "50|1,0,0|0,0,0"}, "0")
        Dim res = Calc(f, 1, ncyc:=10, idc:=3, dt0:=5, dtmax:=20)
        Dim heads = res.Where(Function(l) l.StartsWith("＜サイクル番号")).Select(Function(l) String.Join(",", l.Split(","c).Skip(1).Select(Function(x) CSng(x))))
        Assert.Equal({"0,0,0", "3,1,250", "3,2,300", "6,1,550", "6,2,600", "9,1,850", "9,2,900", "10,1,950", "10,2,1000"}, heads)
        ' ステップ1（100度）の終わりは暖まり、ステップ2（0度）の終わりは冷える
        Assert.True(Values(res, "＜サイクル番号、ステップ番号、時間＞,9,1,")(1) > Values(res, "＜サイクル番号、ステップ番号、時間＞,9,2,")(1))
    End Sub

    <Fact>
    Public Sub BandsAreChosenByTheirUpperTemperature()
        ' Runs the same case with the given material and returns the first output profile as text,
        ' so profiles compare exactly.
        Dim profile = Function(mat As String) As String
                          Dim f = DataFile("band.csv", {"1,0.1,5"}, {mat}, {"0|1,100,0|0,0,0"}, "0")
                          Dim res = Calc(f, 1, tmax:=500, nt:=1, dt0:=10, dtmax:=5)
                          Return String.Join(" ", Values(res, "＜時間メッシュ番号、時間＞,1,"))
                      End Function
        Dim high = profile("1000|1000,10,1000")
        Dim low = profile("1000|1000,1,1000")
        Assert.NotEqual(high, low)
        ' 上限温度以下なら最初の区分、どの上限も超えれば最後の区分
        Assert.Equal(high, profile("1000|1000,10,1000|1000,1,2000"))
        ' Negative upper limits are always exceeded, so the last band (λ=1) applies throughout.
        Assert.Equal(low, profile("1000|1000,10,-1000|1000,1,-500"))
        ' The first band holds up to 50 degrees, so both conductivities occur and the profile
        ' matches neither.
        Dim both = profile("1000|1000,10,50|1000,1,1000")
        Assert.NotEqual(high, both)
        Assert.NotEqual(low, both)
    End Sub

    <Fact>
    Public Sub RadiationSurfaceSettlesWhereRadiationMeetsConduction()
        ' This is the radiation coefficient, given as data 2 of the right boundary's kind 4, with
        ' an ambient of 300 and a start and left side of 400.
        Const alp As Double = 0.0000000567
        Dim f = DataFile("rad.csv", {"1,0.1,5"}, {"1000|1000,1,1000"}, {"0|1,400,0|4,300," & alp}, "400")
        ' After 20000 s the profile is near steady: v(5) is the last cell centre, dx/2 = 0.01 from
        ' the surface, and v(6) is the right surface.
        Dim v = Values(Calc(f, 1, tmax:=20000, nt:=2, dt0:=10, dtmax:=1), "＜時間メッシュ番号、時間＞,2,")
        Dim tm As Double = v(5), lo As Double = 300, hi As Double = tm
        ' 表面温度で放射 alp*(Ts^4 - Te^4) と伝導 2λ(Tm - Ts)/dx が釣り合う点を二分法で求める
        For i = 1 To 60
            Dim mid = (lo + hi) / 2
            ' If the radiation loss at mid exceeds the conduction reaching the surface, the
            ' balance point lies lower.
            If alp * (mid ^ 4 - 300.0 ^ 4) > 2 * 1 * (tm - mid) / 0.02 Then hi = mid Else lo = mid
        Next
        ' 探索の最小の刻みは 0.1*DtempMax
        Assert.True(Math.Abs(v(6) - lo) <= 0.2, $"{v(6)} {lo}")
    End Sub
End Class

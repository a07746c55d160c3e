Option Explicit On 
Imports System.IO
Public Class Th1DCal3
    Inherits System.Windows.Forms.Form

    '***********************************************************
    '                                              
    '       機            能:計算の実行                                  
    '                                              
    '       入            力: Th1DCom.vb へ                         
    '                                              
    '       出            力:                                
    '                                              
    '       補            足:                                
    '                                              
    '***********************************************************

    Dim SwK As StreamWriter

    ''' <summary>
    ''' Progress counters for ProgressBar1: Fw2 is the full scale (set to 100 in the Load handler)
    ''' and Fw1 grows by one increment at each reached output time.
    ''' </summary>
    Dim Fw1, Fw2 As Single
    ''' <summary>
    ''' Index 1 holds the minimum and index 2 the maximum. LTempRange stores the layer number.
    ''' KTempRange stores the mesh number within that layer, or -2 for the left surface and -1 for a
    ''' right-hand edge (right surface or interface); ResFile4U prints these as L and R.
    ''' </summary>
    Dim KTempRange(2), LTempRange(2) As Integer
    ''' <summary>
    ''' Diffusivity λ/(ρ·c) for each material and each temperature division, filled in by
    ''' InitialSet1 and picked per node through StateCalc.
    ''' </summary>
    Dim Atherm(,) As Double
    ''' <summary>
    ''' Mesh width of each layer and its square, used by every coefficient routine.
    ''' </summary>
    Dim DxL(), Dx2L() As Double
    ''' <summary>
    ''' Minimum and maximum temperatures seen so far, rounded to two decimals the same way as the
    ''' written values.
    ''' </summary>
    Dim TempRange(2) As Single
    ''' <summary>
    ''' Right-hand side of the band system during assembly; after Solver1 and Solver2 it holds the
    ''' new node temperatures.
    ''' </summary>
    Dim Tf() As Double  'Th1DCalで定義からコピー
    ''' <summary>
    ''' Band matrix of Nall rows and three used columns: column 1 multiplies the previous node,
    ''' column 2 the node itself and column 3 the next node. Assembly routines add into it, so
    ''' DifMatrix and DifMatrixS zero it first.
    ''' </summary>
    Dim Tk(,) As Double 'Th1DCalで定義
    ''' <summary>
    ''' Simulated time at which each extreme in TempRange was recorded.
    ''' </summary>
    Dim TTempRange(2) As Single
    ''' <summary>
    ''' Node temperatures at the start of the current time step; old-time terms and step rollback
    ''' read from it.
    ''' </summary>
    Dim TUx() As Double 'Th1DCalで定義
    '-------------------------------
    ' 初期設定
    '-------------------------------
    Private Sub InitialSet1()
        ' Arrays sized by layer count; each ReDim discards earlier contents.
        ReDim KstartL(NL)
        ReDim DxL(NL)
        ReDim Dx2L(NL)
        ReDim TempLB(NL)

        '<<< メッシュ番号の設定 >>>
        Dim kb, j As Integer

        ' KstartL(i) becomes the global index of the first node of layer i, and Nall the total
        ' node count. Example: Mesh = 3, 4 gives KstartL = 1, 4 and Nall = 7.
        kb = 1
        Nall = 0
        For i = 1 To NL
            KstartL(i) = kb
            Nall = Nall + Mesh(i)
            kb = kb + Mesh(i)
        Next i
        ' These node arrays are recreated with default zero values, so Tu stays zero unless
        ' initial data is loaded below.
        ReDim Tf(Nall)
        ReDim Tu(Nall)
        ReDim TUx(Nall)

        ' Atherm is indexed by material and temperature division up to NMdivMax; only the first
        ' NMdiv(m) divisions of each material are filled.
        ReDim Atherm(Nmat, NMdivMax)

        '<<< 定数の設定 >>>
        For m = 1 To Nmat
            For j = 1 To NMdiv(m)
                ' Diffusivity = conductivity / (density × specific heat). Density has one value
                ' per material, while conductivity and specific heat vary by division.
                Atherm(m, j) = Rlamda(m, j) / (Rou(m) * Cspec(m, j))
            Next
        Next

        '<<< メッシュ幅の計算 >>>
        kb = 0
        For i = 1 To NL
            ' Example: a layer of length 0.03 with 3 meshes gives DxL = 0.01 and Dx2L = 0.0001.
            DxL(i) = Rlength(i) / Mesh(i)
            Dx2L(i) = DxL(i) * DxL(i)
        Next

        '<<< 初期温度の設定 >>>
        If InitData > 0 Then
            ' Copies the per-layer initial temperatures into the global node order, using the same
            ' numbering as KstartL.
            kb = 0
            For i = 1 To NL
                For j = 1 To Mesh(i)
                    kb = kb + 1
                    Tu(kb) = TempInit(i, j)
                Next
            Next
        End If

        '<<< 定常計算の場合 >>>
        If Mstat > 0 Then
            ' For a transient run, the initial state also becomes the start-of-step state. The
            ' surfaces are seeded with the end-node temperatures before BoundCalc, because the
            ' radiation case in TsurfCalc uses TempSurf as its starting guess.
            kb = 0
            For i = 1 To NL
                For j = 1 To Mesh(i)
                    kb = kb + 1
                    TUx(kb) = Tu(kb)
                Next
            Next
            TempSurf(1) = Tu(1)
            TempSurf(2) = Tu(Nall)
            ' Fills TempSurf and TempLB from the step-1 boundary data, so that the first assembly
            ' has old surface and interface values to read.
            Call BoundCalc(1)
        End If

    End Sub
    '--------------------------------------------------------------
    '   中間のメッシュでの係数計算
    '--------------------------------------------------------------
    Private Sub MeshCalc(ByVal i As Integer, ByVal kb As Integer)
        Dim Ta, Tx As Double
        Dim Cond, Cond2, Capa, Ft As Double
        Dim kdiv, kdiv2, m As Integer

        '<<< 中間のﾒｯｼｭ >>>
        Ta = Tu(kb)
        ' The current iterate Tu selects the division for the implicit (new-time) coefficient, and
        ' the start-of-step value TUx selects the one for the explicit (old-time) term.
        m = NumMat(i)
        Call StateCalc(m, kdiv, Ta)
        Tx = TUx(kb)
        Call StateCalc(m, kdiv2, Tx)
        ' Half of the diffusivity over dx² goes to each time level. This gives Cond·T(k-1) +
        ' (-2·Cond - 1/Dtime)·T(k) + Cond·T(k+1) on the left side.
        Cond = Atherm(m, kdiv) / (2 * Dx2L(i))  '熱伝導率は内部で計算する
        Cond2 = Atherm(m, kdiv2) / (2 * Dx2L(i))  '熱伝導率は内部で計算する
        ' Moving the time derivative's old part to the right gives -TUx(k)/Dtime.
        Capa = TUx(kb) / Dtime

        ' Row kb is assembled only once per DifMatrix call, so these additions land on the zeros
        ' written by DifMatrix.
        Tk(kb, 1) = Tk(kb, 1) + Cond
        Tk(kb, 2) = Tk(kb, 2) - 2 * Cond - 1 / Dtime
        Tk(kb, 3) = Tk(kb, 3) + Cond

        ' Old-time second difference at the node. It goes to the right side with a minus sign, so
        ' the row equals the average of the new and old Laplacians.
        Ft = Cond2 * (TUx(kb + 1) - 2 * TUx(kb) + TUx(kb - 1))

        Tf(kb) = Tf(kb) - Capa - Ft

    End Sub
    '--------------------------------------------------------------
    '  定常計算用（メッシュ内）
    '--------------------------------------------------------------
    Private Sub MeshCalcS(ByVal i As Integer, ByVal kb As Integer)

        Dim Cond As Double
        Dim m As Integer

        '<<< 中間のﾒｯｼｭ >>>
        m = NumMat(i)
        ' The steady case uses the first division only, the full diffusivity and no time term, so
        ' the right side stays zero for interior nodes.
        Cond = Atherm(m, 1) / Dx2L(i) '熱伝導率は内部で計算する

        Tk(kb, 1) = Tk(kb, 1) + Cond
        Tk(kb, 2) = Tk(kb, 2) - 2 * Cond
        Tk(kb, 3) = Tk(kb, 3) + Cond

    End Sub
    '--------------------------------------------------------------
    '  輻射熱伝達の計算　
    '---------------------------------------------------------------
    Private Sub RadFunc(ByVal alp As Double, ByVal dx As Double, ByVal rlam As Double, ByRef sf As Double, ByVal tempe As Double, ByVal tempmesh As Double, ByVal temps As Double)

        Dim Frad, Fcon As Double

        ' Mismatch between radiative loss at the surface and conduction across the half cell of
        ' width dx/2. RtempCalc searches for the temps that minimises sf.
        Frad = alp * (temps ^ 4 - tempe ^ 4)
        Fcon = 2 * rlam * (tempmesh - temps) / dx
        sf = Math.Abs(Frad - Fcon)
    End Sub
    '--------------------------------------------------------------
    '       残りの必要時間の計算と表示
    '--------------------------------------------------------------
    Private Sub ReqTime(ByVal rmesh As Single, ByVal rmeshsum As Single, ByVal b1 As Double, ByVal b2 As Single)

        Dim tima As String
        Dim rsect As Single
        Dim pg As Graphics
        Dim ft As New Font("ＭＳ ゴシック", 9)

        pg = PictureBox1.CreateGraphics

        ' A negative wall-clock span is taken to cross midnight, so one day of seconds is added.
        If b2 < 0 Then
            b2 = b2 + 86400
        End If
        ' Remaining simulated share times TimeMax, scaled by wall seconds per simulated second.
        ' Example: rmesh = 4, rmeshsum = 10, TimeMax = 1000, b1 = 100, b2 = 5 gives 600 × 5 / 100
        ' = 30 seconds, which TimConv shows as 0h 0min 31s.
        rsect = rmeshsum - rmesh
        rsect = TimeMax * rsect / rmeshsum
        rsect = CSng(b2 * rsect / b1)
        tima = ""
        Call TimConv(tima, rsect)
        tima = "残り " & tima
        pg.Clear(Color.White)
        pg.DrawString(tima, ft, Brushes.Black, 1, 1)
        ft.Dispose()
        pg.Dispose()
    End Sub
    '-------------------------------
    ' 結果ファイル書き込み 
    '-------------------------------
    Private Sub ResFile1U()
        Dim aa, bb As String

        ' Creates or overwrites Fy. SwK stays open for all later writes and is closed at the end
        ' of the Load handler, or before Solver1 ends the program on a zero pivot.
        SwK = New StreamWriter(Fy)

        ' Header of the result file: title, input file name Fm, analysis kind, and the time
        ' settings of a transient run.
        bb = "＜＜１次元熱伝導解析の計算結果＞＞"
        SwK.WriteLine(bb)
        SwK.WriteLine(Title)
        bb = "［入力データファイル］"
        aa = bb & "," & Fm
        SwK.WriteLine(aa)
        aa = "解析種類（0:定常、1:非定常）," & Str(Mstat)
        SwK.WriteLine(aa)
        If Mstat > 0 Then
            Dim bc As String
            ' A single boundary step writes the end time and the output count. Several steps write
            ' the cycle count, the output cycle interval and the step count instead.
            If Nstep = 1 Then 'タイムステップに関する入力が１の場合(従来通り)
                bb = "計算打切り時間"
                bc = "    出力時間メッシュ数"
                aa = bb & "," & Str(TimeMax) & "," & bc & "," & Str(Ntime)
                SwK.WriteLine(aa)
            Else 'タイムステップに関する入力が1より大きい場合、サイクル数、出力サイクル間隔、境界条件のステップ数を出力 
                bb = "計算サイクル数"
                bc = "    出力サイクル間隔"
                Dim bd As String = "境界条件のステップ数"

                aa = bb & "," & Str(Ncycle) & "," & bc & "," & Str(Idcycle)
                SwK.WriteLine(aa)
                aa = bd & "," & Str(Nstep)
                SwK.WriteLine(aa)
            End If
            bb = "計算時間間隔の初期値"
            bc = "    計算１回の温度変化許容値"
            aa = bb & "," & Str(DtimeInit) & "," & bc & "," & Str(DtempMax)
            SwK.WriteLine(aa)
        End If
        SwK.WriteLine("-----------------------------------------------")

    End Sub
    '--------------------------------------------------------------
    '   結果をファイルへ書き込み（定常計算の場合)
    '--------------------------------------------------------------
    Private Sub ResFile3SU()
        Dim sect1 As Single
        Dim chara As String
        Dim i, dp, ksum As Integer

        ' dp is fixed at 1, so the first branch below always runs and the left surface starts the
        ' min/max tracking.
        dp = 1
        '     境界条件の表記
        sect1 = TempSurf(1)
        Dim ssect As Integer = CInt(Int(sect1))
        ' Rounds to two decimals. The integer part comes from Int and the fraction goes through
        ' CInt, which rounds halves to even. Example: 23.456 gives 23 + CInt(45.6)/100 = 23.46,
        ' and -1.234 gives -2 + CInt(76.6)/100 = -1.23.
        Dim rsect As Single = CInt((sect1 - ssect) * 100) / 100 + ssect
        chara = "＜境界番号、表面温度＞,   1,  " & Str(rsect)
        SwK.WriteLine(chara)
        '     最高・最低温度の記録
        If dp > 0 Then
            ' Left surface is recorded as layer 1, mesh -2 (printed as L).
            LTempRange(1) = 1
            LTempRange(2) = 1
            KTempRange(1) = -2
            KTempRange(2) = -2
            TempRange(1) = rsect
            TempRange(2) = rsect
        Else
            If rsect < TempRange(1) Then
                LTempRange(1) = 1
                KTempRange(1) = -2
                TempRange(1) = rsect
            ElseIf rsect > TempRange(2) Then
                LTempRange(2) = 1
                KTempRange(2) = -2
                TempRange(2) = rsect
            End If
        End If

        '     層の領域のデータ
        ksum = 0
        ' ksum walks the global node order, while j restarts at 1 in each layer, so the file shows
        ' per-layer mesh numbers.
        For i = 1 To NL
            chara = "＜層番号＞,  " & Str(i)
            SwK.WriteLine(chara)
            SwK.WriteLine("（メッシュ番号、温度）")
            For j = 1 To Mesh(i)
                ksum = ksum + 1
                sect1 = Tu(ksum)
                ssect = CInt(Int(sect1))
                rsect = CInt((sect1 - ssect) * 100) / 100 + ssect
                chara = "  " & Str(j) & ",  " & Str(rsect)
                SwK.WriteLine(chara)
                If rsect < TempRange(1) Then
                    LTempRange(1) = i
                    KTempRange(1) = j
                    TempRange(1) = rsect
                ElseIf rsect > TempRange(2) Then
                    LTempRange(2) = i
                    KTempRange(2) = j
                    TempRange(2) = rsect
                End If

            Next

        Next

        '     境界条件の表記
        sect1 = TempSurf(2)
        ssect = CInt(Int(sect1))
        rsect = CInt((sect1 - ssect) * 100) / 100 + ssect
        chara = "＜境界番号、表面温度＞,   2,  " & Str(rsect)
        SwK.WriteLine(chara)
        '     最高・最低温度の記録
        If rsect < TempRange(1) Then
            LTempRange(1) = NL
            KTempRange(1) = -1
            TempRange(1) = rsect
            TTempRange(1) = TimeNew
        ElseIf rsect > TempRange(2) Then
            LTempRange(2) = NL
            KTempRange(2) = -1
            TempRange(2) = rsect
            TTempRange(2) = TimeNew
        End If

        '     層間温度を出力
        If NL > 1 Then
            SwK.WriteLine("＜層間温度＞")
            For i = 2 To NL
                sect1 = TempLB(i)
                ssect = CInt(Int(sect1))
                rsect = CInt((sect1 - ssect) * 100) / 100 + ssect
                chara = "  層" & Str(i - 1) & "・" & Str(i) & ",  " & Str(rsect)
                SwK.WriteLine(chara)
                If rsect < TempRange(1) Then
                    LTempRange(1) = i - 1
                    KTempRange(1) = -1
                    TempRange(1) = rsect
                ElseIf rsect > TempRange(2) Then
                    LTempRange(2) = i - 1
                    KTempRange(2) = -1
                    TempRange(2) = rsect
                End If

            Next
        End If

        SwK.WriteLine("-----------------------------------------------")

    End Sub
    '--------------------------------------------------------------
    '   結果をファイルへ書き込み
    '--------------------------------------------------------------
    Private Sub ResFile3U(ByVal itime As Integer, ByVal icycle As Integer, ByVal istep As Integer)

        Dim sect1 As Single
        Dim j, dp, ksum As Integer
        Dim chara As String
        '
        '    境界条件の表題
        '
        If Nstep = 1 Then 'タイムステップが１の場合、従来通りの出力
            chara = "＜時間メッシュ番号、時間＞,  " & Str(itime) & ",  " & Str(TimeNew)
            SwK.WriteLine(chara)
        Else 'タイムステップが複数の場合、時間メッシュの代わりにサイクル数とステップ数を出力する
            chara = "＜サイクル番号、ステップ番号、時間＞,  " & Str(icycle) & ",  " & Str(istep)
            chara = chara & ",  " & Str(TimeNew)
            SwK.WriteLine(chara)
        End If

        dp = 0
        ' The block written at time 0 resets the min/max tracking, and later blocks compare
        ' against it. The Load handler writes the time-0 block first.
        If TimeNew = 0 Then dp = 1
        '     境界条件の表記
        sect1 = TempSurf(1)
        Dim ssect As Integer = CInt(Int(sect1))
        Dim rsect As Single = CInt((sect1 - ssect) * 100) / 100 + ssect
        chara = "＜境界番号、表面温度＞,   1,  " & Str(rsect)
        SwK.WriteLine(chara)
        '     最高・最低温度の記録
        If dp > 0 Then
            LTempRange(1) = 1
            LTempRange(2) = 1
            KTempRange(1) = -2
            KTempRange(2) = -2
            TempRange(1) = rsect
            TempRange(2) = rsect
            TTempRange(1) = 0
            TTempRange(2) = 0
            dp = 0
        Else
            ' Strict comparisons keep the earliest occurrence of a tie.
            If rsect < TempRange(1) Then
                LTempRange(1) = 1
                KTempRange(1) = -2
                TempRange(1) = rsect
                TTempRange(1) = TimeNew
            ElseIf rsect > TempRange(2) Then
                LTempRange(2) = 1
                KTempRange(2) = -2
                TempRange(2) = rsect
                TTempRange(2) = TimeNew
            End If
        End If


        '     層の領域のデータ
        ksum = 0
        ' Same layout and rounding as the steady output, with the time of each new extreme also
        ' stored in TTempRange.
        For i = 1 To NL
            chara = "＜層番号＞,  " & Str(i)
            SwK.WriteLine(chara)
            SwK.WriteLine("（メッシュ番号、温度）")
            For j = 1 To Mesh(i)
                ksum = ksum + 1
                sect1 = Tu(ksum)
                ssect = CInt(Int(sect1))
                rsect = CInt((sect1 - ssect) * 100) / 100 + ssect
                chara = "  " & Str(j) & ",  " & Str(rsect)
                SwK.WriteLine(chara)
                If rsect < TempRange(1) Then
                    LTempRange(1) = i
                    KTempRange(1) = j
                    TempRange(1) = rsect
                    TTempRange(1) = TimeNew
                ElseIf rsect > TempRange(2) Then
                    LTempRange(2) = i
                    KTempRange(2) = j
                    TempRange(2) = rsect
                    TTempRange(2) = TimeNew
                End If

            Next
        Next

        '     境界条件の表記
        sect1 = TempSurf(2)
        ssect = CInt(Int(sect1))
        rsect = CInt((sect1 - ssect) * 100) / 100 + ssect
        chara = "＜境界番号、表面温度＞,   2,  " & Str(rsect)
        SwK.WriteLine(chara)
        '     最高・最低温度の記録
        If rsect < TempRange(1) Then
            LTempRange(1) = NL
            KTempRange(1) = -1
            TempRange(1) = rsect
            TTempRange(1) = TimeNew
        ElseIf rsect > TempRange(2) Then
            LTempRange(2) = NL
            KTempRange(2) = -1
            TempRange(2) = rsect
            TTempRange(2) = TimeNew
        End If

        '     層間温度を出力
        If NL > 1 Then
            SwK.WriteLine("＜層間温度＞")
            For i = 2 To NL
                sect1 = TempLB(i)
                ssect = CInt(Int(sect1))
                rsect = CInt((sect1 - ssect) * 100) / 100 + ssect
                chara = "  層" & Str(i - 1) & "・" & Str(i) & ",  " & Str(rsect)
                SwK.WriteLine(chara)
                If rsect < TempRange(1) Then
                    LTempRange(1) = i - 1
                    KTempRange(1) = -1
                    TempRange(1) = rsect
                    TTempRange(1) = TimeNew
                ElseIf rsect > TempRange(2) Then
                    LTempRange(2) = i - 1
                    KTempRange(2) = -1
                    TempRange(2) = rsect
                    TTempRange(2) = TimeNew
                End If
            Next
        End If
        SwK.WriteLine("-----------------------------------------------")

    End Sub
    '-------------------------------
    ' 結果ファイル書き込み
    '-------------------------------
    Private Sub ResFile4SU()

        Dim aa, bb As String

        SwK.WriteLine("＜最低・最高温度データ＞")
        bb = "注）メッシュ番号の記号　 L：層左端、 R：層右端"
        SwK.WriteLine(bb)
        ' CalcRes collects the same lines for the closing message box in the Load handler.
        CalcRes = "＜最低・最高温度データ＞" & ControlChars.CrLf & bb
        bb = "変数項目、  値、              層番号、メッシュ番号"
        SwK.WriteLine(bb)
        CalcRes = CalcRes + ControlChars.CrLf & bb
        For i = 1 To 2
            If i = 1 Then
                bb = "TempMin"
            ElseIf i = 2 Then
                bb = "TempMax"
            End If
            bb = bb & ",  "
            ' Space pads each field so that the value starts at column 12, the layer at column 32
            ' and the mesh at column 46.
            bb = bb & Space(12 - Len(bb)) & Str(TempRange(i)) & ",  "
            bb = bb & Space(32 - Len(bb)) & Str(LTempRange(i)) & ",  "
            ' Maps the edge markers -2 and -1 set by the result writers to L and R.
            If KTempRange(i) = -2 Then
                aa = " L"
            ElseIf KTempRange(i) = -1 Then
                aa = " R"
            Else
                aa = Str(KTempRange(i))
            End If
            bb = bb & Space(46 - Len(bb)) & aa
            SwK.WriteLine(bb)
            CalcRes = CalcRes + ControlChars.CrLf & bb
        Next

    End Sub
    '-------------------------------
    ' 結果ファイル書き込み
    '-------------------------------
    Private Sub ResFile4U()

        Dim aa, bb As String

        SwK.WriteLine("＜最低・最高温度データ＞")
        bb = "注）メッシュ番号の記号　 L：層左端、 R：層右端"
        SwK.WriteLine(bb)
        CalcRes = "＜最低・最高温度データ＞" & ControlChars.CrLf & bb
        bb = "変数項目、  値、              層番号、メッシュ番号、 時間"
        SwK.WriteLine(bb)
        CalcRes = CalcRes + ControlChars.CrLf & bb
        For i = 1 To 2
            If i = 1 Then
                bb = "TempMin"
            ElseIf i = 2 Then
                bb = "TempMax"
            End If
            bb = bb & ",  "
            bb = bb & Space(12 - Len(bb)) & Str(TempRange(i)) & ",  "
            bb = bb & Space(32 - Len(bb)) & Str(LTempRange(i)) & ",  "
            If KTempRange(i) = -2 Then
                aa = " L"
            ElseIf KTempRange(i) = -1 Then
                aa = " R"
            Else
                aa = Str(KTempRange(i))
            End If
            bb = bb & Space(46 - Len(bb)) & aa & ",  "
            ' Adds the time of the extreme in a fourth column starting at 54.
            bb = bb & Space(54 - Len(bb)) & Str(TTempRange(i))
            SwK.WriteLine(bb)
            CalcRes = CalcRes + ControlChars.CrLf & bb
        Next

    End Sub
    '--------------------------------------------------------------
    '  輻射の境界条件の表面温度の算出ラプソン法
    '---------------------------------------------------------------
    Private Sub RtempCalc(ByVal alp As Double, ByVal dx As Double, ByVal rlam As Double, ByVal tempe As Double, ByVal tempmesh As Double, ByRef temps As Double)

        Dim tpmtl, sftp As Double
        Dim lrepet, lch, kfnd As Integer
        Dim kp1, kp2 As Double
        Dim adjk, adjr, adjp, adjs, dsre, dif As Double
        Dim dif1, aatempmin, sf As Double
        Dim k1 As Integer


        ' Pattern search state: adjp is the step as a fraction of the current temps, grown by adjk
        ' = 3 on success and shrunk by adjr = 0.2 on failure. The step never falls below
        ' aatempmin, which is one tenth of the allowed change per step. k1 caps the search at 10
        ' passes.
        adjk = 3
        adjr = 0.2
        adjp = 0.1
        aatempmin = 0.1 * Th1DCom.DtempMax
        k1 = 10
        lrepet = 0
        ' tpmtl holds the best mismatch found so far, starting from the initial guess.
        RadFunc(alp, dx, rlam, sf, tempe, tempmesh, temps)
        tpmtl = sf
        Do
            lch = 0
            lrepet = lrepet + 1
            kp1 = temps
            dsre = kp1
            ' Example: temps = 300 with adjp = 0.1 gives a step of 30, so 270 and 330 are tried.
            dif = kp1 * adjp
            If Math.Abs(dif) < aatempmin Then
                dif = aatempmin
            End If
            ' lch stays 1 while the position moved or the step size changed since the previous
            ' pass. When neither changed, the loop ends after this pass.
            If lrepet = 1 Or dsre <> kp2 Or dif <> dif1 Then
                lch = 1
            End If
            kp2 = dsre
            dif1 = dif
            kfnd = 0
            ' Tries one step down and one step up, and keeps whichever lowers the mismatch most.
            For i1 = 1 To 2
                If i1 = 1 Then
                    temps = kp1 - dif
                Else
                    temps = kp1 + dif
                End If
                Call RadFunc(alp, dx, rlam, sftp, tempe, tempmesh, temps)
                If sftp < tpmtl Then
                    kfnd = 1
                    tpmtl = sftp
                    dsre = temps
                End If
            Next
            temps = dsre
            ' A better point widens the next step. Otherwise the step shrinks, unless shrinking
            ' would take it below aatempmin, in which case the old size is kept.
            If kfnd > 0 Then  '有効値が存在した
                adjp = adjk * adjp
            Else       '無効
                adjs = adjp
                adjp = adjr * adjs
                If Math.Abs(temps * adjp) < aatempmin Then
                    adjp = adjs
                End If
            End If
        Loop While lrepet < k1 And lch = 1
    End Sub
    Private Sub Bound1CalS()

        '       境界番号に境界条件を入力
        Dim Cond, Ft As Double
        Dim m As Integer

        ' Steady row 1 for the left surface, which uses the first division of layer 1's material.
        m = NumMat(1)
        '<<< 左側境界 >>>
        Cond = Atherm(m, 1) / Dx2L(1)

        ' Coefficient on node 2.
        Tk(1, 3) = Tk(1, 3) + Cond

        Select Case KindBoundL(1)
            '        0:No Boundary Data 
            '        1:Surface Heat Flux
            '        2:Surface Heat Transfer by Diffusion
            '        3:Convection by Cooling
            Case 0  'No Boundary Data 
                ' Case 0 gives Cond·(T2 - T1) = 0, so nothing crosses the surface.
                Tk(1, 2) = Tk(1, 2) - Cond
            Case 1  'Surface Heat Flux
                ' Case 1 uses the half-cell stencil Cond·(T2 - 3·T1 + 2·Ts) = 0, with
                ' BoundDataL(1,1) as the fixed surface value Ts. This is the same value TsurfCalcS
                ' reports for this case.
                Tk(1, 2) = Tk(1, 2) - 3 * Cond
                Ft = 2 * Cond * BoundDataL(1, 1) '表面熱流束を指定

                Tf(1) = Tf(1) - Ft
            Case 2  'Surface Heat Transfer by Diffusion
                ' Case 2 substitutes Ts = (h·Te + (2λ/dx)·T1) / (h + 2λ/dx), where h =
                ' BoundDataL(1,2) and Te = BoundDataL(1,1), into the case-1 stencil. That splits
                ' the result between the diagonal and the right side.
                Ft = 2 * Rlamda(m, 1) / DxL(1)
                Dim Abfat As Double = BoundDataL(1, 2) + Ft

                Tk(1, 2) = Tk(1, 2) - 3 * Cond + (2 * Cond * Ft) / Abfat
                Ft = (2 * Cond * BoundDataL(1, 2) * BoundDataL(1, 1)) / Abfat

                Tf(1) = Tf(1) - Ft
            Case 3  'Convection by Cooling
                ' Case 3 gives Cond·(T2 - T1) = BoundDataL(1,1)/(ρ·c·dx), which after multiplying
                ' by ρ·c·dx sets λ·(T2 - T1)/dx to the given value.
                Tk(1, 2) = Tk(1, 2) - Cond

                Ft = BoundDataL(1, 1) / (Rou(m) * Cspec(m, 1) * DxL(1))
                Tf(1) = Tf(1) + Ft

        End Select

    End Sub


    '--------------------------------------------------------------
    '   境界条件の計算
    '--------------------------------------------------------------
    Private Sub Bound2CalS()


        Dim Cond, Ft As Double
        Dim m As Integer

        '<<< 右側境界 >>>
        m = NumMat(NL)
        Cond = Atherm(m, 1) / Dx2L(NL)

        ' Mirror of Bound1CalS for the last node: the coupling goes to column 1 and the material
        ' is that of the last layer. Any kind other than 0 to 3 adds nothing.
        Tk(Nall, 1) = Tk(Nall, 1) + Cond
        Select Case KindBoundR(1)
            Case 0  'No Boundary Data 
                Tk(Nall, 2) = Tk(Nall, 2) - Cond
            Case 1  'Surface Heat Flux
                Tk(Nall, 2) = Tk(Nall, 2) - 3 * Cond

                Ft = 2 * Cond * BoundDataR(1, 1) '表面熱流束を指定
                Tf(Nall) = Tf(Nall) - Ft
            Case 2  'Surface Heat Transfer by Diffusion
                Ft = 2 * Rlamda(m, 1) / DxL(NL)
                Dim Abfat As Double = BoundDataR(1, 2) + Ft

                Tk(Nall, 2) = Tk(Nall, 2) - 3 * Cond + (2 * Cond * Ft) / Abfat
                Ft = (2 * Cond * BoundDataR(1, 2) * BoundDataR(1, 1)) / Abfat

                Tf(Nall) = Tf(Nall) - Ft

            Case 3  'Convection by Cooling
                Tk(Nall, 2) = Tk(Nall, 2) - Cond

                Ft = BoundDataR(1, 1) / (Rou(m) * Cspec(m, 1) * DxL(NL))
                Tf(Nall) = Tf(Nall) + Ft
            Case Else

        End Select

    End Sub


    '--------------------------------------------------------------
    '           endsub   -   boundary  calculation
    '--------------------------------------------------------------
    Private Sub BoundCalcS()
        '------------------------------------
        'INPUT
        '      INTEGER( NL    )
        '      INTEGER( NMesh )
        '      INTEGER( NMdiv )
        'OUTPUT
        '      real( TempLB )
        '      real( TempSurf )
        '------------------------------------


        Dim Klat, l, Tex As Integer
        Dim Trx, Rlax, Rla, Tr, Ts As Double
        Dim mat, m As Integer


        '<<< On the surface >>>

        For l = 1 To 2
            ' Surface temperatures come from the steady boundary formulas at each end, using the
            ' solved end-node temperatures.
            Call TsurfCalcS(l, Ts)
            TempSurf(l) = CSng(Ts)
        Next l

        '<<< Between Boundaries >>>
        If NL = 1 Then Exit Sub
        ' Each interface temperature is the average of the two adjacent nodes weighted by λ/dx of
        ' their layers. Example: λ/dx = 2 and 6 with nodes at 100 and 60 gives (200 + 360)/8 = 70.
        For Klat = 2 To NL
            Tex = KstartL(Klat)
            Trx = Tu(Tex - 1)
            l = Klat - 1
            mat = NumMat(l)

            '右側熱伝導率

            Rlax = Rlamda(mat, 1) / DxL(l)

            Tr = Tu(Tex)
            m = NumMat(Klat)

            '左側熱伝導率

            Rla = Rlamda(m, 1) / DxL(Klat)
            ' Both nodes sit half a mesh from the interface, so using λ/dx instead of 2λ/dx leaves
            ' the weights' ratio unchanged.
            TempLB(Klat) = (Rlax * Trx + Rla * Tr) / (Rlax + Rla)
        Next Klat


    End Sub

    '--------------------------------------------------------------
    '           endsub   -   boundary  calculation
    '--------------------------------------------------------------
    Private Sub BoundCalc(ByVal istep As Integer)
        '------------------------------------
        'INPUT
        '      INTEGER( NL    )
        '      INTEGER( NMesh )
        '      INTEGER( NMdiv )
        'OUTPUT
        '      real( TempLB )
        '      real( TempSurf )
        '------------------------------------


        Dim Klat, l, Tex As Integer
        Dim Trx, Rlax, Rla, Tr, Ts As Double
        Dim mat, kdiv, m As Integer


        '<<< On the surface >>>

        For l = 1 To 2
            ' Runs after every accepted time step. The values written here serve as the old-time
            ' surface and interface temperatures in the next assembly.
            Call TsurfCalc(l, istep, Ts)
            TempSurf(l) = CSng(Ts)
        Next l

        '<<< Between Boundaries >>>
        If NL = 1 Then Exit Sub
        For Klat = 2 To NL
            Tex = KstartL(Klat)
            Trx = Tu(Tex - 1)
            l = Klat - 1
            mat = NumMat(l)
            ' Each side's conductivity comes from the division that matches that node's own
            ' temperature.
            Call StateCalc(mat, kdiv, Trx)

            '右側熱伝導率

            Rlax = Rlamda(mat, kdiv) / DxL(l)

            Tr = Tu(Tex)
            m = NumMat(Klat)
            Call StateCalc(m, kdiv, Tr)

            '左側熱伝導率

            Rla = Rlamda(m, kdiv) / DxL(Klat)
            ' The same weighted average as in BoundCalcS, with temperature-dependent
            ' conductivities.
            TempLB(Klat) = (Rlax * Trx + Rla * Tr) / (Rlax + Rla)
        Next Klat

    End Sub
    '--------------------------------------------------------------
    '   境界条件の計算
    '--------------------------------------------------------------
    Private Sub Bound1Cal(ByVal istep As Integer)

        Dim Cond, Cond2, Capa, Ft, Fs, Ab1, Ts As Double
        Dim Ta, Tx As Double
        Dim m, kdiv, kdiv2 As Integer

        '<<< 左側境界 >>>
        Ta = Tu(1)
        m = NumMat(1)
        Call StateCalc(m, kdiv, Ta)
        Tx = TUx(1)
        Call StateCalc(m, kdiv2, Tx)
        ' Cond uses the current iterate's division for the implicit part, and Cond2 uses the
        ' start-of-step division for the explicit part.
        Cond = Atherm(m, kdiv) / (2 * Dx2L(1))
        Cond2 = Atherm(m, kdiv2) / (2 * Dx2L(1))  '熱伝導率は内部で計算する

        Capa = TUx(1) / Dtime
        ' Old-time half-cell second difference between node 2, node 1 and the surface temperature
        ' from the previous BoundCalc. The cases that have a surface value reuse it.
        Ft = Cond2 * (TUx(2) - 3 * TUx(1) + 2 * TempSurf(1))

        Tk(1, 3) = Tk(1, 3) + Cond

        Select Case KindBoundL(istep)
            Case 0  'No Boundary Data 

                ' Case 0 has no surface flux at either time level, so the old term is
                ' Cond2·(TUx(2) - TUx(1)) and not Ft.
                Tk(1, 2) = Tk(1, 2) - Cond - 1 / Dtime

                Tf(1) = Tf(1) - Capa - Cond2 * (TUx(2) - TUx(1))
            Case 1  'Surface Heat Flux
                Tk(1, 2) = Tk(1, 2) - 3 * Cond - 1 / Dtime

                Fs = 2 * Cond * BoundDataL(istep, 1) '表面熱流束を指定

                Tf(1) = Tf(1) - Capa - Ft - Fs
            Case 2  'Surface Heat Transfer by Diffusion
                Fs = 2 * Rlamda(m, kdiv) / DxL(1)
                Ab1 = BoundDataL(istep, 2) + Fs

                ' Same elimination of the surface temperature as in the steady case 2, with the
                ' time term added. Fs first holds 2λ/dx at the current division, then the
                ' right-side share.
                Tk(1, 2) = Tk(1, 2) - 3 * Cond - 1 / Dtime + (2 * Cond * Fs) / Ab1
                Fs = (2 * Cond * BoundDataL(istep, 2) * BoundDataL(istep, 1)) / Ab1

                Tf(1) = Tf(1) - Capa - Ft - Fs
            Case 3  'Convection by Cooling
                Tk(1, 2) = Tk(1, 2) - Cond - 1 / Dtime

                ' The prescribed value is divided by 2·ρ·c·dx to match the halved Cond. It adds to
                ' the right side alongside the old-time term Ft.
                Fs = BoundDataL(istep, 1) / (2 * Rou(m) * Cspec(m, kdiv) * DxL(1))
                Tf(1) = Tf(1) - Capa - Ft + Fs
            Case 4 ' 輻射による境界条件
                ' Radiation treats the surface as a fixed temperature. TsurfCalc finds that
                ' temperature from the current node value by search, and it enters exactly as in
                ' case 1.
                Tk(1, 2) = Tk(1, 2) - 3 * Cond - 1 / Dtime

                Call TsurfCalc(1, istep, Ts)

                Fs = 2 * Cond * Ts

                Tf(1) = Tf(1) - Capa - Ft - Fs
        End Select

    End Sub
    '--------------------------------------------------------------
    '   境界条件の計算
    '--------------------------------------------------------------
    Private Sub Bound2Cal(ByVal istep As Integer)


        Dim Cond, Cond2, Capa, Ft, Fs, Ab2, Ts As Double
        Dim Ta, Tx As Double
        Dim m, kdiv, kdiv2 As Integer

        '<<< 右側境界 >>>
        Ta = Tu(Nall)
        m = NumMat(NL)
        Call StateCalc(m, kdiv, Ta)
        Tx = TUx(Nall)
        Call StateCalc(m, kdiv2, Tx)
        Cond = Atherm(m, kdiv) / (2 * Dx2L(NL))
        Cond2 = Atherm(m, kdiv2) / (2 * Dx2L(NL))
        Capa = TUx(Nall) / Dtime
        ' Mirror of Bound1Cal for the last node, with node Nall-1 and the right surface taking the
        ' place of node 2 and the left surface.
        Ft = Cond2 * (TUx(Nall - 1) - 3 * TUx(Nall) + 2 * TempSurf(2))
        Tk(Nall, 1) = Tk(Nall, 1) + Cond


        Select Case KindBoundR(istep)
            Case 0  'No Boundary Data 
                Tk(Nall, 2) = Tk(Nall, 2) - Cond - 1 / Dtime

                Tf(Nall) = Tf(Nall) - Capa - Cond2 * (TUx(Nall - 1) - TUx(Nall))
            Case 1  'Surface Heat Flux
                Tk(Nall, 2) = Tk(Nall, 2) - 3 * Cond - 1 / Dtime
                Fs = 2 * Cond * BoundDataR(istep, 1) '表面熱流束を指定

                Tf(Nall) = Tf(Nall) - Capa - Ft - Fs
            Case 2
                Fs = 2 * Rlamda(m, kdiv) / DxL(NL)
                Ab2 = BoundDataR(istep, 2) + Fs
                Tk(Nall, 2) = Tk(Nall, 2) - 3 * Cond - 1 / Dtime + (2 * Cond * Fs) / Ab2
                Fs = (2 * Cond * BoundDataR(istep, 2) * BoundDataR(istep, 1)) / Ab2

                Tf(Nall) = Tf(Nall) - Capa - Ft - Fs
            Case 3  'Convection by Cooling 
                Tk(Nall, 2) = Tk(Nall, 2) - Cond - 1 / Dtime

                Fs = BoundDataR(istep, 1) / (2 * Rou(m) * Cspec(m, kdiv) * DxL(NL))
                Tf(Nall) = Tf(Nall) - Capa - Ft + Fs
            Case 4 ' 輻射による境界条件
                Tk(Nall, 2) = Tk(Nall, 2) - 3 * Cond - 1 / Dtime

                Call TsurfCalc(2, istep, Ts)
                Fs = 2 * Cond * Ts

                Tf(Nall) = Tf(Nall) - Capa - Ft - Fs
        End Select

    End Sub

    '--------------------------------------------------------------
    '   係数マトリクスの作成
    '--------------------------------------------------------------
    Private Sub DifMatrixS(ByVal mb As Integer)

        '------------------------------------
        'INPUT
        '      INTEGER( NL    )
        '      INTEGER( NMesh )
        '      INTEGER( NMdiv )
        '      INTEGER( NMatL )
        '      REAL(  TempMat )
        '      REAL(  Rlamda  )
        '      REAL(  Rou      )
        '      REAL(  Cspec    )
        '      INTEGER( KindBoundL )
        '      INTEGER( KindBoundR )
        'OUTPUT
        '      REAL( Tk( Nall, 3 ) )
        '      REAL( Tf( Nall )    )
        '------------------------------------

        Dim ja, Ksum, NM As Integer

        '<<< Initialize >>>
        For nj = 1 To Nall
            ' Clears the band and right side, because every coefficient routine adds into them.
            For j = 1 To mb
                Tk(nj, j) = 0
            Next j
            Tf(nj) = 0
        Next nj


        For i = 1 To NL
            Ksum = KstartL(i)
            NM = Mesh(i)

            '<<< Inside >>>
            For j = 1 To NM
                ja = Ksum + j - 1
                ' The first node of each layer takes the left-edge treatment and the last takes
                ' the right-edge treatment. A layer with one mesh is handled only by the j = 1
                ' branch.
                If j = 1 Then '左端のｍ番目
                    '<<< Left Side >>>
                    If i = 1 Then
                        Bound1CalS()
                    Else
                        '<<< 同じ層の左側も層、同じ層の左側も中間 >>>
                        BetLayer1S(i, ja)
                    End If
                ElseIf j = NM Then '右端のｍ番目
                    '<<< Right Side >>>
                    If i = NL Then
                        Bound2CalS()
                    Else
                        BetLayer2S(i, ja)
                    End If
                Else
                    '<<< Between Mesh >>>
                    MeshCalcS(i, ja)

                End If
            Next


        Next i


    End Sub
    '--------------------------------------------------------------
    '   係数マトリクスの作成
    '--------------------------------------------------------------
    Private Sub DifMatrix(ByVal istep As Integer, ByVal mb As Integer)

        '------------------------------------
        'INPUT
        '      INTEGER( NL    )
        '      INTEGER( NMesh )
        '      INTEGER( NMdiv )
        '      INTEGER( NMatL )
        '      REAL(  TempMat )
        '      REAL(  Rlamda  )
        '      REAL(  Rou      )
        '      REAL(  Cspec    )
        '      INTEGER( KindBoundL )
        '      INTEGER( KindBoundR )
        'OUTPUT
        '      REAL( Tk( Nall, 3 ) )
        '      REAL( Tf( Nall )    )
        '------------------------------------

        Dim ja, Ksum, NM As Integer

        '<<< Initialize >>>
        For nj = 1 To Nall
            ' Cleared at every call, because the Load handler rebuilds the matrix on every
            ' iteration of a time step.
            For j = 1 To mb
                Tk(nj, j) = 0
            Next j
            Tf(nj) = 0
        Next nj


        For i = 1 To NL
            Ksum = KstartL(i)
            NM = Mesh(i)

            '<<< Inside >>>
            For j = 1 To NM
                ja = Ksum + j - 1
                ' Node ja gets the outer boundary, the interface coupling or the interior stencil
                ' according to its place in its layer.
                If j = 1 Then
                    '<<< Left Side >>>
                    If i = 1 Then
                        Bound1Cal(istep)
                    Else

                        '<<< 同じ層の左側も層、同じ層の左側も中間 >>>

                        BetLayer1(i, ja)
                    End If
                ElseIf j = NM Then
                    '<<< Right Side >>>
                    If i = NL Then
                        Bound2Cal(istep)
                    Else
                        BetLayer2(i, ja)
                    End If
                Else
                    '<<< Between Mesh >>>
                    MeshCalc(i, ja)

                End If
            Next


        Next i


    End Sub


    '--------------------------------------------------------------
    '           温度変化の最大値の計算
    '--------------------------------------------------------------
    Private Sub DtempCalc(ByRef dtempx As Double)

        '------------------------------------
        'INPUT
        '      REAL( Tu  )
        '      REAL( TUx   )
        '      INTEGER(Nall)
        'OUTPUT
        '      REAL( dtempx )
        '------------------------------------
        Dim i As Integer
        Dim dtempxx As Double



        ' Largest change of any node between the start-of-step temperatures and the current ones.
        ' Zero for an empty mesh.
        dtempx = 0
        For i = 1 To Nall
            dtempxx = Math.Abs(Tu(i) - TUx(i))
            If (dtempxx > dtempx) Then dtempx = dtempxx
        Next i

    End Sub
    '-------------------------------
    ' 解法(落合法)
    ' Tk:INPUT + OUTPUT
    ' Tf:INPUT + OUTPUT
    '-------------------------------
    Private Sub Solver1(ByVal mh As Integer, ByVal nx As Integer)

        '------------------------------------
        'INPUT
        '      INTEGER( nall )
        ' OUTPUT
        '      REAL( Tf   )
        '      REAL( Tk   )
        '------------------------------------

        Dim aa, bb As String
        Dim k, l, kk, mhh As Integer
        Dim Piv As Double


        '<<< Lものガウス消去法 >>>


        For i = 1 To nx - 1

            ' mh is the column of the diagonal, so rows have mh-1 neighbours on each side. mhh
            ' trims that count near the last row.
            mhh = mh

            If i + mh - 1 > nx Then
                mhh = nx - i + 1
            End If

            'ピポット取得
            Piv = Tk(i, mh)

            ' A zero pivot stops the whole program after a message and after closing the result
            ' file.
            If Piv = 0 Then
                aa = "計算実行エラー"
                bb = "変数番号" & LTrim(Str(i)) & "で" & "ピボット変数が０になりました。"
                MsgBox(bb, vbOKOnly, aa)
                SwK.Close()
                End
            End If

            ' Divides row i by its diagonal, so only the upper entries and the right side change.
            ' The diagonal entry keeps its old value but is treated as 1 afterwards.
            For j = 2 To mhh
                k = mh + j - 1

                Tk(i, k) = Tk(i, k) / Piv

            Next j
            Tf(i) = Tf(i) / Piv

            ' Eliminates the entry below the diagonal in the rows beneath. With mh = 2 this is row
            ' i+1, where column 1 holds the multiplier, and it updates that row's diagonal and
            ' right side.
            For j = 2 To mhh

                l = j + i - 1

                k = mh - j + 1
                Piv = Tk(l, k)

                If Piv <> 0 Then
                    For jj = 2 To mhh
                        ' kk maps row i's upper column onto the matching column of row l. With mh
                        ' = 2 and j = jj = 2, the diagonal of row i+1 loses multiplier × Tk(i,3).
                        kk = jj - j + mh
                        k = mh + jj - 1
                        Tk(l, kk) = Tk(l, kk) - Piv * Tk(i, k)

                    Next jj
                    Tf(l) = Tf(l) - Piv * Tf(i)

                End If
            Next j


        Next i

    End Sub
    '-------------------------------
    ' 後退代入  OK
    ' Tf:INPUT + OUTPUT
    '-------------------------------
    Private Sub Solver2(ByVal mh As Integer, ByVal nx As Integer)

        '------------------------------------
        'INPUT
        '       tk  ,tf,   nall
        'OUTPUT
        '      REAL( Tf )
        '------------------------------------

        Dim mhh, nc, nb As Integer
        Dim Summing As Double

        'Calculation of the parameter Tf down to zero
        For i = nx - 1 To 1 Step -1
            ' Back substitution from the next-to-last row upward. It relies on the last row having
            ' been divided by its diagonal before the call.
            Summing = 0
            mhh = mh

            If i + mh - 1 > nx Then
                mhh = nx - i + 1
            End If

            ' With mh = 2 the sum is Tk(i,3) × Tf(i+1), the already solved next node.
            For j = 2 To mhh
                nc = i + j - 1
                nb = mh + j - 1

                Summing = Summing + Tk(i, nb) * Tf(nc)
            Next j

            ' Row i was normalised by Solver1, so subtracting the known part leaves the solution
            ' in Tf(i).
            Tf(i) = Tf(i) - Summing
                
        Next i


    End Sub

    '--------------------------------------------------------------
    '   Conv-2-Ctemp
    '--------------------------------------------------------------
    Private Sub ConvCheck(ByRef icc As Integer, ByRef dtemp As Single)


        '------------------------------------
        'INPUT
        '      REAL( Tf  )
        '      REAL( Tu   )
        '      INTEGER(Nall)
        'OUTPUT
        '      INTEGER( icc )
        '      REAL( dtemp )
        'Data
        '      REAL( atempmin )
        '------------------------------------

        Dim atempmin, dif As Single
        Dim i As Integer


        ' Converged means no node moved more than one tenth of the allowed change per step between
        ' two successive solves.
        atempmin = 0.1 * Th1DCom.DtempMax
        dtemp = 0

        ' Must run before Tf is copied into Tu, because Tu still holds the previous iterate here.
        For i = 1 To Nall
            dif = Math.Abs(Tf(i) - Tu(i))
            If dif > dtemp Then
                dtemp = dif
            End If
        Next i


        ' icc = 1 signals convergence to the Load handler's iteration loop.
        If dtemp > atempmin Then
            icc = 0
        Else
            icc = 1
        End If

    End Sub

    '--------------------------------------------------------------
    '  境界条件の表面温度の算出
    '--------------------------------------------------------------
    Private Sub TsurfCalcS(ByVal ib As Integer, ByRef temps As Double)
        Dim Kl, Mat, AlKind As Integer
        Dim TempMesh, Cal1, Cal2, Rla As Double
        ' ib = 1 selects the left end (first layer, first node) and ib = 2 the right end (last
        ' layer, last node). Only the first boundary step's data is read.
        If ib = 1 Then
            Kl = 1
            TempMesh = Tu(1)
            AlKind = KindBoundL(1)
        Else
            Kl = NL
            TempMesh = Tu(Nall)
            AlKind = KindBoundR(1)
        End If
        '<<< Boundary Condition >>>
        Select Case AlKind

            Case 0 'No Boundary Data
                temps = TempMesh

            ' A surface kind of 1 reports the given value directly as the surface temperature.
            Case 1 'Surface Heat Flux
                If ib = 1 Then
                    temps = BoundDataL(1, 1)
                Else
                    temps = BoundDataR(1, 1)

                End If

            Case 2 '熱伝達率
                Mat = NumMat(Kl)

                ' Conductance over the half mesh between node and surface. The result is the
                ' balance h·(Te - Ts) = (2λ/dx)·(Ts - Tnode), solved for Ts.
                Rla = 2 * Rlamda(Mat, 1) / DxL(Kl)

                If ib = 1 Then
                    Cal1 = BoundDataL(1, 2) * BoundDataL(1, 1) + Rla * TempMesh
                    Cal2 = BoundDataL(1, 2) + Rla
                Else
                    Cal1 = BoundDataR(1, 2) * BoundDataR(1, 1) + Rla * TempMesh
                    Cal2 = BoundDataR(1, 2) + Rla
                End If

                temps = Cal1 / Cal2

            Case 3 'Convection by Cooling
                Mat = NumMat(Kl)

                If ib = 1 Then
                    Rla = BoundDataL(1, 1)
                Else
                    Rla = BoundDataR(1, 1)
                End If
                ' Extrapolates half a mesh from the node with the gradient set by the given value.
                ' Example: Tnode = 50, value = 100, dx = 0.01, λ = 1 gives 50 - 0.5 = 49.5.
                temps = TempMesh - Rla * DxL(Kl) / (2 * Rlamda(Mat, 1))
            Case Else
        End Select


    End Sub
    '--------------------------------------------------------------
    '  境界条件の表面温度の算出
    '--------------------------------------------------------------
    Private Sub TsurfCalc(ByVal ib As Integer, ByVal istep As Integer, ByRef temps As Double)

        Dim Kl, Mat, kdiv, AlKind As Integer
        Dim Tempe, Alpa, TempMesh, Cal1, Cal2, Dxk, Rla, Rlat As Double
        ' Same formulas as TsurfCalcS, but the boundary data of step istep and the conductivity at
        ' the node temperature's division are used. The radiation case is added.
        If ib = 1 Then
            Kl = 1
            TempMesh = Tu(1)
            AlKind = KindBoundL(istep)
        Else
            Kl = NL
            TempMesh = Tu(Nall)
            AlKind = KindBoundR(istep)
        End If
        '<<< Boundary Condition >>>
        Select Case AlKind

            Case 0 'No Boundary Data
                temps = TempMesh

            Case 1 'Surface Heat Flux
                If ib = 1 Then
                    temps = BoundDataL(istep, 1)
                Else
                    temps = BoundDataR(istep, 1)

                End If

            Case 2 '熱伝達率
                Mat = NumMat(Kl)
                ' The division comes from the end node's current temperature.
                Call StateCalc(Mat, kdiv, TempMesh)
                Rla = 2 * Rlamda(Mat, kdiv) / DxL(Kl)

                If ib = 1 Then
                    Cal1 = BoundDataL(istep, 2) * BoundDataL(istep, 1) + Rla * TempMesh
                    Cal2 = BoundDataL(istep, 2) + Rla
                Else
                    Cal1 = BoundDataR(istep, 2) * BoundDataR(istep, 1) + Rla * TempMesh
                    Cal2 = BoundDataR(istep, 2) + Rla
                End If

                temps = Cal1 / Cal2

            Case 3 'Convection by Cooling
                Mat = NumMat(Kl)
                Call StateCalc(Mat, kdiv, TempMesh)

                If ib = 1 Then
                    Rla = BoundDataL(istep, 1)
                Else
                    Rla = BoundDataR(istep, 1)
                End If
                temps = TempMesh - Rla * DxL(Kl) / (2 * Rlamda(Mat, kdiv))
            Case 4 ' 輻射による境界条件
                Mat = NumMat(Kl)
                Call StateCalc(Mat, kdiv, TempMesh)

                If ib = 1 Then
                    Alpa = BoundDataL(istep, 2)
                    Tempe = BoundDataL(istep, 1)
                Else
                    Alpa = BoundDataR(istep, 2)
                    Tempe = BoundDataR(istep, 1)

                End If
                Rlat = Rlamda(Mat, kdiv)
                Dxk = DxL(Kl)
                ' The previous surface temperature is the starting guess. InitialSet1 seeds it
                ' before the first call.
                temps = TempSurf(ib)
                Call RtempCalc(Alpa, Dxk, Rlat, Tempe, TempMesh, temps)
            Case Else
        End Select


    End Sub
    ''' <summary>
    ''' Returns in kdiv the first division whose upper temperature TempMat is at or above tempmesh,
    ''' or the last division when none is. Example: limits 100, 200, 300 give 2 for 150 and 3 for
    ''' 350. When NMdiv(kmat) is 0, kdiv keeps the caller's value.
    ''' </summary>
    Private Sub StateCalc(ByVal kmat As Integer, ByRef kdiv As Integer, ByVal tempmesh As Double)

        '----------------------------------------
        ' NM , TempM
        ' NM:INPUT
        ' TempM:INPUT
        '----------------------------------------

        For i = 1 To NMdiv(kmat)
            kdiv = i
            If tempmesh <= TempMat(kmat, i) Then
                Exit For
            End If
        Next i

    End Sub


    '-------------------------------
    ' ローカルルーチン時刻を表記法に
    ' tima:char, OUTPUT
    ' rsec:real, INPUT
    '-------------------------------

    Private Sub TimConv(ByRef tima As String, ByVal rsec As Single)

        Dim ih, im, is0 As Single

        ' Splits seconds into hours and minutes. The seconds are then raised by 1 and rounded by
        ' CInt. Example: 3725.4 gives 1 h, 2 min and CInt(6.4) = 6 s.
        ih = Int(rsec / 3600)

        rsec = rsec - ih * 3600

        im = Int(rsec / 60)
        ' The shown seconds can reach 60. For example, 59.6 becomes 61 - 0 → CInt(60.6) = 61.
        rsec = CInt(rsec + 1 - im * 60)

        is0 = rsec

        tima = Str(ih) & "h" & Str(im) & "min" & Str(is0) & "s"

    End Sub

    '-------------------------------
    ' 二つの時刻の経過秒数
    '-------------------------------
    Private Function TimeLap(ByVal date1 As DateTime, ByVal date2 As DateTime) As Single
        Dim lap, sec1, sec2 As Single

        sec2 = 0
        ' Seconds between two times of day, adding one day when the dates differ. Example:
        ' 23:59:50.000 to 00:00:10.500 on the next date gives 86410.5 - 86390 = 20.5.
        If DateTime.Compare(date1.Date, date2.Date) <> 0 Then
            sec2 = 86400
        End If
        sec1 = 3600 * date1.Hour + 60 * date1.Minute + date1.Second
        sec1 = sec1 + 0.001 * date1.Millisecond
        sec2 = sec2 + 3600 * date2.Hour + 60 * date2.Minute + date2.Second
        sec2 = sec2 + 0.001 * date2.Millisecond
        lap = sec2 - sec1
        Return lap
    End Function

    '-------------------------------------
    '---------------------------------------
    Private Sub BetLayer1(ByVal i As Integer, ByVal kb As Integer)
        Dim Ta, Tx As Double
        Dim im, kdiv, kdiv2, kdivz, iz, imz As Integer
        Dim Cond, CondX, Capa, Cond2, Cond3, Ft2 As Double
        Dim Amtap As Double
        '-----------------------------------
        Ta = Tu(kb)
        im = NumMat(i)
        Call StateCalc(im, kdiv, Ta)
        Tx = TUx(kb)
        Call StateCalc(im, kdiv2, Tx)


        '<<< 差分式の係数計算 >>>

        Cond = Atherm(im, kdiv) / (2 * Dx2L(i))
        CondX = Atherm(im, kdiv2) / (2 * Dx2L(i))
        Capa = TUx(kb) / Dtime
        ' The last node of the previous layer sets that layer's division for the interface
        ' conductance.
        Amtap = Tu(kb - 1)
        iz = i - 1
        imz = NumMat(iz)
        Call StateCalc(imz, kdivz, Amtap)

        '層の界面の熱伝導率
        Cond2 = Rlamda(imz, kdivz) / DxL(iz)

        '層の界面の熱伝導率
        Cond3 = Rlamda(im, kdiv) / DxL(i)

        ' The interface temperature (Cond2·T(kb-1) + Cond3·T(kb)) / (Cond2 + Cond3) is substituted
        ' into the half-cell stencil Cond·(T(kb+1) - 3·T(kb) + 2·T_interface). This couples the
        ' node directly to the previous layer's last node.
        Tk(kb, 1) = Tk(kb, 1) + 2 * Cond * Cond2 / (Cond2 + Cond3)
        Tk(kb, 2) = Tk(kb, 2) - 3 * Cond - 1 / Dtime + 2 * Cond * Cond3 / (Cond2 + Cond3)
        Tk(kb, 3) = Tk(kb, 3) + Cond

        ' The old-time part uses the interface temperature stored by the last BoundCalc, not the
        ' eliminated form.
        Ft2 = CondX * (TUx(kb + 1) - 3 * TUx(kb) + 2 * TempLB(i))
        Tf(kb) = Tf(kb) - Capa - Ft2

    End Sub
    ''' <summary>
    ''' Steady form of BetLayer1, using first divisions, the full diffusivity over dx² and no
    ''' right-side term.
    ''' </summary>
    Private Sub BetLayer1S(ByVal i As Integer, ByVal kb As Integer)
        Dim iz As Integer
        Dim Cond, Cond2, Cond3 As Double
        Dim imz As Integer
        Dim im As Integer
        '-----------------------------------

        im = NumMat(i)


        '<<< 差分式の係数計算 >>>

        Cond = Atherm(im, 1) / Dx2L(i)

        iz = i - 1
        imz = NumMat(iz)

        '層の界面の熱伝導率
        Cond2 = Rlamda(imz, 1) / DxL(iz)

        '層の界面の熱伝導率
        Cond3 = Rlamda(im, 1) / DxL(i)

        Tk(kb, 1) = Tk(kb, 1) + 2 * Cond * Cond2 / (Cond2 + Cond3)
        Tk(kb, 2) = Tk(kb, 2) - 3 * Cond + 2 * Cond * Cond3 / (Cond2 + Cond3)
        Tk(kb, 3) = Tk(kb, 3) + Cond
    End Sub
    ''' <summary>
    ''' Mirror of BetLayer1 for the last node of a layer below the last. The interface elimination
    ''' couples it to the next layer's first node through column 3.
    ''' </summary>
    Private Sub BetLayer2(ByVal i As Integer, ByVal kb As Integer)
        Dim Ta, Tx As Double
        Dim im, kdiv, kdivz, iz, imz As Integer
        Dim Cond, CondX, Capa, Cond2, Cond3, Ft2 As Double
        Dim Amtap As Double
        Dim kdiv2 As Integer

        Ta = Tu(kb)
        im = NumMat(i)
        Call StateCalc(im, kdiv, Ta)
        Tx = TUx(kb)
        Call StateCalc(im, kdiv2, Tx)


        '<<< 差分式の係数計算 >>>

        Cond = Atherm(im, kdiv) / (2 * Dx2L(i))
        CondX = Atherm(im, kdiv2) / (2 * Dx2L(i))
        Capa = TUx(kb) / Dtime


        Amtap = Tu(kb + 1)
        iz = i + 1
        imz = NumMat(iz)
        Call StateCalc(imz, kdivz, Amtap)

        '層の界面の熱伝導率
        Cond2 = Rlamda(imz, kdivz) / DxL(iz)

        '層の界面の熱伝導率
        Cond3 = Rlamda(im, kdiv) / DxL(i)

        Tk(kb, 3) = Tk(kb, 3) + 2 * Cond * Cond2 / (Cond2 + Cond3)
        Tk(kb, 2) = Tk(kb, 2) - 3 * Cond - 1 / Dtime + 2 * Cond * Cond3 / (Cond2 + Cond3)
        Tk(kb, 1) = Tk(kb, 1) + Cond

        '<<< Constract Ft >>>

        Ft2 = CondX * (TUx(kb - 1) - 3 * TUx(kb) + 2 * TempLB(iz))
        ' The old-time part reads TempLB of the following layer, the interface on this node's
        ' right.
        Tf(kb) = Tf(kb) - Capa - Ft2

    End Sub
    ''' <summary>
    ''' Steady form of BetLayer2, using first divisions and no time terms.
    ''' </summary>
    Private Sub BetLayer2S(ByVal i As Integer, ByVal kb As Integer)
        Dim im, iz As Integer
        Dim Cond, Cond2, Cond3 As Double
        Dim imz As Integer


        '<<< 差分式の係数計算 >>>
        im = NumMat(i)

        Cond = Atherm(im, 1) / Dx2L(i)

        iz = i + 1
        imz = NumMat(iz)

        '層の界面の熱伝導率
        Cond2 = Rlamda(imz, 1) / DxL(iz)

        '層の界面の熱伝導率
        Cond3 = Rlamda(im, 1) / DxL(i)

        Tk(kb, 3) = Tk(kb, 3) + 2 * Cond * Cond2 / (Cond2 + Cond3)
        Tk(kb, 2) = Tk(kb, 2) - 3 * Cond + 2 * Cond * Cond3 / (Cond2 + Cond3)
        Tk(kb, 1) = Tk(kb, 1) + Cond

    End Sub

    ' メインフォームロード
    Private Sub Th1DCal3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim CurrentTime As DateTime
        Dim CurrentTime9, CurrentTime2 As DateTime
        Dim eg6, eg8, eg15, diftima, DtempX As Double
        Dim aa, tim As String
        Dim jctime, istep, inext, n, k2, itr As Integer
        Dim ltimecal, nstepst, i, icycle, icc, iend, iadj, istx As Integer
        Dim timeold1, timeold2, rsect, lht As Double
        Dim rmesh, rmeshx, Fws, jt, dtemp As Single
        Dim timeold, timep, timen As Double
        Dim g As Graphics = PictureBox2.CreateGraphics
        Dim f1 As Font = New Font("ＭＳ ゴシック", 9)

        tim = ""
        ' Shows the form before the long calculation, so the labels and picture boxes can be drawn
        ' on it.
        Me.Show()
        Call TimCal(0, tim)
        Label1.Text = "計算実施中！"
        Label2.Text = "しばらくお待ちください。"
        Label3.Text = ""
        Me.Refresh()

        ' Progress starts at 0 of 100.
        Fw1 = 0.0
        Fw2 = 100.0

        ' Opens the result file and writes its header; every later write depends on SwK being
        ' open.
        Call ResFile1U()
        '***************************************
        '             ファイル作成             
        '***************************************
        aa = "初期設定処理  "
        Call TimCal(1, tim)
        aa = aa & tim
        g.Clear(Color.White)
        g.DrawString(aa, f1, Brushes.Black, 1, 1)

        '初期設定
        Call InitialSet1()
        ' n is the number of band columns cleared in Tk, and k2 is the diagonal column passed to
        ' the solvers as mh.
        n = 3
        k2 = 2
        ' Tk has to be sized after InitialSet1, which sets Nall.
        ReDim Tk(Nall, n)

        ' 各メッシュの温度を逆行列を用いて計算
        If Mstat = 0 Then '定常計算の場合

            '<<< 係数の作成 >>>
            Call DifMatrixS(n)


            Call Solver1(k2, Nall)
            ' Solver1 stops at row Nall-1 and leaves the last row undivided, so its diagonal is
            ' divided out here before back substitution.
            Tf(Nall) = Tf(Nall) / Tk(Nall, k2)

            '<<< 後退代入 >>>

            Call Solver2(k2, Nall)


            ' The solution becomes the current temperatures, converted to Single.
            For i = 1 To Nall
                Tu(i) = CSng(Tf(i))
            Next i
            '                       境界での温度を計算
            Call BoundCalcS()

            ' 結果の出力
            Call ResFile3SU()
            Call ResFile4SU()
            ' 各メッシュの温度を逆行列を用いて計算
        Else

            ' (1) 実行ステップ
            ' ステップごとの繰り返しを行い、ステップごとに出力を行う。
            '
            ' (2) サイクル繰り返し開始
            ' ステップ内で、サイクルの繰り返しを行い、
            ' サイクル毎に出力を行う。

            If Nstep = 1 Then  '従来の出力(タイムステップ１ののとき)

                ' A single boundary step adds Fws per output. Example: Ntime = 20 gives 5 per
                ' output.
                Fws = (Fw2 - Fw1) / Ntime
                jt = Ntime
            Else '複数のタイムステップに対する出力

                ' Several steps: jt is the total simulated time (Ncycle × sum of TimeStep), and
                ' Fws is progress per unit of that time. Example: TimeStep = 10, 20 and Ncycle = 3
                ' give jt = 90 and Fws ≈ 1.11.
                rsect = 0
                For i = 1 To Nstep
                    rsect = rsect + TimeStep(i)
                Next i

                jt = CSng(Ncycle * rsect)
                Fws = (Fw2 - Fw1) / jt
            End If

            ltimecal = 0
            TimeNew = 0
            '       計算の領域の出力
            icycle = 0
            istep = 0
            ' Writes the initial state as the time-0 block. Because TimeNew is 0, this also resets
            ' the min/max tracking.
            Call ResFile3U(ltimecal, icycle, istep)
            CurrentTime = Now
            timeold1 = 0.0
            CurrentTime2 = CurrentTime
            timeold2 = 0.0

            '
            '              計算の実行
            '
            ltimecal = 1   '何番目の出力結果か（1）
            icycle = 1
            ' lht is the candidate length for the next step. It grows when steps are easy and is
            ' capped by timep.
            Dtime = DtimeInit   '実際に使われる時間ステップ
            lht = Dtime

            ' timep is the output interval for a single boundary step, or the length of the
            ' current boundary step. nstepst is the next cycle whose results are written.
            If Nstep = 1 Then
                timep = TimeMax / Ntime
            Else
                timep = TimeStep(1)
                nstepst = Idcycle
                timeold = 0
                CurrentTime9 = CurrentTime
            End If

            ' TimeNew is the time at the end of the step being solved, and timen the next time
            ' that must be hit exactly.
            TimeNew = Dtime   '計算時間
            timen = timep
            inext = 0
            istep = 1
            '                      ===== 時間ステップ繰り返し= 開始 ======

            aa = "各時間ステップ計算中   "
            Call TimCal(1, tim)
            aa = aa & tim
            g.Clear(Color.White)
            g.DrawString(aa, f1, Brushes.Black, 1, 1)

            ' At most 20 halvings of one step, and at most 10 solves per try.
            istx = 20

            jctime = 10
            iend = 0


            ' Each pass of this loop advances one time step.
            Do
                iadj = 0
                Do
                    ' Each solve rebuilds the matrix from the latest Tu (new-side properties) and
                    ' TUx (old side). From the second solve on, the result is compared with the
                    ' previous one.
                    For itr = 1 To jctime
                        Call DifMatrix(istep, n)
                        Call Solver1(k2, Nall)
                        Tf(Nall) = Tf(Nall) / Tk(Nall, k2)
                        Call Solver2(k2, Nall)
                        If itr > 1 Then
                            Call ConvCheck(icc, dtemp)
                        End If


                        ' Copying after ConvCheck keeps the comparison between consecutive solves.
                        For i = 1 To Nall
                            Tu(i) = CSng(Tf(i))
                        Next i

                        If itr > 1 Then
                            If icc > 0 Then Exit For
                        End If
                    Next itr
                    '                                              
                    '                  温度変化の制御              
                    '                                              
                    Call DtempCalc(DtempX)

                    '                  データの処理                
                    '
                    If icc > 0 And DtempX < DtempMax Then Exit Do
                    ' After 20 halvings the step is accepted as it stands.
                    If iadj = istx Then Exit Do
                    iadj = iadj + 1
                    ' Halves the step and moves TimeNew back accordingly. Example: a step from 6
                    ' with Dtime = 4 has TimeNew = 10, which becomes Dtime = 2 and TimeNew = 8.
                    Dtime = 0.5 * Dtime
                    TimeNew = TimeNew - Dtime
                    lht = Dtime
                    '
                    For i = 1 To Nall
                        ' The retry restarts from the start-of-step temperatures.
                        Tu(i) = CSng(TUx(i))
                    Next i
                Loop
                '
                Call BoundCalc(istep)
                ' BoundCalc has refreshed the surface and interface values for the accepted step.
                ' The wall-clock marks now shift one place, pairing each timestamp with a
                ' simulated time for the remaining-time estimate.
                If Nstep = 1 Then
                    CurrentTime9 = CurrentTime
                    timeold = timeold1
                End If
                CurrentTime = CurrentTime2
                timeold1 = timeold2
                CurrentTime2 = Now
                timeold2 = TimeNew
                ' The tolerance absorbs round-off from accumulating Single steps. Once the target
                ' is reached, TimeNew is snapped to it.
                If TimeNew > 0.9999 * timen Then  ' 指定した時間が来ていれば
                    TimeNew = timen
                    If Nstep = 1 Then
                        icc = 1
                    Else
                        ' With several boundary steps, only cycles equal to nstepst are written.
                        ' After the last step of such a cycle, nstepst moves on by Idcycle, capped
                        ' at Ncycle.
                        If icycle = nstepst Then
                            icc = 1
                            If istep = Nstep Then
                                nstepst = nstepst + Idcycle
                                If nstepst > Ncycle Then nstepst = Ncycle
                            End If
                        Else
                            icc = 0
                        End If
                    End If

                    If icc > 0 Then
                        '                 結果のファイル記録
                        Call ResFile3U(ltimecal, icycle, istep)
                    End If
                    '
                    If Nstep = 1 Then
                        ' rmesh is the progress position for ReqTime: the output count for a
                        ' single step, or the reached target time otherwise. rmeshx is the
                        ' simulated time since the previous target.
                        rmesh = ltimecal
                    Else
                        rmeshx = CSng(timen - rmesh)
                        rmesh = CSng(timen)
                    End If
                    ' eg15 is the simulated span and diftima the wall seconds spent on it, which
                    ' ReqTime turns into a rate.
                    If Nstep = 1 Then
                        eg15 = timeold1 - timeold
                        If eg15 >= Dtime Then
                            diftima = TimeLap(CurrentTime9, CurrentTime)
                        Else
                            eg15 = Dtime
                            diftima = TimeLap(CurrentTime, CurrentTime2)
                        End If
                    Else
                        eg15 = timeold2 - timeold
                        diftima = TimeLap(CurrentTime9, CurrentTime2)
                    End If


                    Call ReqTime(rmesh, jt, eg15, diftima)
                    '
                    ' 経過処理
                    '
                    If Nstep = 1 Then
                        Fw1 = Fw1 + Fws

                    Else


                        Fw1 = Fw1 + rmeshx * Fws

                    End If
                    ' Fw1 over Fw2 as a percentage.
                    ProgressBar1.Value = 100 * Fw1 / Fw2
                    '
                    ' 次の時間ステップ計算へ
                    '
                    If Nstep = 1 Then
                        ' Next output time for a single boundary step, spread evenly: TimeMax ×
                        ' count / Ntime.
                        ltimecal = ltimecal + 1
                        timen = TimeMax * ltimecal / Ntime
                    Else
                        ' Moves to the next boundary step, wrapping to step 1 of the next cycle.
                        ' inext marks that the step length must restart.
                        If istep < Nstep Then
                            istep = istep + 1
                        Else
                            icycle = icycle + 1
                            istep = 1
                        End If
                        timen = timen + TimeStep(istep)
                        inext = 1
                    End If
                End If

                ' The run ends after the last output, or after the last cycle.
                If Nstep = 1 Then
                    If ltimecal > Ntime Then
                        iend = 1 '次のループに以降する
                    End If
                Else
                    If icycle > Ncycle Then
                        iend = 1 '次のループに以降する
                    End If
                End If


                '次の時間ステップの計算準備 
                If iend = 0 Then
                    ' Doubles the candidate step when the last step used it in full and the change
                    ' stayed below half the allowed value. The result is capped at timep.
                    If lht < timep Then
                        Call DtempCalc(eg6)
                        If lht = Dtime Then
                            If eg6 = 0 Or eg6 < 0.5 * DtempMax Then
                                lht = 2.0 * Dtime
                            End If
                            If lht > 0.999 * timep Then
                                lht = timep
                            End If
                        End If
                    End If
                    '
                    For i = 1 To Nall
                        ' The accepted temperatures become the start of the next step.
                        TUx(i) = Tu(i)
                    Next i
                    ' Takes the rest of the way to timen when it is within 1.001 of the candidate,
                    ' so no tiny leftover step remains. Example: timen = 100, TimeNew = 95 and lht
                    ' = 5 give Dtime = 5.
                    eg8 = timen - TimeNew   'timenは計算終了時間
                    If inext = 0 Then
                        If eg8 < 1.001 * lht Then
                            Dtime = eg8
                        Else
                            Dtime = lht
                        End If

                    Else
                        ' A new boundary step resets the timers and restarts from the initial step
                        ' length and the new step's timep.
                        CurrentTime = Now
                        timeold1 = TimeNew
                        CurrentTime2 = CurrentTime
                        timeold2 = 0
                        timeold = timeold1
                        CurrentTime9 = CurrentTime
                        Dtime = DtimeInit
                        lht = Dtime
                        timep = TimeStep(istep)
                    End If
                    ' TimeNew is moved to the end of the next step before that step is solved.
                    TimeNew = TimeNew + CSng(Dtime) ' 計算時間を一歩進める
                    'isternal.for からコピー
                End If
                '                      ===== 時間ステップ繰り返し= END ====
                If NMdivMax > 1 Or inext > 0 Then
                    ' After this block, inext is 0 whatever its earlier value.
                    inext = 0
                End If
                aa = "ﾙｰﾌﾟ終了   "
                Call TimCal(1, tim)
                aa = aa & tim
                g.Clear(Color.White)
                g.DrawString(aa, f1, Brushes.Black, 1, 1)
                ' Lets the form repaint and handle input between steps.
                Application.DoEvents()
                If iend = 1 Then Exit Do
            Loop

            '                                 結果のファイル記録                  

            Call ResFile4U()
        End If

        '                                    結果のファイル記録
        ' 進捗率を書き込む
        ProgressBar1.Value = 100
        Call TimCal(1, tim)
        aa = "END   " & tim
        SwK.WriteLine(aa)
        ' Closes the result file opened by ResFile1U.
        SwK.Close()
        Label1.Text = "計算終了！"
        Label2.Text = "計算結果をファイルへ出力しました。"
        Label3.Text = aa

        aa = "計算が終了しました。"

        Me.BringToFront()
        aa = aa & ControlChars.CrLf & CalcRes
        ' Shows the min/max summary collected in CalcRes by ResFile4U or ResFile4SU.
        MsgBox(aa, vbOKOnly, "計算確認")

        g.Clear(Color.White)
        g.Dispose()
        f1.Dispose()


        ' Closes the form once the message box has been acknowledged.
        Me.Close()

    End Sub
End Class

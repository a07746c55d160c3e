' Holds the program's shared state as public module fields and the routines that load, save and
' use it. DfileInputU reads a comma-separated data file by position: counts first, then arrays
' resized from those counts and filled section by section. DfileOutU writes the same layout in the
' same order, so a saved file reloads. Small files under DirOpen keep the options, the last data
' file and project name, and a six-entry recent-file list. The rest are helpers for polygon
' filling, paged printing from ArrText, rounding, elapsed time and coordinate scaling; most arrays
' are used from index 1.
Option Explicit On
Option Strict On
Imports System.IO
Module Th1DCom
    Public ArrText As New ArrayList
    Public CalcRes, Cr, DirOpen, Fgraph, Fm, Fy, Title As String
    Public Timst As Date
    Public Idcycle, InitData, InOut, Kcolorfill, Kcycle, KdataBackup, KdataChange, KfileOK,
           Kindex, KindPost, KL1, KL2, KnewUFileA, KnumDisp, KnumMax, KnumSb, KnumSize, Kscreen,
           Kstep, Ktime, MeshMax, Mstat, Nall, Ncycle, NPgraph, NL, Nline, Nmat, NMdivMax, Nstep, Ntemp,
           Ntime As Integer
    Public Cfix, DtempMax, Dtime, DtimeInit, TempMin, TempMax, TimeMax, TimeNew, WidthL, Xlower, Xupper,
           XYscale, Ylower, Yupper As Single
    ''' <summary>
    ''' PaintExe reads Xdraw and Ydraw from index 1 up to its point count, so these four-slot arrays
    ''' allow at most four corners and index 0 is unused.
    ''' </summary>
    Public TempSurf(2), Xdraw(4), Ydraw(4) As Single
    Public KPgraph(20, 2) As Integer
    ''' <summary>
    ''' These arrays are resized only by the ReDim calls in DfileInputU, and the loaders fill them
    ''' from index 1.
    ''' </summary>
    Public KindBoundL(), KindBoundR(), KstartL(), Mesh(), NMdiv(), NumMat() As Integer
    Public BoundDataL(,), BoundDataR(,), Cspec(,), Rlamda(,), _
           Rlength(), Rou(), TempInit(,), TempLB(), TempMat(,), TimeStep(), Tu() As Single
    Public UFileA(6) As String
    Public Xmouse(), Ymouse() As Single
    ''' <summary>
    ''' ix stays 0 when nothing has changed. Otherwise it is the MsgBox result, and Yes means
    ''' the changes are discarded and the change flag is cleared.
    ''' </summary>
    Public Sub DataStoreCheck(ByRef ix As Integer)
        ix = 0
        If KdataChange > 0 Then
            Dim xx As String = Fm + "ファイルが変更されていますが、保存なしでよいですか？"
            ix = CInt(MsgBox(xx, MsgBoxStyle.YesNo, "データ変更の警告"))
            If ix = MsgBoxResult.Yes Then KdataChange = 0
        End If
    End Sub
    Public Sub DfileInputU(ByVal fxx As String)
        Dim i1, i2 As Integer
        Dim ArrWord() As String
        ' The Using block disposes the reader on every exit, including the early Exit Sub and any
        ' exception from CInt or CSng on a malformed line; such exceptions propagate to the
        ' caller.
        Using sR As New IO.StreamReader(fxx)
        'プログラム名，タイトル読込
        ArrWord = sR.ReadLine.Split(CChar(","))
        ' The header is checked before any field is assigned, so a rejected file leaves the
        ' current data untouched.
        If ArrWord(0) <> "プログラム名" Then
            MsgBox("本ソフトのUTF-8データファイルとは違います！", , "データエラー")
            sR.Close()
            Exit Sub
        End If
        If ArrWord(1) <> "Therm1D" Then
            MsgBox("データファイルが違います！", , "データエラー")
            sR.Close()
            Exit Sub
        End If
        Title = sR.ReadLine 'タイトル
        '
        ArrWord = sR.ReadLine.Split(CChar(",")) ' 層の数 =NL
        ' Each count line is "label,value" and only field 1 is read. ReDim discards earlier
        ' contents and sizes each array N+1, so valid indexes run 1 to N.
        NL = CInt(ArrWord(1))
        ReDim Mesh(NL), NumMat(NL), Rlength(NL)
        '
        ArrWord = sR.ReadLine.Split(CChar(",")) ' 材料データ数=Nmat
        Nmat = CInt(ArrWord(1))
        ReDim NMdiv(Nmat), Rou(Nmat)
        ' 
        ArrWord = sR.ReadLine.Split(CChar(",")) ' 境界条件のステップ数=Nstep
        Nstep = CInt(ArrWord(1))
        ReDim TimeStep(Nstep), KindBoundL(Nstep), BoundDataL(Nstep, 2), KindBoundR(Nstep), BoundDataR(Nstep, 2)
        '
        ArrWord = sR.ReadLine.Split(CChar(",")) ' 伝熱体の幅（作画用）=WidthL
        WidthL = CSng(ArrWord(1))
        '
        ArrWord = sR.ReadLine.Split(CChar(",")) ' 初期値データの有無=InitData
        InitData = CInt(ArrWord(1))
        ' 各層の形状データ（層番号、材料番号、長さ、分割メッシュ数）
        sR.ReadLine()
        For i1 = 1 To NL
            ArrWord = sR.ReadLine.Split(CChar(","))
            NumMat(i1) = CInt(ArrWord(1))
            Rlength(i1) = CSng(ArrWord(2))
            Mesh(i1) = CInt(ArrWord(3))
        Next
        ' 各材料の物性区分数（材料番号、区分数)
        sR.ReadLine()
        ' The largest division count sizes the shared 2-D property arrays. For example, NMdiv
        ' values 2 and 5 give Cspec(Nmat, 5), and rows beyond a material's own count stay 0.
        NMdivMax = 0
        For i1 = 1 To Nmat
            ArrWord = sR.ReadLine.Split(CChar(","))
            NMdiv(i1) = CInt(ArrWord(1))
            If NMdiv(i1) > NMdivMax Then NMdivMax = NMdiv(i1)
        Next
        ReDim Cspec(Nmat, NMdivMax), Rlamda(Nmat, NMdivMax), TempMat(Nmat, NMdivMax)
        '各材料の物性データ
        sR.ReadLine()
        For i1 = 1 To Nmat
            ' Each material block is a number line, a density line and a header, followed by NMdiv
            ' rows of division number, specific heat, conductivity and upper temperature.
            sR.ReadLine() ' 材料番号
            ArrWord = sR.ReadLine.Split(CChar(",")) ' 密度
            Rou(i1) = CSng(ArrWord(1))
            sR.ReadLine() '区分番号、比熱、熱伝導率等
            For i2 = 1 To NMdiv(i1)
                ArrWord = sR.ReadLine.Split(CChar(","))
                Cspec(i1, i2) = CSng(ArrWord(1))
                Rlamda(i1, i2) = CSng(ArrWord(2))
                TempMat(i1, i2) = CSng(ArrWord(3))
            Next
        Next
        '境界条件のステップ時間（ステップ番号、時間）
        If Nstep > 1 Then
            sR.ReadLine()
            For i1 = 1 To Nstep
                ArrWord = sR.ReadLine.Split(CChar(","))
                TimeStep(i1) = CSng(ArrWord(1))
            Next
        End If
        ' 両端境界のデータ
        sR.ReadLine()
        ' Block 1 is the left boundary and block 2 is the right. Each holds Nstep rows of boundary
        ' kind plus two values, with kinds as listed in the writer's header.
        For i1 = 1 To 2
            sR.ReadLine() '境界番号
            sR.ReadLine() '境界条件のデータ
            For i2 = 1 To Nstep
                ArrWord = sR.ReadLine.Split(CChar(","))
                If i1 = 1 Then
                    KindBoundL(i2) = CInt(ArrWord(1))
                    BoundDataL(i2, 1) = CSng(ArrWord(2))
                    BoundDataL(i2, 2) = CSng(ArrWord(3))
                Else
                    KindBoundR(i2) = CInt(ArrWord(1))
                    BoundDataR(i2, 1) = CSng(ArrWord(2))
                    BoundDataR(i2, 2) = CSng(ArrWord(3))
                End If
            Next
        Next
        'MeshMax作成
        For i1 = 1 To NL
            If i1 = 1 Then
                MeshMax = Mesh(i1)
            ElseIf Mesh(i1) > MeshMax Then
                MeshMax = Mesh(i1)
            End If
        Next
        '初期値データのセット
        If InitData > 0 Then
            ReDim TempInit(NL, MeshMax)
            sR.ReadLine()
            For i1 = 1 To NL
                sR.ReadLine() '層番号
                For i2 = 1 To Mesh(i1)
                    ArrWord = sR.ReadLine.Split(CChar(","))
                    TempInit(i1, i2) = CSng(ArrWord(1))
                Next
                ' The file has no row for mesh 0, so column 0 of each layer is filled with the
                ' mesh 1 temperature.
                TempInit(i1, 0) = TempInit(i1, 1)
            Next
        End If
        'リーダのclose
        End Using
    End Sub
    Public Sub DfileOutU(ByVal fxx As String)
        Dim N1, N2 As Integer
        Dim xx As String
        ' The writer replaces any existing file. Its default UTF-8 encoding matches what
        ' DfileInputU expects.
        Dim sW As New IO.StreamWriter(fxx)
        ' ヘッダーの出力
        xx = "プログラム名,Therm1D"
        sW.WriteLine(xx)
        sW.WriteLine(Title) ' タイトルの出力
        ' NLの出力
        xx = "層の数," + Str(NL)
        sW.WriteLine(xx)
        ' Nmatの出力
        xx = "材料データ数," + Str(Nmat)
        sW.WriteLine(xx)
        ' Nstepの出力
        xx = "境界条件のステップ数," + Str(Nstep)
        sW.WriteLine(xx)
        ' WidthLの出力
        xx = "伝熱体の幅（作画用）," + Str(WidthL)
        sW.WriteLine(xx)
        ' InitDataデータの出力
        xx = "初期値データの有無," + Str(InitData)
        sW.WriteLine(xx)
        'Mesh(i1)..の出力
        xx = "各層の形状データ（層番号、材料番号、長さ、分割メッシュ数）" : sW.WriteLine(xx)
        For N1 = 1 To NL
            xx = "  " + Str(N1) + ",  " + Str(NumMat(N1))
            xx = xx + ",  " + Str(Rlength(N1)) + ",  " + Str(Mesh(N1))
            sW.WriteLine(xx)
        Next
        sW.WriteLine("各材料の物性区分数（材料番号、区分数)")
        For N1 = 1 To Nmat
            xx = "  " + Str(N1) + ",  " + Str(NMdiv(N1)) : sW.WriteLine(xx)
        Next
        ' 各材料の物性データ
        sW.WriteLine("各材料の物性データ")
        For N1 = 1 To Nmat
            xx = "材料番号," + Str(N1) : sW.WriteLine(xx)
            xx = "  密度," + Str(Rou(N1)) : sW.WriteLine(xx)
            sW.WriteLine("  区分番号、比熱、熱伝導率、上限温度")
            For N2 = 1 To NMdiv(N1)
                xx = "    " + Str(N2) + ",  " + Str(Cspec(N1, N2))
                xx = xx + ",  " + Str(Rlamda(N1, N2))
                xx = xx + ",  " + Str(TempMat(N1, N2))
                sW.WriteLine(xx)
            Next
        Next
        ' Nstep時間データの出力
        If Nstep > 1 Then
            sW.WriteLine("境界条件のステップ時間（ステップ番号、時間）")
            For N1 = 1 To Nstep
                xx = Str(N1) + ",  " + Str(TimeStep(N1))
                sW.WriteLine(xx)
            Next
        End If
        ' 境界条件データの出力
        sW.WriteLine("両端境界のデータ")
        For N1 = 1 To 2
            xx = "境界番号," + Str(N1)
            sW.WriteLine(xx)
            xx = "　ステップ番号、境界種類（0:断熱、1:温度固定、2:熱伝達、3:熱流束、4:熱放射）、各データ"
            sW.WriteLine(xx)
            For N2 = 1 To Nstep
                xx = Str(N2)
                If N1 = 1 Then
                    xx = xx + ",  " + Str(KindBoundL(N2))
                    xx = xx + ",  " + Str(BoundDataL(N2, 1))
                    xx = xx + ",  " + Str(BoundDataL(N2, 2))
                Else
                    xx = xx + ",  " + Str(KindBoundR(N2))
                    xx = xx + ",  " + Str(BoundDataR(N2, 1))
                    xx = xx + ",  " + Str(BoundDataR(N2, 2))
                End If
                sW.WriteLine(xx)
            Next
        Next
        ' InitDataのデータ保存
        If InitData > 0 Then
            ' Only meshes 1 to Mesh(N1) are written; column 0 is rebuilt when the file is loaded.
            sW.WriteLine("初期温度データ（メッシュ番号、温度）")
            For N1 = 1 To NL ' 層の数
                xx = "層番号," + Str(N1)
                sW.WriteLine(xx)
                For N2 = 1 To Mesh(N1)   ' メッシュ数
                    xx = Str(N2) + ",  " + Str(TempInit(N1, N2))
                    sW.WriteLine(xx)
                Next
            Next
        End If
        sW.Close()
        xx = "データをファイルへ保存しました。"
        MsgBox(xx, , "ファイル保存完了")
    End Sub
    ''' <summary>
    ''' Cuts at the last dot, so only the extension goes: "run.v2.dat" gives "run.v2".
    ''' </summary>
    Public Sub FileName(ByVal fxx As String, ByRef fxb As String)
        Dim ix As Integer
        ix = InStrRev(fxx, ".")
        If ix > 0 Then
            fxb = Left(fxx, ix - 1)
        Else
            fxb = fxx
        End If
    End Sub
    Public Sub OptFileIn()
        Dim fxx As String = DirOpen + "\Th1DMenu.tmp"
        ' The empty Catch makes a missing or unreadable file leave KdataBackup and Kscreen
        ' unchanged. Val turns a non-numeric line into 0.
        Try
            Dim sR As New IO.StreamReader(fxx)
            KdataBackup = CInt(Val(sR.ReadLine()))
            Kscreen = CInt(Val(sR.ReadLine()))
            sR.Close()
        Catch
        End Try
    End Sub
    Public Sub OptFileOut()
        Dim fxx As String = DirOpen + "\Th1DMenu.tmp"
        ' The two values are written in the order OptFileIn reads them back.
        Dim sW As New IO.StreamWriter(fxx)
        sW.WriteLine(KdataBackup)
        sW.WriteLine(Kscreen)
        sW.Close()
    End Sub
    Public Sub PaintExe(ByRef gr As Graphics, ByVal ncount As Integer, ByVal colorx As Color, ByVal kind As Integer)
        Dim i1 As Integer
        ' The point array is zero-based while Xdraw and Ydraw start at 1, hence the i1 - 1 offset.
        ' CInt rounds each coordinate to whole pixels.
        Dim pPoint(ncount - 1) As Point
        Dim cbrushes As New SolidBrush(colorx)
        For i1 = 1 To ncount
            pPoint(i1 - 1).X = CInt(Xdraw(i1))
            pPoint(i1 - 1).Y = CInt(Ydraw(i1))
        Next
        gr.FillPolygon(cbrushes, pPoint) ' 四角形の領域で塗りつぶす。
        If kind > 0 Then
            gr.DrawPolygon(Pens.Black, pPoint) ' 外形を描く
        End If
        cbrushes.Dispose()
    End Sub
    Public Sub PDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim nline1 As Integer
        Dim x, yy As Single
        Dim t1 As Integer
        Dim t2 As Integer
        Dim printx As String
        Dim Font As New System.Drawing.Font("ＭＳ ゴシック", 10)

        ' The number of lines per page is the margin height divided by the font's line height. For
        ' example, 900 / 13.5 gives about 66.7, which CInt rounds to 67.
        nline1 = CInt(e.MarginBounds.Height / Font.GetHeight(e.Graphics))
        yy = 0 'y座標
        t1 = 0
        x = e.MarginBounds.Left 'x座標
        Dim y As Single = e.MarginBounds.Top
        t2 = 0
        ' Kindex is only advanced here and persists across calls, so each page resumes where the
        ' previous one stopped. It must be set to the first line, with Nline set to the line
        ' count, before printing starts.
        While t1 < nline1
            If Kindex < Nline Then
                printx = CStr(ArrText(Kindex))  '行をArrayListから取り出しset 
                Kindex = Kindex + 1          'ArrListのindexを１つ進める
            Else
                t2 = 1
                Exit While                              'ArrText終わったらループ出る
            End If
            yy = y + (t1 * Font.GetHeight(e.Graphics))  'Y座標をずらしていく
            'Print
            e.Graphics.DrawString(printx, Font, System.Drawing.Brushes.Black, x, yy, New System.Drawing.StringFormat())
            t1 = t1 + 1
        End While
        ' A further page is requested only when this page filled up and lines remain. If the text
        ' ends exactly at the page end, Kindex equals Nline and printing stops.
        If t2 = 0 And Kindex < Nline Then
            e.HasMorePages = True 'まだ続く
        Else
            e.HasMorePages = False
        End If
        Font.Dispose()
    End Sub
    Public Sub Rounding(ByVal kind As Integer, ByVal kfnum As Integer, ByRef temp As Single)
        ' 引数 kind：端数処理の種類で、0なら切捨て、0以外なら切上げ
        ' 引数 kfnum：小数点以下の表示桁数
        ' 引数 temp：端数処理する温度
        Dim b1, t1, t2 As Single
        ' t2 is Int(temp), so the test below is zero only for a whole-number temp, which is
        ' returned unchanged. Otherwise -Int(-t1) gives the ceiling and Int(t1) the floor. With
        ' temp 12.345 and kfnum 1, t1 is 123.45, giving 12.4 when rounding up and 12.3 when
        ' cutting. With temp -1.25, cutting gives -1.3.
        b1 = CSng(10 ^ kfnum)
        t1 = temp * b1
        t2 = Int(t1 / b1)
        If t1 - b1 * t2 = 0 Then
            temp = CInt(t1) / b1
        ElseIf kind > 0 Then
            temp = -Int(-t1) / b1
        Else
            temp = Int(t1) / b1
        End If
    End Sub
    Public Sub TimCal(ByVal ktim As Integer, ByRef timn As String)
        Dim tim1, t1, t2 As Single
        Dim tima As Date = Now
        ' A call with ktim 0 or less records the start time. A positive ktim formats the time
        ' elapsed since then: 3725 s gives t1 = 1, 125 s left, t2 = 2, 5 s, shown as " 1h 2min
        ' 5s".
        If ktim > 0 Then
            tim1 = DateDiff(DateInterval.Second, Timst, tima)
            t1 = Int(tim1 / 3600)
            tim1 = tim1 - t1 * 3600
            t2 = Int(tim1 / 60)
            tim1 = Int(tim1 - t2 * 60)
            timn = Str(t1) + "h" + Str(t2) + "min" + Str(tim1) + "s"
        Else
            Timst = tima
        End If
    End Sub
    Public Sub TmpFileIn()
        Dim fxx As String = DirOpen + "\Therm1D.tmp"
        ' A missing file leaves Fm and Fy unchanged. A file with only one line leaves Fy as
        ' Nothing.
        Try
            Dim sR As New IO.StreamReader(fxx)
            Fm = sR.ReadLine() ' データファイル名のフルバスを取得
            Fy = sR.ReadLine() ' プロジェクト名を取得
            sR.Close()
        Catch
        End Try
    End Sub
    Public Sub TmpFileOut()
        Dim fxx As String = DirOpen + "\Therm1D.tmp"
        Dim sW As New IO.StreamWriter(fxx)
        sW.WriteLine(Fm) ' データファイル名のフルバスの出力
        sW.WriteLine(Fy) ' プロジェクト名の出力
        sW.Close()
    End Sub
    ''' <summary>
    ''' UFileA(0) holds the new entry and slots 1–6 hold the list, most recent first. A match in
    ''' slots 1–6 is overwritten by shifting the slots above it down. Otherwise every slot moves
    ''' down by one and slot 6 drops off.
    ''' </summary>
    Public Sub UFileAddA()
        Dim i1, i2 As Integer
        i2 = 0
        For i1 = 1 To 6
            If UFileA(i1) = UFileA(0) Then
                ' Copying slots i1-1 down to 0 up by one overwrites the match and moves the new
                ' entry into slot 1. With a match at 3, slot 2 goes to 3, 1 goes to 2 and 0 goes
                ' to 1.
                For i2 = i1 - 1 To 0 Step -1
                    UFileA(i2 + 1) = UFileA(i2)
                Next
                ' After the inner loop i2 would be -1, so it is set to 1 as a found flag. With no
                ' match it stays 0.
                i2 = 1 : Exit For
            End If
        Next
        If i2 = 0 Then
            ' The shift runs from the top so that each slot is copied before it is overwritten;
            ' slot 6's old entry is lost.
            For i1 = 5 To 0 Step -1
                UFileA(i1 + 1) = UFileA(i1)
            Next
        End If
        UseFileAOut()
    End Sub
    Public Sub UseFileAIn()
        Dim fxx As String = DirOpen + "\Th1DUFileA.tmp"
        Try
            Dim i1 As Integer
            Dim sR As New IO.StreamReader(fxx)
            i1 = 0
            ' Lines fill slots from 1. A seventh line would overrun UFileA, and the empty Catch
            ' keeps the first six.
            Do While sR.Peek <> -1
                i1 = i1 + 1
                UFileA(i1) = sR.ReadLine()
            Loop
            sR.Close()
        Catch
        End Try
    End Sub
    Public Sub UseFileAOut()
        Dim fxx As String = DirOpen + "\Th1DUFileA.tmp"
        Dim i1 As Integer
        Dim sW As New IO.StreamWriter(fxx)
        For i1 = 1 To 6
            ' Writing stops at the first empty slot, and a Nothing entry also compares equal to
            ' "", so the file holds only the contiguous list from slot 1.
            If UFileA(i1) = "" Then Exit For
            sW.WriteLine(UFileA(i1))
        Next
        sW.Close()
    End Sub
    Public Sub XYCalc(ByRef xb As Single, ByRef yb As Single)
        ' Maps drawing units to pixels, with x offset from Xlower and y measured down from Yupper
        ' because screen y grows downward. Cfix below 1 shrinks y, otherwise x is divided by Cfix.
        ' With XYscale 2, Cfix 0.5, Xlower 10 and Yupper 300, the point (5, 40) becomes (20, 260).
        If Cfix < 1 Then
            xb = xb * XYscale + Xlower
            yb = Yupper - yb * XYscale * Cfix
        Else
            xb = xb * XYscale / Cfix + Xlower
            yb = Yupper - yb * XYscale
        End If
    End Sub
End Module

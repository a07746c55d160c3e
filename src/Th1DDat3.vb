Public Class Th1DDat3
    ''' <summary>
    ''' Backup of grid column 1 taken before a paste, indexed as (column, row) with row 0 holding
    ''' mesh 1; CancelTreat reads it back.
    ''' </summary>
    Dim DataBuf(,) As String
    ''' <summary>
    ''' Grid row and column of the current cell, saved by a paste so the view can scroll and select
    ''' it again after rebinding.
    ''' </summary>
    Dim Inum As Integer
    Dim Jnum As Integer
    ''' <summary>
    ''' Set to 1 by any key or mouse-up in the grid; Button1 copies grid edits into TempInit only
    ''' when it is above zero.
    ''' </summary>
    Dim Kchange As Integer
    Dim KStage As Integer
    ''' <summary>
    ''' Layer number at the time of the last paste, so a cancel only restores the layer that the
    ''' backup came from.
    ''' </summary>
    Dim KStageP As Integer
    Dim Dtx As New DataTable

    Private Sub CancelTreat()
        'データ取り消し処理
        Dim J As Integer
        Dim MeshNum As Integer

        If KStage <> KStageP Then
            MsgBox("貼り付けたデータの層番号が異なります！", , "操作エラー")
            Exit Sub
        End If

        ' The backup is 0-based and meshes are 1-based, so mesh J comes from DataBuf(1, J - 1).
        MeshNum = Mesh(KStage)
        For J = 1 To MeshNum
            TempInit(KStage, J) = Val(DataBuf(1, J - 1))
        Next J

        Call InitDisp()

        ' InitDisp rebinds the grid, which moves the selection, so the cell saved at paste time is
        ' selected again.
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    ''' <summary>
    ''' Builds a new two-column table for the current layer, where row I-1 holds mesh I, and binds
    ''' it to the grid in place of the old one.
    ''' </summary>
    Private Sub InitDisp()
        Dim I As Integer
        Dim Dt As New DataTable
        Dim Dr As DataRow

        'Display第１層の初期温度
        Label2.Text = "［層番号］" + Str(KStage)

        ' 最大サイズを指定し初期メモリを確保する
        Dt.MinimumCapacity = Mesh(KStage)

        'データテーブル１行目の定義
        Dt.Columns.Add("ﾒｯｼｭ番号", GetType(String))
        Dt.Columns.Add("初期温度", GetType(String))

        'データテーブル読み込み
        For I = 1 To Mesh(KStage)
            Dr = Dt.NewRow
            Dr(0) = Str(I)        'ﾒｯｼｭ番号
            Dr(1) = Str(TempInit(KStage, I))               '初期温度
            Dt.Rows.Add(Dr)
        Next I

        'グローバル変数へ保存
        Dtx = Dt

        '   DataGridを設定する
        DataGrid1.DataSource = Dtx

        '   選択するセルを表示する
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Copies the grid's temperature column back into TempInit for the current layer; Val turns
    ''' text with no leading number into 0.
    ''' </summary>
    Private Sub InitStore()
        Dim I As Integer
        Dim MeshNum As Integer

        'Store　第一層の初期温度
        MeshNum = Mesh(KStage)
        For I = 1 To MeshNum
            TempInit(KStage, I) = Val(Dtx.Rows(I - 1).Item(1))
        Next I

    End Sub

    ''' <summary>
    ''' Typed edits are stored first so they are neither lost nor missing from the backup, and the
    ''' clipboard values then go straight into TempInit and are shown again through InitDisp.
    ''' </summary>
    Private Sub PasteTreat()
        'ペースト処理
        Dim RowStr As Char() = New Char() {ControlChars.Cr}
        Dim ColStr As Char() = New Char() {ControlChars.Tab, ","}
        Dim RowArray() As String
        Dim ColArray() As String
        Dim I As Integer
        Dim J As Integer
        Dim RowNum As Integer
        Dim ColNum As Integer
        Dim ColNumS As Integer
        Dim RowIndexS As Integer
        Dim ColIndexF As Integer
        Dim RowIndexF As Integer
        Dim MeshNum As Integer

        If Not Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) Then
            MsgBox("クリップボードのデータ形式が違います！", , "データエラー")
            Exit Sub
        End If

        '貼り付けデータの取得
        RowArray = Clipboard.GetText.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(RowStr)
        ' A row ends in CR LF, LF or CR, so "1\r\n2\r\n" and "1\n2\n" give {"1","2",""}; the empty last
        ' piece is dropped, leaving RowNum 2.
        RowNum = RowArray.Length
        If RowArray(RowNum - 1) = "" Then RowNum = RowNum - 1

        ' パラメータのセット
        ColIndexF = DataGrid1.CurrentCell.ColumnIndex
        RowIndexF = DataGrid1.CurrentCell.RowIndex
        Inum = RowIndexF
        Jnum = ColIndexF
        KStageP = KStage


        '初期温度データの復元
        Call InitStore()

        'データテーブルの入力データバックアップ
        MeshNum = Mesh(KStage) - 1
        ColNum = 1
        ReDim DataBuf(ColNum, MeshNum)
        For I = 0 To MeshNum
            For J = 1 To ColNum
                DataBuf(J, I) = DataGrid1.Item(J, I).Value
            Next J
        Next I

        '貼り付けデータの抽出とセット
        For I = 0 To RowNum - 1
            ' Rows past the last mesh are dropped; with Mesh 5 (MeshNum 4) and the current row 3,
            ' only pasted rows 0 and 1 land, on grid rows 3 and 4.
            If RowIndexF + I > MeshNum Then Exit For
            ' Turns the 0-based grid row into the 1-based mesh index of TempInit.
            RowIndexS = RowIndexF + I + 1
            ColArray = RowArray(I).Split(ColStr)
            ColNumS = ColArray.Length - 1
            For J = 0 To ColNumS
                ' Only the pasted field that falls on grid column 1 is used: pasting "1<Tab>25" at
                ' column 0 stores 25, and pasting at column 1 stores 1.
                If ColIndexF + J = 1 Then
                    TempInit(KStage, RowIndexS) = Val(ColArray(J))
                End If
            Next J
        Next I

        '初期温度の表示
        Call InitDisp()

        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    ''' <summary>
    ''' Stores edits for the shown layer, then moves on to the next layer until NL is reached, and
    ''' after that opens the next form.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Th1DDat4 As Therm1D.Th1DDat4

        '初期値データのユーザデータへの転送
        If Kchange > 0 Then
            InitStore()
        End If

        'データ入力画面制御

        If KStage < NL Then

            ' 選択する層番号の設定処理
            KStage = KStage + 1
            Inum = 0
            Jnum = 0
            Kchange = 0

            '      Display新しいデータ
            Call InitDisp()

            Exit Sub
        End If

        ' 最終選択層の初期温度設定処理

        Th1DDat4 = New Therm1D.Th1DDat4
        Th1DDat4.Show()
        Me.Close()

    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim Th1DDat1 As Therm1D.Th1DDat1

        Th1DDat1 = New Therm1D.Th1DDat1
        Th1DDat1.Show()
        Me.Close()
    End Sub

    Private Sub Th1DDat3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '    選択する層番号の設定処理
        KStage = 1

        'Display第１層の初期温度
        Call InitDisp()

    End Sub


    ''' <summary>
    ''' Ctrl+V runs the paste, and any key press marks the data as changed.
    ''' </summary>
    Private Sub DataGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If (e.Modifiers And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.V Then
            PasteTreat()
        End If
        'データ入力終了Flag
        KdataChange = 1
        '  入力データ変更
        Kchange = 1
    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        'データ入力終了Flag
        KdataChange = 1
        '  入力データ変更
        Kchange = 1
    End Sub

    ''' <summary>
    ''' Copies the selected grid cells in the grid's own clipboard format, which PasteTreat can
    ''' split on tabs.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'Copy
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'Paste
        Call PasteTreat()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        'Cancel
        Call CancelTreat()
    End Sub

End Class

''' <summary>
''' Edits the per-material values one material at a time: MDatDisp loads Rou and the Cspec, Rlamda
''' and TempMat rows of material KStage into a DataTable bound to DataGrid1, and MDatStore writes
''' the TextBox and table back into those arrays. Button1 stores the current material and advances
''' KStage, returning to Th1DDat1 after material Nmat. PasteTreat commits the grid, snapshots
''' columns 1 to 3 into DataBuf, then overwrites cells from the clipboard. CancelTreat restores that
''' snapshot only while KStage still equals KStageP.
''' </summary>
Public Class Th1DDat4

    Private DataBuf As String(,)
    Private Inum As Integer
    Private Jnum As Integer
    Private Kchange As Integer
    Private KStage As Integer
    Private KStageP As Integer

    Dim Dtx As New DataTable

    '########
    '  材料値のデータ処理
    '########
    Private Sub CancelTreat()
        Dim J, I, Jmax, Imax As Integer

        If KStage <> KStageP Then
            MsgBox("貼り付けたデータの層番号が異なります！", , "操作エラー")
            Exit Sub
        End If

        ' Column 0 holds the division number and is never snapshotted or restored.
        Imax = NMdiv(KStage) - 1
        Jmax = 3
        For I = 0 To Imax
            For J = 1 To Jmax
                DataGrid1.Item(J, I).Value = DataBuf(J, I)
            Next
        Next

        ' Returns the cursor to the anchor cell that PasteTreat recorded.
        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)
    End Sub

    Private Sub MDatDisp(ByVal k As Integer)

        Dim i As Integer
        Dim Dtx As New DataTable

        Label2.Text = "材料番号" & Str(k)
        TextBox1.Text = LTrim(Rou(k))

        Dtx.MinimumCapacity = NMdiv(k)
        Dtx.Columns.Add("区分番号", GetType(String))
        Dtx.Columns.Add("比熱", GetType(String))
        Dtx.Columns.Add("熱伝導率", GetType(String))
        Dtx.Columns.Add("上限温度", GetType(String))

        For i = 1 To NMdiv(k)

            Dim r As DataRow = Dtx.NewRow()

            r(0) = Str(i)
            r(1) = Str(Cspec(k, i))
            r(2) = Str(Rlamda(k, i))
            r(3) = Str(TempMat(k, i))

            Dtx.Rows.Add(r)

        Next

        ' MDatStore reads this field, so the grid's edits reach the arrays through the same bound
        ' table.
        Me.Dtx = Dtx
        DataGrid1.DataSource = Dtx
        ' Inum and Jnum come from the last paste anchor, or are 0 after Button1 advances.
        DataGrid1.FirstDisplayedScrollingRowIndex = Inum
        DataGrid1.FirstDisplayedScrollingColumnIndex = Jnum

    End Sub

    ''' <summary>
    ''' Row i-1 of the table maps to division i; the loop assumes NMdiv(k) rows still exist.
    ''' </summary>
    Private Sub MDatStore(ByVal k As Integer)
        Dim RouZ As Single
        Dim i, l As Integer

        RouZ = Rou(k)
        Rou(k) = Val(TextBox1.Text)
        If RouZ <> Rou(k) Then
            ' Only a changed Rou sets the flag here; grid edits set it through the key and mouse
            ' handlers.
            KdataChange = 1
        End If

        For i = 1 To NMdiv(k)
            l = i - 1
            Cspec(k, i) = Val(Dtx.Rows(l)(1))
            Rlamda(k, i) = Val(Dtx.Rows(l)(2))
            TempMat(k, i) = Val(Dtx.Rows(l)(3))
        Next

    End Sub

    Private Sub PasteTreat()
        Dim J, I, Jmax, Imax, Lmax, RowIndex, RowIndexF, ColIndex, ColIndexF As Integer
        Dim RowArray() As String
        Dim ColArray() As String
        Dim RowStr() As Char = {ControlChars.Cr}
        Dim ColStr() As Char = {ControlChars.Tab, ","c}
        Dim clip As IDataObject = Clipboard.GetDataObject()

        '貼り付けができるかどうかをチェック
        If Not clip.GetDataPresent(DataFormats.Text) Then
            MsgBox("クリップボードのデータ形式が違います！", , "データエラー")
            Exit Sub
        End If

        'クリップボードのデータを取得
        RowArray = Clipboard.GetText.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(RowStr)
        'データを配列に格納

        Lmax = RowArray.Length
        ' A trailing line break leaves an empty last element, which would otherwise count as a
        ' row.
        If RowArray(Lmax - 1) = "" Then
            Lmax = Lmax - 1
        End If

        ColIndexF = DataGrid1.CurrentCell.ColumnIndex
        RowIndexF = DataGrid1.CurrentCell.RowIndex

        Inum = RowIndexF
        Jnum = ColIndexF
        KStageP = KStage

        ' Commits the pre-paste grid to the arrays before the snapshot, so those values survive
        ' even if the paste is cancelled.
        MDatStore(KStage)

        Imax = NMdiv(KStage) - 1
        Jmax = 3

        ReDim DataBuf(Jmax, Imax)

        For I = 0 To Imax
            For J = 1 To Jmax
                DataBuf(J, I) = DataGrid1.Item(J, I).Value
            Next
        Next

        For I = 0 To Lmax - 1
            RowIndex = RowIndexF + I
            ' Leaves both loops. For example, with NMdiv 4 and anchor row 2, three lines fill rows
            ' 2 and 3, and the third line stops the paste.
            If RowIndex > Imax Then GoTo SkipA
            ColArray = RowArray(I).Split(ColStr)
            For J = 0 To ColArray.Length - 1
                ColIndex = ColIndexF + J
                ' A line of four fields pasted at column 1 fills columns 1 to 3 and drops the
                ' fourth; column 0 is never written.
                If (ColIndex <= Jmax And ColIndex > 0) Then
                    DataGrid1.Item(ColIndex, RowIndex).Value = ColArray(J)
                End If
            Next
        Next
SkipA:

        DataGrid1.CurrentCell = DataGrid1.Item(Jnum, Inum)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        MDatStore(KStage)

        If KStage = Nmat Then
            Dim F2 As New Th1DDat1
            F2.Show()
            Me.Close()
            Exit Sub
        End If

        KStage = KStage + 1
        Inum = 0
        Jnum = 0
        Kchange = 0

        MDatDisp(KStage)

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' Returns without MDatStore, so edits to the current material are not written to the
        ' arrays.
        Dim F2 As New Th1DDat1
        F2.Show()
        Me.Close()

    End Sub

    Private Sub Th1DDat4_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        KStage = 1
        MDatDisp(1)
    End Sub

    Private Sub DataGrid1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGrid1.KeyDown
        If (e.Modifiers And Keys.Control) = Keys.Control AndAlso e.KeyCode = Keys.V Then
            PasteTreat()
        End If
        ' Any key, not only Ctrl+V, marks the data as changed.
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub DataGrid1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGrid1.MouseUp
        KdataChange = 1
        Kchange = 1
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'コピー
        Clipboard.SetDataObject(DataGrid1.GetClipboardContent())
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '貼り付け
        PasteTreat()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        '貼り付け取り消し
        CancelTreat()
    End Sub

End Class

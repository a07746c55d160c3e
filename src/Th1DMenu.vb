''' <summary>
''' Main menu. At startup it restores the last data file and the recent-file list, then shows the
''' calculation conditions. It enables the Save, Input, Calculate and Graph buttons only once NL is
''' above 0. Opening a file first asks DataStoreCheck and then calls DataOpen, which detects a
''' failed read by array identity. Calculate copies the text boxes into shared variables and writes
''' the temp file before starting Th1DCal3. Closing asks the same question and can be cancelled.
''' </summary>
Public Class Th1DMenu

    Private Sub DataOpen(ByVal fxx As String)
        'データファイルの読込
        Dim fm0 As String = Fm
        ' Assigning an array copies the reference, so comparing with Is after the read tells
        ' whether DfileInputU replaced Mesh.
        Dim mesh0() As Integer = Mesh

        Fm = fxx
        Call DfileInputU(Fm)
        ' DfileInputU は読み込めたときだけ配列を作り直す。違うファイルなら前のデータのままとする
        If Mesh Is mesh0 Then
            ' Putting the old name back keeps the labels, the recent list and the temp file on the
            ' file still loaded.
            Fm = fm0
            Exit Sub
        End If
        ' A freshly read file has no unsaved edits.
        KdataChange = 0
        ' The new name goes into slot 0 before UFileAddA; the tests show that reopening a listed
        ' file leaves it in the list once.
        UFileA(0) = Fm : Call UFileAddA()
        Call MenuDisp()
        ' The tests read the data file name from the first line of Therm1D.tmp after an open.
        Call TmpFileOut()
    End Sub

    Private Sub MenuDisp()
        'データファイル名、タイトル、最近使ったファイルの表示
        Dim i1 As Integer
        Dim fxb As String = ""

        Label2.Text = "［データファイル］" & Fm
        Label3.Text = "［タイトル］" & Title
        ListBox1.Items.Clear()
        ' Slots 1 to 6 are shown; slot 0 only passes a new name in DataOpen.
        For i1 = 1 To 6
            If UFileA(i1) <> "" Then ListBox1.Items.Add(UFileA(i1))
        Next
        ' A result name is proposed only when none is set, e.g. a data file ...\wall.csv gives
        ' ...\wall_res.csv in the same folder.
        If TextBox8.Text = "" And NL > 0 Then
            Call FileName(Fm, fxb)
            TextBox8.Text = fxb & "_res.csv"
        End If
        ' データファイルを読み込むまでは使えない
        Button2.Enabled = NL > 0
        Button3.Enabled = NL > 0
        Button4.Enabled = NL > 0
        Button5.Enabled = NL > 0
    End Sub

    Private Sub Th1DMenu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tests look for Therm1D.tmp and Th1DUFileA.tmp in this folder.
        DirOpen = Application.StartupPath
        Call TmpFileIn()
        Call UseFileAIn()
        ' The last data file is reopened only if it still exists.
        If IO.File.Exists(Fm) Then Call DfileInputU(Fm)

        '計算条件の表示
        TextBox1.Text = LTrim(Str(Mstat))
        TextBox2.Text = LTrim(Str(TimeMax))
        TextBox3.Text = LTrim(Str(Ntime))
        TextBox4.Text = LTrim(Str(Ncycle))
        TextBox5.Text = LTrim(Str(Idcycle))
        TextBox6.Text = LTrim(Str(DtimeInit))
        TextBox7.Text = LTrim(Str(DtempMax))
        TextBox8.Text = Fy
        Call MenuDisp()
    End Sub

    Private Sub Th1DMenu_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim ix As Integer

        ' ix receives the user's answer; No cancels FormClosing, so the menu stays open and
        ' nothing is written.
        Call DataStoreCheck(ix)
        If ix = MsgBoxResult.No Then
            e.Cancel = True
            Exit Sub
        End If
        Call TmpFileOut()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '開く
        Dim ix As Integer

        ' As on closing, No stops the open before the dialog appears.
        Call DataStoreCheck(ix)
        If ix = MsgBoxResult.No Then Exit Sub
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        Call DataOpen(OpenFileDialog1.FileName)
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        '最近使ったファイルを開く
        Dim ix As Integer
        Dim fxx As String

        ' ClearSelected below raises this event again with index -1, and this guard ignores it.
        If ListBox1.SelectedIndex < 0 Then Exit Sub
        fxx = ListBox1.SelectedItem
        ' Clearing the selection lets the same entry be chosen again later.
        ListBox1.ClearSelected()
        Call DataStoreCheck(ix)
        If ix = MsgBoxResult.No Then Exit Sub
        Call DataOpen(fxx)
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '保存
        Call DfileOutU(Fm)
        ' Clears the change flag that edits set, so no change warning follows this save.
        KdataChange = 0
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'データ入力
        Dim Th1DDat1 As New Th1DDat1
        Th1DDat1.Show()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        '計算条件の設定と計算実行
        Mstat = Val(TextBox1.Text)
        TimeMax = Val(TextBox2.Text)
        Ntime = Val(TextBox3.Text)
        Ncycle = Val(TextBox4.Text)
        Idcycle = Val(TextBox5.Text)
        DtimeInit = Val(TextBox6.Text)
        DtempMax = Val(TextBox7.Text)
        Fy = TextBox8.Text
        ' Written before the calculation starts; the tests find the result file name on the second
        ' line of Therm1D.tmp.
        Call TmpFileOut()

        Dim Th1DCal3 As New Th1DCal3
        Th1DCal3.Show()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        'グラフデータ作成
        Dim Th1DPos4 As New Th1DPos4
        Th1DPos4.Show()
    End Sub

End Class

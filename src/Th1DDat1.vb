''' <summary>
''' Shows the title, layer count and material count from shared state, then opens either the
''' initial-temperature form or the material form and closes itself.
''' </summary>
Public Class Th1DDat1

    Private Sub Th1DDat1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Text = "［タイトル］" & Title & ControlChars.CrLf & "層の数" & Str(NL) & "　材料データ数" & Str(Nmat)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '初期温度データ
        Dim Th1DDat3 As Therm1D.Th1DDat3

        ' 初期値データが無いときは、ここで入力するものを保存と計算の初期温度とする
        If InitData = 0 Then
            ' With no initial data yet, this allocates a zeroed array sized by NL and MeshMax and
            ' sets InitData to 1, so the entered temperatures are saved with the file.
            ReDim TempInit(NL, MeshMax)
            InitData = 1
        End If
        Th1DDat3 = New Therm1D.Th1DDat3
        Th1DDat3.Show()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '材料データ
        Dim Th1DDat4 As Therm1D.Th1DDat4

        Th1DDat4 = New Therm1D.Th1DDat4
        Th1DDat4.Show()
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        '戻る
        Me.Close()
    End Sub

End Class

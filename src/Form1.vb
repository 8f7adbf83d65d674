Imports System.IO

Public Class Form1
    Public Tw As New TextWork
    Public Mw As New ModelWork
    Public Pbd As New PictureBoxDraw
    'ポイント入力（図面座標）
    Public Pnts As New List(Of Hairetsu.Point)

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Jw_cadは外部変形の前にカレントフォルダへJWC_TEMP.TXTを書き出し、終了後に読み戻す
        sFilePathJ = Path.Combine(Directory.GetCurrentDirectory(), "JWC_TEMP.TXT")
        sFilePathD3 = Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "DrawSet.txt")
        Tw.TextIn()
        '描画はJWC_TEMP.TXTの現在のレイヤ・線色・文字種で行う
        sCngLayerG = sLayerG : sCngLayerY = sLayerY : iCngLnType = iLnType : iCngTxtType = iTxtType
        stPolyLine1 = stPolylineRng1
        stPolyLine2 = stPolylineRng2
        ComboBox1.SelectedIndex = 0
        Pbd.MyPictureBox = PictureBox1
        Pbd.PositionMake()
        ViewRefresh()
    End Sub

    ''' <summary>
    ''' 建物の有無でOpnFlgを決め、両方あれば中心線を求めて描き直し、縮尺を表示する。
    ''' </summary>
    Public Sub ViewRefresh()
        Dim Bld1 As Boolean = Not (stPolyLine1(0).ptX = 0 And stPolyLine1(0).ptY = 0)
        Dim Bld2 As Boolean = Not (stPolyLine2(0).ptX = 0 And stPolyLine2(0).ptY = 0)
        stPolyLineC = New Hairetsu.Point(0) {}
        If Bld1 And Bld2 Then
            Pbd.OpnFlg = 2
        ElseIf Bld1 Then
            Pbd.OpnFlg = 1
        ElseIf Bld2 Then
            Pbd.OpnFlg = 3
        Else
            Pbd.OpnFlg = 0
        End If
        Pbd.LineWrite()
        Dim Scl As Integer
        Pbd.FlgScl(Scl)
        Label1.Text = "縮尺 1/" & Scl
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Pbd.SizeChng(0.8)
        Pbd.LineWrite()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Pbd.SizeChng(1.25)
        Pbd.LineWrite()
    End Sub

    ''' <summary>
    ''' 移動ボタン：図を50ピクセル分動かす。
    ''' </summary>
    Private Sub ButtonMove_Click(sender As Object, e As EventArgs) Handles Button3.Click, Button4.Click, Button5.Click, Button6.Click
        Dim Scl As Integer
        Pbd.FlgScl(Scl)
        If sender Is Button3 Then Pbd.ViewMoveX(-50 * Scl)
        If sender Is Button4 Then Pbd.ViewMoveX(50 * Scl)
        If sender Is Button5 Then Pbd.ViewMoveY(-50 * Scl)
        If sender Is Button6 Then Pbd.ViewMoveY(50 * Scl)
        Pbd.LineWrite()
    End Sub
End Class

Imports System.IO

''' <summary>
''' The form owns the three workers and the picked points, and drives them from its buttons. All the
''' geometry they exchange passes through the fields of the Common module.
''' </summary>
Public Class Form1
    Public Tw As New TextWork
    Public Mw As New ModelWork
    Public Pbd As New PictureBoxDraw
    'ポイント入力（図面座標）
    Public Pnts As New List(Of Hairetsu.Point)

    ''' <summary>
    ''' Both paths must be set before TextIn runs. The output settings are copied only after it, so
    ''' they start equal to whatever TextIn leaves in sLayerG, sLayerY, iLnType and iTxtType.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'Jw_cadは外部変形の前にカレントフォルダへJWC_TEMP.TXTを書き出し、終了後に読み戻す
        sFilePathJ = Path.Combine(Directory.GetCurrentDirectory(), "JWC_TEMP.TXT")
        ' DrawSet.txt sits beside the assembly, not in the current folder that holds JWC_TEMP.TXT.
        sFilePathD3 = Path.Combine(Path.GetDirectoryName(GetType(Form1).Assembly.Location), "DrawSet.txt")
        Tw.TextIn()
        '描画はJWC_TEMP.TXTの現在のレイヤ・線色・文字種で行う
        sCngLayerG = sLayerG : sCngLayerY = sLayerY : iCngLnType = iLnType : iCngTxtType = iTxtType
        ' These assignments share the arrays instead of copying them, so stPolyLine1 and
        ' stPolylineRng1 are the same array until one of them is replaced.
        stPolyLine1 = stPolylineRng1
        stPolyLine2 = stPolylineRng2
        ' Index 0 turns into iKnwBldng = −1 in RunSetting.
        ComboBox1.SelectedIndex = 0
        ' The picture box is handed over before PositionMake and the first ViewRefresh draw into
        ' it.
        Pbd.MyPictureBox = PictureBox1
        Pbd.PositionMake()
        ViewRefresh()
    End Sub

    ''' <summary>
    ''' 建物の有無でOpnFlgを決め、両方あれば中心線を求めて描き直し、縮尺を表示する。
    ''' </summary>
    Public Sub ViewRefresh()
        ' A building counts as set unless its first point is exactly (0, 0), which is the state
        ' that New Hairetsu.Point(0) {} leaves.
        Dim Bld1 As Boolean = Not (stPolyLine1(0).ptX = 0 And stPolyLine1(0).ptY = 0)
        Dim Bld2 As Boolean = Not (stPolyLine2(0).ptX = 0 And stPolyLine2(0).ptY = 0)
        stPolyLineC = New Hairetsu.Point(0) {}
        ' OpnFlg is 2 with both buildings, 1 with only building 1, 3 with only building 2 and 0
        ' with neither. The centre line is rebuilt only in the case of 2.
        If Bld1 And Bld2 Then
            Pbd.OpnFlg = 2
            Mw.CenterLineMake()
        ElseIf Bld1 Then
            Pbd.OpnFlg = 1
        ElseIf Bld2 Then
            Pbd.OpnFlg = 3
        Else
            Pbd.OpnFlg = 0
        End If
        Pbd.LineWrite()
        ScaleShow()
    End Sub

    Private Sub ScaleShow()
        Dim Scl As Integer
        ' Scl starts at 0 and is passed to FlgScl. The label shows whatever value it holds
        ' afterwards.
        Pbd.FlgScl(Scl)
        Label1.Text = "縮尺 1/" & Scl
    End Sub

    ''' <summary>
    ''' 拡大・縮小：図を描き直し、縮尺を表示する。
    ''' </summary>
    Private Sub ButtonZoom_Click(sender As Object, e As EventArgs) Handles Button1.Click, Button2.Click
        ' Button1 passes 0.8 and Button2 passes 1.25. Because 0.8 × 1.25 = 1, the two factors are
        ' reciprocals.
        Pbd.SizeChng(If(sender Is Button1, 0.8, 1.25))
        Pbd.LineWrite()
        ScaleShow()
    End Sub

    ''' <summary>
    ''' 移動ボタン：図を50ピクセル分動かす。
    ''' </summary>
    Private Sub ButtonMove_Click(sender As Object, e As EventArgs) Handles Button3.Click, Button4.Click, Button5.Click, Button6.Click
        Dim Scl As Integer
        Pbd.FlgScl(Scl)
        ' The shift is 50 times the scale, so with Scl = 100 each press passes 5000. Button3 and
        ' Button4 move along X with opposite signs, and Button5 and Button6 do the same along Y.
        If sender Is Button3 Then Pbd.ViewMoveX(-50 * Scl)
        If sender Is Button4 Then Pbd.ViewMoveX(50 * Scl)
        If sender Is Button5 Then Pbd.ViewMoveY(-50 * Scl)
        If sender Is Button6 Then Pbd.ViewMoveY(50 * Scl)
        Pbd.LineWrite()
    End Sub

    ''' <summary>
    ''' 描画設定（Form5）を開き、中心線と延焼ラインを求める。中止・算出できない場合はFalse。
    ''' </summary>
    Public Function RunSetting() As Boolean
        ' The settings dialog opens only when both buildings are set, which is OpnFlg = 2.
        If Pbd.OpnFlg <> 2 Then
            MessageBox.Show("建物１と建物２を設定してください。", "操作方法")
            Return False
        End If
        Dim F5 As New Form5
        F5.RinchiMode = Mw.RinchiMode
        F5.ShowDialog()
        ' Cancelflg = 1 leaves every setting as it was and returns False.
        If F5.Cancelflg = 1 Then Return False
        Tw.bCntrAnglWrite = F5.CheckBox1.Checked
        bEdgeArc = F5.CheckBox2.Checked
        ' Val reads the leading number of the text and gives 0 when there is none.
        sTextH = Val(F5.TextBox1.Text)
        Tw.bRikakDstWrite = F5.CheckBox3.Checked
        Tw.bHojoSenWrite = F5.CheckBox4.Checked
        Mw.AllCenterLine = F5.CheckBox5.Checked
        bKanwa1 = F5.CheckBox6.Checked
        bKanwa2 = F5.CheckBox7.Checked
        bCalcul = F5.CheckBox8.Checked
        Mw.DetailCross = F5.CheckBox9.Checked
        ' The ten lines are, in order: CheckBox1, CheckBox2, the text of TextBox1, then CheckBox3
        ' to CheckBox9. CStr writes each check state as "True" or "False".
        File.WriteAllLines(sFilePathD3, {CStr(F5.CheckBox1.Checked), CStr(F5.CheckBox2.Checked), F5.TextBox1.Text,
            CStr(F5.CheckBox3.Checked), CStr(F5.CheckBox4.Checked), CStr(F5.CheckBox5.Checked), CStr(F5.CheckBox6.Checked),
            CStr(F5.CheckBox7.Checked), CStr(F5.CheckBox8.Checked), CStr(F5.CheckBox9.Checked)}, System.Text.Encoding.Default)
        ' Index 0 gives −1, and indexes 1 and 2 give 1 and 2, the only values that EnshyoSenMake
        ' acts on.
        iKnwBldng = If(ComboBox1.SelectedIndex = 0, -1, ComboBox1.SelectedIndex)
        sLowBldH = Val(TextBox1.Text)
        ' The centre line is rebuilt with the new settings before EnshyoSenMake reads it.
        Mw.CenterLineMake()
        Mw.EnshyoSenMake()
        '警告で止まった場合は中心線が空のまま
        Return stLineC(0).stPoint.ptX <> 0
    End Function

    ''' <summary>
    ''' Jw_cadに出力：JWC_TEMP.TXTを書き換えて終了し、Jw_cadに読み戻させる。
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' The steps run in a fixed order: settings and offsets, then TextOprtn and TextOut, then
        ' Close. Nothing is written when RunSetting returns False.
        If Not RunSetting() Then Exit Sub
        Tw.TextOprtn()
        Tw.TextOut()
        Close()
    End Sub

    ''' <summary>
    ''' AutoCADに出力：起動中のAutoCADの図面に描く。
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ' AutoCAD output follows the same settings step, but the form stays open afterwards.
        If Not RunSetting() Then Exit Sub
        Tw.AcadOut()
    End Sub

    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        ' Checked gives mode 1 and unchecked gives mode 0. All three workers get the same value,
        ' so they stay in step.
        Dim Mode As Integer = If(RadioButton2.Checked, 1, 0)
        Mw.RinchiMode = Mode : Tw.RinchiMode = Mode : Pbd.RinchiMode = Mode
        ViewRefresh()
    End Sub

    ''' <summary>
    ''' 削除：建物とポイントを消し、ポイント入力から始める。
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        ' Single points at (0, 0) make ViewRefresh see no building, so OpnFlg drops to 0.
        stPolyLine1 = New Hairetsu.Point(0) {}
        stPolyLine2 = New Hairetsu.Point(0) {}
        Pnts.Clear()
        ' Index −1 is the same call that ButtonSet makes once the picked points have been used.
        Pbd.PointMake(0, 0, -1)
        ViewRefresh()
    End Sub

    ''' <summary>
    ''' ポイント入力：クリック位置に一番近い線の端点を取る。
    ''' </summary>
    Private Sub PictureBox1_MouseClick(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseClick
        Dim X, Y, SX, SY As Double
        Dim Pnt As Hairetsu.Point, MinD As Double = Double.MaxValue
        Pbd.Henkan(e.X, e.Y, X, Y)
        ' The nearest endpoint is found by squared distance, which gives the same order as the
        ' true distance without a square root. On a tie the first endpoint found is kept, because
        ' the test is strict.
        For Each Ln In stLine
            For Each P In {Ln.stPoint, Ln.enPoint}
                Dim D As Double = (P.ptX - X) ^ 2 + (P.ptY - Y) ^ 2
                If D < MinD Then MinD = D : Pnt = P
            Next
        Next
        ' When no endpoint is closer than Double.MaxValue, Pnt keeps its default (0, 0) and is
        ' still added.
        Pnts.Add(Pnt)
        Pbd.HenkanR(Pnt.ptX, Pnt.ptY, SX, SY)
        ' Pnts.Count − 1 is the index of the point just added.
        Pbd.PointMake(SX, SY, Pnts.Count - 1)
        Pbd.LineWrite()
    End Sub

    ''' <summary>
    ''' 建物１・２（隣地モードでは境界線）に設定：交差する図形は受け付けない。
    ''' </summary>
    Private Sub ButtonSet_Click(sender As Object, e As EventArgs) Handles Button10.Click, Button11.Click
        Dim Bld As Hairetsu.Point()
        ' Both sides of And are evaluated. Only Button11 in RinchiMode 1 takes the open-boundary
        ' path.
        If sender Is Button11 And Mw.RinchiMode = 1 Then
            '境界線は最後の点が最初の点と同じ場合のみ閉じる
            Bld = Pnts.ToArray()
            ' OrElse skips CrosChck when fewer than two points are picked. The open boundary keeps
            ' the points exactly as given.
            If Pnts.Count < 2 OrElse Not CrosChck(PolyToLineC(Bld)) Then Bld = Nothing
        Else
            ' The first point is appended so the outline closes. Points A, B and C become A, B, C,
            ' A.
            Bld = Pnts.Concat({Pnts.FirstOrDefault}).ToArray()
            ' A closed outline needs three points, and OrElse skips CrosChck for fewer. The
            ' crossing check runs on the picked points without the appended copy.
            If Pnts.Count < 3 OrElse Not CrosChck(PolyToLine(Pnts.ToArray())) Then Bld = Nothing
        End If
        If Bld Is Nothing Then
            MessageBox.Show("交差しているか点が足りないため設定できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Button10 sets building 1 and Button11 sets building 2.
        If sender Is Button10 Then stPolyLine1 = Bld Else stPolyLine2 = Bld
        Pnts.Clear()
        Pbd.PointMake(0, 0, -1)
        ViewRefresh()
    End Sub

    ''' <summary>
    ''' 建物１と２を入れ替える。
    ''' </summary>
    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        ' Only the array references are swapped. ViewRefresh then recomputes with the roles
        ' exchanged, which the warnings in EnshyoSenMake suggest as a remedy.
        Dim Tmp = stPolyLine1
        stPolyLine1 = stPolyLine2
        stPolyLine2 = Tmp
        ViewRefresh()
    End Sub
End Class

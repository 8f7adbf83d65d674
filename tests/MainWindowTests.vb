Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' 主画面（Form1）：JWC_TEMP.TXTの読込と表示、描画設定（Form5）、ポイント入力・入替・隣地モード・高さ入力。
''' </summary>
Public Class MainWindowTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random temporary directory; xUnit builds a new instance per test, so
    ''' the constructor and Dispose bracket every test.
    ''' </summary>
    ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ReadOnly OldDir As String = Directory.GetCurrentDirectory()
    Dim F As Form1
    Dim Shown As List(Of String)

    Public Sub New()
        Directory.CreateDirectory(Dir)
        ' Making it the current directory keeps the form's JWC_TEMP.TXT in the temporary
        ' directory, where Output reads it.
        Directory.SetCurrentDirectory(Dir)
        bKanwa1 = False : bKanwa2 = False : bCalcul = False : bEdgeArc = False
    End Sub

    Sub Open(Sample As String)
        ' The sample must be in place before Form1 is shown, because showing the form loads it and
        ' reports what it found.
        WriteJwcTemp(Dir, Sample)
        F = New Form1
        Shown = WithDialogsClosed(Sub() F.Show())
        ' Settings are pointed at a file in the temporary directory only after Show; the ten
        ' default values use text height 500.
        sFilePathD3 = Path.Combine(Dir, "DrawSet.txt")
        Settings("False", "False", "500", "False", "False", "False", "False", "False", "False", "False")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        F?.Dispose()
        Directory.SetCurrentDirectory(OldDir)
        ' The old directory is restored first, because a directory that is still current can
        ' refuse deletion.
        Directory.Delete(Dir, True)
    End Sub

    Sub Settings(ParamArray v() As String)
        File.WriteAllLines(sFilePathD3, v)
    End Sub

    'Form5が開いたらedit(Form5)を行い、完了（Button1）を押す。ほかのメッセージは閉じる
    Function Run(Btn As Button, Optional edit As Action(Of Form5) = Nothing) As List(Of String)
        ' Windows other than Form5 return False and are closed; a Form5 that is not yet visible
        ' returns True untouched; otherwise edit runs, Done is pressed, and the result is True
        ' only if Form5 is still open, as when its input was refused.
        Return WithDialogsClosed(Sub() Btn.PerformClick(),
            Function(M)
                Dim F5 = TryCast(M, Form5)
                If F5 Is Nothing Then Return False
                If Not F5.Visible Then Return True
                If edit IsNot Nothing Then edit(F5)
                F5.Button1.PerformClick()
                Return Not F5.IsDisposed AndAlso F5.Visible
            End Function)
    End Function

    Sub Click(x As Double, y As Double)
        Dim SX, SY As Double
        F.Pbd.HenkanR(x + 150, y - 150, SX, SY)
        ' OnMouseClick is protected, so it is called through reflection to give the picture box a
        ' left click at the converted pixel.
        GetType(Control).GetMethod("OnMouseClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(F.PictureBox1,
            {New MouseEventArgs(MouseButtons.Left, 1, CInt(SX), CInt(SY), 0)})
    End Sub

    Function Output() As String()
        Return File.ReadAllLines(Path.Combine(Dir, "JWC_TEMP.TXT"), System.Text.Encoding.Default)
    End Function

    <Fact>
    Sub Load_FindsBothRectanglesAndDrawsThem()
        Open("rectangles.txt")
        ' Both outlines come back closed, five points with the first repeated last, and OpnFlg is
        ' 2 after loading.
        Assert.Contains("閉じた領域が見つかりました。No.1" & vbCrLf & "変更する際は「削除」後にポイント入力から始めます。", Shown)
        Assert.Equal(5, stPolyLine1.Length)
        Assert.Equal(5, stPolyLine2.Length)
        Assert.Equal(stPolyLine1(0), stPolyLine1(4))
        Assert.Equal(2, F.Pbd.OpnFlg)
        Dim Bmp = CType(F.PictureBox1.Image, Drawing.Bitmap), Seen As New HashSet(Of Integer)
        ' Only every second pixel in each direction is sampled, which is enough to find each drawn
        ' colour.
        For x = 0 To Bmp.Width - 1 Step 2
            For y = 0 To Bmp.Height - 1 Step 2
                Seen.Add(Bmp.GetPixel(x, y).ToArgb())
            Next
        Next
        Assert.Contains(Drawing.Color.Blue.ToArgb(), Seen)
        Assert.Contains(Drawing.Color.Green.ToArgb(), Seen)
        Assert.Contains(Drawing.Color.Red.ToArgb(), Seen)
        Assert.StartsWith("縮尺 1/", F.Label1.Text)
    End Sub

    <Fact>
    Sub Settings_LoadAndAfterDoneReachOutputAndFile()
        Open("rectangles.txt")
        ' These are written after Open so that Form5 loads them when Button7 opens it.
        Settings("True", "False", "300", "True", "True", "False", "True", "False", "True", "False")
        Dim Before As String() = Nothing
        Run(F.Button7, Sub(F5)
                           ' Before records what Form5 showed; setting CheckBox7 flips only the
                           ' eighth saved value, from False to True.
                           Before = {F5.CheckBox1.Checked, F5.TextBox1.Text, F5.CheckBox3.Checked, F5.CheckBox6.Checked, F5.CheckBox8.Checked}.Select(Function(o) CStr(o)).ToArray()
                           F5.CheckBox7.Checked = True
                       End Sub)
        Assert.Equal({"True", "300", "True", "True", "True"}, Before)
        ' Done must carry the loaded checks into both Tw's flags and the shared ones, and 300 into
        ' sTextH.
        Assert.True(F.Tw.bCntrAnglWrite And F.Tw.bRikakDstWrite And F.Tw.bHojoSenWrite And bKanwa1 And bKanwa2 And bCalcul)
        Assert.Equal(300, sTextH)
        Assert.Equal({"True", "False", "300", "True", "True", "False", "True", "True", "True", "False"}, File.ReadAllLines(sFilePathD3))
        ' After Done the output file ends with a # line and the form is closed.
        Assert.Equal("#", Output().Last)
        Assert.True(F.IsDisposed)
    End Sub

    <Fact>
    Sub Settings_RinchiModeUnchecksEdgeArc_TextHeightRefused_CancelWritesNothing()
        Open("rectangles.txt")
        ' The second saved value is True, yet CheckBox2 is expected unchecked because RadioButton2
        ' is selected.
        Settings("False", "True", "500", "False", "False", "False", "False", "False", "False", "False")
        F.RadioButton2.Checked = True
        Dim EdgeArc As Boolean = True, Tries As Integer = 0
        Dim JwcBefore = Output()
        ' The first two Done clicks enter abc and then an empty height, and each is refused with
        ' the same message; the third press of Button6 is answered Yes at the confirmation, and
        ' any later Form5 is just closed.
        Dim Msgs = WithDialogsClosed(Sub() F.Button7.PerformClick(),
            Function(M)
                Dim F5 = TryCast(M, Form5)
                If F5 Is Nothing Then
                    '中止確認には「はい」
                    If M.Text <> "中止確認" Then Return False
                    M.DialogResult = DialogResult.Yes
                    Return True
                End If
                If Not F5.Visible Then Return True
                Tries += 1
                'メッセージが出るクリックはタイマーの外で
                If Tries = 1 Then EdgeArc = F5.CheckBox2.Checked : F5.TextBox1.Text = "abc" : F5.BeginInvoke(Sub() F5.Button1.PerformClick())
                If Tries = 2 Then F5.TextBox1.Text = "" : F5.BeginInvoke(Sub() F5.Button1.PerformClick())
                If Tries = 3 Then F5.BeginInvoke(Sub() F5.Button6.PerformClick())
                If Tries > 3 Then F5.Close()
                Return True
            End Function)
        Assert.False(EdgeArc)
        Assert.Equal(2, Msgs.Where(Function(s) s = "文字の高さを入力してください。").Count)
        ' Cancelling must leave both the settings file and JWC_TEMP.TXT untouched and keep the
        ' form open.
        Assert.Equal({"False", "True", "500", "False", "False", "False", "False", "False", "False", "False"}, File.ReadAllLines(sFilePathD3))
        Assert.Equal(JwcBefore, Output())
        Assert.False(F.IsDisposed)
    End Sub

    <Fact>
    Sub PointInput_ClicksBecomeBuilding1_SelfCrossingRefused_Swap()
        Open("rectangles.txt")
        Dim Bld2 = stPolyLine2
        F.Button9.PerformClick()
        Assert.Equal(0, F.Pbd.OpnFlg)
        '蝶形（交差）は受け付けず、点は残る
        For Each p In {(10000, 10000), (20000, 18000), (20000, 10000), (10000, 18000)} : Click(p.Item1, p.Item2) : Next
        Dim Msgs = WithDialogsClosed(Sub() F.Button10.PerformClick())
        Assert.Contains("交差しているか点が足りないため設定できません。", Msgs)
        Assert.Equal(4, F.Pnts.Count)
        F.Button9.PerformClick()
        ' This is a counterclockwise rectangle; the stored outline closes back on (10000,10000).
        For Each p In {(10000, 10000), (20000, 10000), (20000, 18000), (10000, 18000)} : Click(p.Item1, p.Item2) : Next
        F.Button10.PerformClick()
        Assert.Equal({10000.0, 20000, 20000, 10000, 10000}, stPolyLine1.Select(Function(p) p.ptX))
        Assert.Equal({10000.0, 10000, 18000, 18000, 10000}, stPolyLine1.Select(Function(p) p.ptY))
        Assert.Equal(1, F.Pbd.OpnFlg)
        ' stPolyLine2 is set back to the loaded building 2 so the swap can be checked against
        ' known arrays.
        stPolyLine2 = Bld2
        Dim Bld1 = stPolyLine1
        F.Button12.PerformClick()
        Assert.Equal(Bld2, stPolyLine1)
        Assert.Equal(Bld1, stPolyLine2)
    End Sub

    <Fact>
    Sub RinchiMode_OpenBoundaryGivesOnlyLeftLines_ClosedBoundarySetsRinchiFix()
        ' Bnd is a rectangle turned 30°: its first edge runs 6000 from (27000,10000) at 120°, and
        ' its second runs 8000 at 30°.
        Dim B1 = {(10000, 10000), (20000, 10000), (20000, 18000), (10000, 18000)}
        Dim Bnd = {(27000, 10000), (24000, 15196.1524), (30928.2032, 19196.1524), (33928.2032, 14000), (27000, 10000)}
        '閉じた境界（5点）の後に開いた境界（3点）を設定して出力、次に2点だけの真っ直ぐな境界で出力
        For Each Runs In {({5, 3}), ({2})}
            Open("angled30.txt")
            F.RadioButton2.Checked = True
            For Each n In Runs
                F.Button9.PerformClick()
                For Each p In B1 : Click(p.Item1, p.Item2) : Next
                F.Button10.PerformClick()
                For Each p In Bnd.Take(n) : Click(p.Item1, p.Item2) : Next
                F.Button11.PerformClick()
                ' RinchiFix is 1 only for the closed boundary.
                Assert.Equal(If(n = 5, 1, 0), RinchiFix)
            Next
            ' Clearing stLineER3 lets the Null check show the output never filled it.
            stLineER3 = Nothing
            Run(F.Button7)
            '境界の１辺目から建物側（左）へ3m・5m
            Dim A = Pt(27000, 10000), B = Pt(24000, 15196.1524)
            For Each s In {Tuple.Create(stLineEL3, 3000.0), Tuple.Create(stLineEL5, 5000.0)}
                ' SideDst is positive on the left of A→B; the direction (−3000, 5196) has its left
                ' side toward building 1.
                Assert.Contains(s.Item1, Function(l) Math.Abs(SideDst(l.stPoint, A, B) - s.Item2) < 1 And Math.Abs(SideDst(l.enPoint, A, B) - s.Item2) < 1)
            Next
            Assert.Null(stLineER3)
            '境界を中心線として書かない
            Assert.DoesNotContain(Output(), Function(s) s.StartsWith("27000 10000") Or s.StartsWith("24000 15196.1524"))
        Next
    End Sub

    <Fact>
    Sub ZoomAndPan_ScaleLabelAndViewFollowTheButtons()
        Open("rectangles.txt")
        Dim X0, Y0, X1, Y1, X2, Y2 As Double, Cx = F.PictureBox1.Width / 2, Cy = F.PictureBox1.Height / 2
        F.Pbd.HenkanR(stPolyLine1(0).ptX, stPolyLine1(0).ptY, X0, Y0)
        ' Button1 moves from 1/40 to 1/32, a 1.25× zoom, so the corner moves away from the picture
        ' centre.
        Assert.Equal("縮尺 1/40", F.Label1.Text)
        F.Button1.PerformClick()
        Assert.Equal("縮尺 1/32", F.Label1.Text)
        F.Pbd.HenkanR(stPolyLine1(0).ptX, stPolyLine1(0).ptY, X1, Y1)
        Assert.True(Math.Abs(X1 - Cx) > Math.Abs(X0 - Cx) And Math.Abs(Y1 - Cy) > Math.Abs(Y0 - Cy))
        F.Button4.PerformClick()
        F.Button5.PerformClick()
        ' Button4 then Button5 together shift the corner by +50 and −50 pixels.
        F.Pbd.HenkanR(stPolyLine1(0).ptX, stPolyLine1(0).ptY, X2, Y2)
        Assert.Equal(X1 + 50, X2, 0.5)
        Assert.Equal(Y1 - 50, Y2, 0.5)
    End Sub

    <Fact>
    Sub HeightEntries_ReachTheHeightRows()
        Open("rectangles.txt")
        Settings("False", "False", "500", "False", "False", "False", "False", "True", "True", "False")
        ' Index 2 of ComboBox1 ends up in iKnwBldng, and the height 3 becomes the first term of
        ' the h1 formula.
        F.ComboBox1.SelectedIndex = 2
        F.TextBox1.Text = "3"
        Run(F.Button7)
        Assert.Equal(2, iKnwBldng)
        Assert.Contains(Output(), Function(s) s.Contains("""h1:3+5+5√{1-("))
    End Sub
End Class

Imports System.IO

''' <summary>
''' TextWork.TextOut：計算結果を JWC_TEMP.TXT に書き戻す（Jw_cad が読み戻す）。
''' </summary>
Public Class TextOutTests

    ''' <summary>
    ''' Each call to Run refills this, and tests read it after Run returns.
    ''' </summary>
    Private Dialogs As List(Of String)

    ''' <summary>
    ''' 見本を TextIn で読み、中心線と延焼ラインを計算して TextOprtn・TextOut で書き戻した行を返す。
    ''' setup は計算の前に、tweak は計算の後に呼ぶ。
    ''' </summary>
    Private Function Run(sample As String, setup As Action(Of TextWork), Optional tweak As Action = Nothing) As String()
        ' Each run works on a copy in its own random temp folder, which is deleted after the
        ' output is read.
        Dim Dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Dir)
        WriteJwcTemp(Dir, sample)
        sFilePathJ = Path.Combine(Dir, "JWC_TEMP.TXT")
        ' These are shared module variables that keep their values between tests, so each run
        ' resets them before setup may change them.
        bKanwa1 = False : bKanwa2 = False : bCalcul = False : bEdgeArc = False : iKnwBldng = -1 : sLowBldH = 0
        Dim Tw As New TextWork, Mw As New ModelWork
        ' Setup runs before TextIn, so it can rewrite the sample file as well as set flags.
        setup?.Invoke(Tw)
        Dialogs = WithDialogsClosed(
            Sub()
                Tw.TextIn()
                ' The ranges read by TextIn are copied into stPolyLine1/2 before the calculations
                ' run.
                stPolyLine1 = stPolylineRng1
                stPolyLine2 = stPolylineRng2
                Mw.CenterLineMake()
                Mw.EnshyoSenMake()
                ' Tweak runs after the calculations and before output, so it can inspect or
                ' overwrite results such as stMinLng.
                tweak?.Invoke()
                ' The changed-setting variables are set equal to the current layer and type
                ' settings.
                sCngLayerG = sLayerG : sCngLayerY = sLayerY : iCngLnType = iLnType : iCngTxtType = iTxtType
                Tw.TextOprtn()
                Tw.TextOut()
            End Sub)
        Dim Lines = File.ReadAllLines(sFilePathJ)
        Directory.Delete(Dir, True)
        Return Lines
    End Function

    ''' <summary>x = X の縦の線の記録（x1 y1 x2 y2）があるか。</summary>
    Private Shared Function HasVertical(lines As String(), x As Double) As Boolean
        Return lines.Any(
            Function(l)
                ' A line with a leading space splits into an empty first token, so it fails both
                ' the numeric check and the count of four.
                Dim v = l.Split(" "c)
                ' Both x values must lie within 0.01 of X and the y values must differ, so a point
                ' or a horizontal segment does not count.
                Return v.Length = 4 AndAlso v.All(Function(s) IsNumeric(s)) AndAlso
                    Math.Abs(CDbl(v(0)) - x) < 0.01 AndAlso Math.Abs(CDbl(v(2)) - x) < 0.01 AndAlso CDbl(v(1)) <> CDbl(v(3))
            End Function)
    End Function

    <Fact>
    Sub TextOut_RectanglesGiveCentreAndFireSpreadLines()
        Dim Txt = Run("rectangles.txt", Nothing)
        ' Every dialog except "通知" must be the closed-region notice.
        Assert.All(Dialogs.Where(Function(d) d <> "通知"), Sub(d) Assert.StartsWith("閉じた領域が見つかりました", d))
        ' 先頭（見出し）行は落ち、選ばれた線と現在の設定は残る
        Assert.StartsWith("hs ", Txt(0))
        Assert.Contains(" 20000 10000 20000 18000", Txt)
        ' 中心線は線種6、寸法・延焼ラインの前に線種1、線色は元の設定へ戻す
        Dim iLt6 = Array.IndexOf(Txt, "lt6")
        Assert.True(iLt6 > 0)
        ' The three lines just before lt6 restore the layer group, layer and line colour.
        Assert.Equal({"lg0", "ly1", "lc2"}, Txt.Skip(iLt6 - 3).Take(3))
        ' 中心線（x = 22000）はどの片も、直前の線種が6
        Dim Rows = Enumerable.Range(0, Txt.Length).Where(Function(k) HasVertical({Txt(k)}, 22000)).ToList()
        Assert.True(Rows.Count >= 2)
        ' For each centre-line piece, the nearest earlier "lt" record must be lt6.
        Assert.All(Rows, Sub(k) Assert.Equal("lt6", Txt.Take(k).Last(Function(l) l.StartsWith("lt"))))
        Assert.Contains("lt1", Txt.Skip(iLt6))
        ' The last lc2 marks where the fire-spread section begins.
        Dim iLc = Array.LastIndexOf(Txt, "lc2")
        Assert.True(iLc > iLt6)
        Dim Tail = Txt.Skip(iLc).ToArray()
        ' These are 3 m and 5 m on each side of the centre line at x=22000: 22000∓3000 and
        ' 22000∓5000.
        For Each X In {19000, 17000, 25000, 27000}
            Assert.True(HasVertical(Tail, X), "延焼ライン x=" & X)
        Next
        Assert.Contains(Tail, Function(l) l.Contains("""1階の延焼ライン"))
        Assert.Contains(Tail, Function(l) l.Contains("""2階以上の延焼ライン"))
        Assert.Equal("#", Txt.Last())
        ' The "#" terminator appears once, as the last line.
        Assert.Equal(1, Txt.Count(Function(l) l.StartsWith("#")))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Sub TextOut_DimensionsOnlyWithRikakDstWrite(rikaku As Boolean)
        Dim Txt = Run("rectangles.txt", Sub(t) t.bRikakDstWrite = rikaku)
        ' 寸法線は中心線の各辺から両側へ、3 m と 5 m の二本
        Dim N3 = Txt.Count(Function(l) l.StartsWith("ch ") AndAlso l.EndsWith("""3,000"))
        Assert.Equal(rikaku, N3 >= 2)
        ' Every 3 m dimension has a matching 5 m one.
        Assert.Equal(N3, Txt.Count(Function(l) l.StartsWith("ch ") AndAlso l.EndsWith("""5,000")))
        ' "ci " records appear only when rikaku is set.
        Assert.Equal(rikaku, Txt.Any(Function(l) l.StartsWith("ci ")))
    End Sub

    <Theory>
    <InlineData(True, False, False)>
    <InlineData(False, True, False)>
    <InlineData(True, True, True)>
    Sub TextOut_FormulaRowsOnlyWithCalculAndKanwa(calcul As Boolean, kanwa As Boolean, rows As Boolean)
        ' The data shows formula rows only when both calcul and kanwa are True.
        Dim Txt = Run("rectangles.txt", Sub(t)
                                          bCalcul = calcul
                                          bKanwa1 = kanwa
                                      End Sub)
        Assert.Equal(rows, Txt.Any(Function(l) l.Contains("""d1:max{2.5,3*(1-0.000068*0^u2)}=3")))
        Assert.Equal(rows, Txt.Any(Function(l) l.Contains("""d1:max{ 4 ,5*(1-0.000068*0^u2)}=5")))
    End Sub

    ''' <summary>
    ''' 高さの行：iKnwBldng の側（1 は bKanwa1、2 は bKanwa2）だけ。軒高5未満は +5、5以上は +10。
    ''' 中心線から建物までが 5 m を超えると N/A。
    ''' </summary>
    <Theory>
    <InlineData(1, 1, 3.0, 2000, "h1:3+5+5√{1-(2/5)^u2}=12.583")>
    <InlineData(2, 2, 5.0, 2000, "h1:5+10+5√{1-(2/5)^u2}=19.583")>
    <InlineData(1, 1, 6.0, 6000, "h1:6+10+5√{1-(6/5)^u2}=N/A（延焼範囲外）")>
    <InlineData(1, 2, 3.0, 2000, "")>
    <InlineData(2, 1, 3.0, 2000, "")>
    Sub TextOut_HeightRows(knw As Integer, side As Integer, lowH As Double, minLng As Double, row As String)
        ' Side selects which kanwa flag is on, and knw must match it for any row to appear.
        Dim Txt = Run("rectangles.txt", Sub(t)
                                          bCalcul = True
                                          bKanwa1 = side = 1
                                          bKanwa2 = side = 2
                                          iKnwBldng = knw
                                          sLowBldH = lowH
                                      End Sub,
                                      Sub()
                                          ' This sample yields a minimum distance of 2000, which
                                          ' is then replaced; with 6000, 6/5 > 1 gives N/A, and
                                          ' with 2000, 5√(1-0.16) ≈ 4.583, so 3+5+4.583 = 12.583.
                                          Assert.Equal(2000, stMinLng(0), 3)
                                          stMinLng(0) = minLng
                                      End Sub)
        ' Height rows are recognised by the "√{" in their formula.
        Dim Rows = Txt.Where(Function(l) l.Contains("√{")).ToList()
        If row = "" Then
            Assert.Empty(Rows)
        Else
            Assert.Contains(Rows, Function(l) l.EndsWith("""" & row))
        End If
    End Sub

    ''' <summary>外壁が左右対称に傾き、延長の交点(24000, 30000)から二等分線が真下へ向くときも、なす角の円弧は線の向き（270°）のまわり。</summary>
    <Fact>
    Sub TextOut_AngleMarkOfBisectorStraightDown()
        Dim Txt = Run("angled30.txt", Sub(t)
                                         t.bCntrAnglWrite = True
                                         ' The first eight lines are kept and two quadrilaterals
                                         ' are appended; their inner walls,
                                         ' (19000,10000)-(21000,18000) and
                                         ' (29000,10000)-(27000,18000), rise 4 per 1 and meet when
                                         ' extended at (24000, 30000).
                                         File.WriteAllLines(sFilePathJ, File.ReadAllLines(sFilePathJ).Take(8).Concat({
                                            " 10000 10000 19000 10000", " 19000 10000 21000 18000", " 21000 18000 10000 18000", " 10000 18000 10000 10000",
                                            " 29000 10000 38000 10000", " 38000 10000 38000 18000", " 38000 18000 27000 18000", " 27000 18000 29000 10000", "#"}))
                                     End Sub)
        ' Single requires exactly one arc centred on that intersection.
        Dim Arc = Txt.Single(Function(l) l.StartsWith("ci 24000 30000 ")).Split(" "c)
        ' The fifth and sixth tokens are averaged, and the arc must be centred on 270°.
        Assert.Equal(270, (CDbl(Arc(4)) + CDbl(Arc(5))) / 2, 6)
    End Sub

    ''' <summary>角度の印は bCntrAnglWrite、補助線（線色・線種9）は bHojoSenWrite のときだけ。</summary>
    <Theory>
    <InlineData(False, False)>
    <InlineData(True, False)>
    <InlineData(False, True)>
    Sub TextOut_AngleMarksAndAuxiliaryLines(angl As Boolean, hojo As Boolean)
        Dim Txt = Run("angled30.txt", Sub(t)
                                        t.bCntrAnglWrite = angl
                                        t.bHojoSenWrite = hojo
                                    End Sub)
        ' With angle marks on, exactly two 15° labels are expected.
        Assert.Equal(If(angl, 2, 0), Txt.Count(Function(l) l.StartsWith("ch ") AndAlso l.EndsWith("""15°")))
        Dim iLc9 = Array.IndexOf(Txt, "lc9")
        Assert.Equal(hojo, iLc9 >= 0)
        If hojo Then
            ' The auxiliary section is lc9, then lt9, then a four-number line record.
            Assert.Equal("lt9", Txt(iLc9 + 1))
            Assert.Matches("^[-0-9.]+ [-0-9.]+ [-0-9.]+ [-0-9.]+$", Txt(iLc9 + 2))
        End If
    End Sub

End Class

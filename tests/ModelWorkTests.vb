''' <summary>
''' ModelWork.CenterLineMake（外壁間の中心線）と、それを使うEnshyoSenMake（延焼ライン）。
''' </summary>
Public Class ModelWorkTests

    Shared Function Segs() As List(Of Hairetsu.Line)
        ' Row 0 of stCenterLine holds the segments; slots whose start x is 0 are treated as empty
        ' and dropped.
        Return Enumerable.Range(0, stCenterLine.GetLength(1)).Select(Function(j) stCenterLine(0, j)).Where(Function(l) l.stPoint.ptX <> 0).ToList()
    End Function

    Shared Function Reset() As ModelWork
        bKanwa1 = False : bKanwa2 = False : bEdgeArc = False : iKnwBldng = -1
        Return New ModelWork
    End Function

    <Fact>
    Sub FacingRectangles_MidLineAndFireLinesAt3And5m()
        Dim Mw = Reset()
        stPolyLine1 = Rect(1000, 1000, 11000, 11000)
        stPolyLine2 = Rect(15000, 1000, 25000, 11000)
        ' The walls face each other across a 4000 gap, so the centre line is x = 13000, and
        ' RoupFlg 0 marks an open chain.
        Mw.CenterLineMake()
        Dim C = Segs()
        Assert.Equal(0, RoupFlg)
        Assert.Equal(13000, MinDstPnt.ptX, 6)
        '中央の線、北向き（建物１が左）、続いた折線で5m離れた点まで
        Assert.All(C, Sub(l) Assert.True(Math.Abs(l.stPoint.ptX - 13000) < 0.000001 And Math.Abs(l.enPoint.ptX - 13000) < 0.000001 And l.enPoint.ptY > l.stPoint.ptY))
        For j = 1 To C.Count - 1 : Assert.Equal(0, Dst(C(j - 1).enPoint, C(j).stPoint), 6) : Next
        ' The corners are 2000 from the centre line, so points stay within 5 m down to 1000 −
        ' √(5000² − 2000²) ≈ −3582.6 and up to about 15582.6.
        Assert.True(C(0).stPoint.ptY <= 1000 - Math.Sqrt(5000 ^ 2 - 2000 ^ 2) And C.Last.enPoint.ptY >= 11000 + Math.Sqrt(5000 ^ 2 - 2000 ^ 2))
        ' stPolyLineC is the same chain as points, so it has one more entry than there are
        ' segments.
        Assert.Equal(C.Count, stPolyLineC.Length - 1)

        Mw.EnshyoSenMake()
        ' There is one line per centre segment: 10000 and 8000 on building 1's side, 16000 and
        ' 18000 on building 2's.
        For Each s In {Tuple.Create(stLineEL3, 10000.0), Tuple.Create(stLineEL5, 8000.0), Tuple.Create(stLineER3, 16000.0), Tuple.Create(stLineER5, 18000.0)}
            Assert.Equal(C.Count, s.Item1.Length)
            Assert.All(s.Item1, Sub(l) Assert.True(Math.Abs(l.stPoint.ptX - s.Item2) < 0.01 And Math.Abs(l.enPoint.ptX - s.Item2) < 0.01))
        Next
    End Sub

    <Fact>
    Sub Building1TurnedBy30_DistancesFollowAngleRule()
        Dim Mw = Reset()
        bKanwa1 = True
        ' Building 1 is turned 30°, so its walls run at 30° and 120°; building 2 is tall enough to
        ' face all of it.
        stPolyLine1 = Rect(1000, 1000, 11000, 11000, 30)
        stPolyLine2 = Rect(15000, -5000, 25000, 17000)
        Mw.CenterLineMake()
        Mw.EnshyoSenMake()
        Dim Seen As New List(Of Double)
        For a = 0 To UBound(stLineC)
            '中心線の向きと建物１の外壁（30°と120°）のなす角の小さい方
            Dim l = stLineC(a), d = Math.Atan2(l.enPoint.ptY - l.stPoint.ptY, l.enPoint.ptX - l.stPoint.ptX) * 180 / Math.PI
            ' Atan(|tan|) folds a difference into 0..90°; for a northward segment d = 90 gives 60°
            ' to the 30° wall and 30° to the 120° wall, so θ = 30.
            Dim th = {30.0, 120.0}.Min(Function(w) Math.Atan(Math.Abs(Math.Tan((d - w) * Math.PI / 180))) * 180 / Math.PI)
            Assert.Equal(th, MinAng1(a), 1)
            'θは0.1°に丸めて使われる（差は2mm未満）
            Assert.InRange(dKanwDst1_3(a) - Math.Max(2500, 3000 * (1 - 0.000068 * th ^ 2)), -2, 2)
            Assert.InRange(dKanwDst1_5(a) - Math.Max(4000, 5000 * (1 - 0.000068 * th ^ 2)), -2, 2)
            ' bKanwa2 is off, so building 2's distance stays 3000.
            Assert.Equal(3000, dKanwDst2_3(a))
            Seen.Add(Math.Round(dKanwDst1_3(a), 1))
        Next
        '外壁と外壁の二等分線：30°の外壁には30°（2.8164m, 4.694m）、120°の外壁には15°
        Assert.Contains(2816.4, Seen)
        ' θ = 15 gives 3000 × 0.9847 = 2954.1.
        Assert.Contains(Math.Round(3000 * (1 - 0.000068 * 15 ^ 2), 1), Seen)
    End Sub

    <Fact>
    Sub EdgeArc_FirstSegmentHasNoPreviousOne_FireLinesStartAtTheirDistance()
        Dim Mw = Reset()
        ' With bEdgeArc on, the first fire lines sit exactly their distance from stLineC(0),
        ' positive on its left: 3 m and 5 m for building 1, −3 m and −5 m for building 2.
        bEdgeArc = True
        '見本 angled30.txt の建物
        stPolyLine1 = Rect(10000, 10000, 20000, 18000)
        stPolyLine2 = Poly(0, 0, 0, 27000, 10000, 33928.2032, 14000, 30928.2032, 19196.1524, 24000, 15196.1524)
        Mw.CenterLineMake()
        Mw.EnshyoSenMake()
        Dim C0 = stLineC(0)
        For Each s In {Tuple.Create(stLineEL3, 3000.0), Tuple.Create(stLineEL5, 5000.0), Tuple.Create(stLineER3, -3000.0), Tuple.Create(stLineER5, -5000.0)}
            Assert.Equal(s.Item2, SideDst(s.Item1(0).stPoint, C0.stPoint, C0.enPoint), 3)
            Assert.Equal(s.Item2, SideDst(s.Item1(0).enPoint, C0.stPoint, C0.enPoint), 3)
        Next
    End Sub

    <Fact>
    Sub CornersFacingDiagonally_OneStraightPieceIsSplitForEnshyoSenMake()
        Dim Mw = Reset()
        stPolyLine1 = Rect(1000, 1000, 11000, 11000)
        ' The nearest corners are 7000√2 ≈ 9899 apart, under 10 m, and their midpoint
        ' (14500,14500) gives x + y = 29000.
        stPolyLine2 = Rect(18000, 18000, 28000, 28000)
        Mw.CenterLineMake()
        '角(11000, 11000)と角(18000, 18000)の垂直二等分線 x + y = 29000 だけが5mの範囲に入る
        Dim C = Segs()
        Assert.Equal(2, C.Count)
        Assert.All(C, Sub(l) Assert.True(Math.Abs(l.stPoint.ptX + l.stPoint.ptY - 29000) < 0.001 And Math.Abs(l.enPoint.ptX + l.enPoint.ptY - 29000) < 0.001))
        Mw.EnshyoSenMake()
        For Each s In {Tuple.Create(stLineEL3, -3000.0), Tuple.Create(stLineER3, 3000.0), Tuple.Create(stLineER5, 5000.0)}
            ' Moving by d along the normal (1,1)/√2 changes x + y by d√2, so 3000 adds about
            ' 4242.6.
            Assert.All(s.Item1, Sub(l) Assert.Equal(29000 + s.Item2 * Math.Sqrt(2), l.stPoint.ptX + l.stPoint.ptY, 2))
        Next
    End Sub

    <Fact>
    Sub WallsAtAnAngle_BisectorWithAuxiliaryLinesAndHalfAngle()
        Dim Mw = Reset()
        stPolyLine1 = Rect(1000, 1000, 11000, 11000)
        ' Building 2's west wall meets building 1's east wall x = 11000 at an angle, and the mid
        ' angle expected below is 10°, half the leading 20.
        stPolyLine2 = Poly(20, 15000, 6000, 15000, 1000, 25000, 1000, 25000, 11000, 15000, 11000)
        Mw.DetailCross = True
        Mw.CenterLineMake()
        Dim n = stCenterLine.GetLength(1)
        ' With DetailCross set, each helper array has one column per centre-line column.
        For Each A As Array In {stHojoLine0, stHojoLine1, stHojoLine2, dMidAng}
            Assert.Equal(n, A.GetLength(1))
        Next
        Dim B = Enumerable.Range(0, n).Where(Function(j) dMidAng(0, j) <> 0).ToList()
        Assert.Equal(1, B.Count)
        Dim b0 = B(0), S = stCenterLine(0, b0)
        Assert.Equal(10 * Math.PI / 180, dMidAng(0, b0), 9)
        '建物２の西の外壁（回した外形の3点目→0点目）と建物１の東の外壁 x = 11000
        Dim W2a = stPolyLine2(3), W2b = stPolyLine2(0)
        For Each q In {S.stPoint, S.enPoint}
            ' A bisector point is equally far from both walls, so its signed distance to building
            ' 2's wall equals its x − 11000 from building 1's wall.
            Assert.Equal(q.ptX - 11000, SideDst(q, W2b, W2a), 5)
        Next
        '外壁の延長の交点Pから二等分線に沿って中心線へ
        Dim P = stHojoLine0(0, b0).stPoint
        Assert.Equal(11000, P.ptX, 6)
        Assert.Equal(0, SideDst(P, W2a, W2b), 6)
        Assert.Equal(P, stHojoLine1(0, b0).enPoint)
        Assert.Equal(P, stHojoLine2(0, b0).enPoint)
        Assert.Equal(Pt(11000, 11000), stHojoLine1(0, b0).stPoint)
        Assert.Equal(W2a, stHojoLine2(0, b0).stPoint)
        Assert.Contains(stHojoLine0(0, b0).enPoint, {S.stPoint, S.enPoint})
        Assert.Equal(0, SideDst(stHojoLine0(0, b0).enPoint, S.stPoint, P), 6)
        '他の区間（角と外壁の曲線）は補助線なし
        Assert.Equal(n - 1, Enumerable.Range(0, n).Count(Function(j) stHojoLine0(0, j).stPoint.ptX = 0))
    End Sub

    <Fact>
    Sub CornerFacingWall_CurveOfShortSegments_ExactJunctionsWithDetailCross()
        Dim Mw = Reset()
        ' A square with half side h = 5000/√2 turned 45° about (6000,6000) has its corners 5000
        ' from the centre, so F is (11000,6000), 4000 from the wall x = 15000.
        Dim h = 5000 / Math.Sqrt(2)
        stPolyLine1 = Rect(6000 - h, 6000 - h, 6000 + h, 6000 + h, 45)
        stPolyLine2 = Rect(15000, -9000, 25000, 21000)
        Dim F = stPolyLine1.OrderBy(Function(p) p.ptX).Last   '右の角(11000, 6000)
        For Each Detail In {False, True}
            Mw.DetailCross = Detail
            Mw.CenterLineMake()
            '角(F)と外壁 x = 15000 から等距離の曲線は、角の両側の外壁の法線（±45°）の間
            Dim Curve = Segs().Where(Function(l) Math.Abs((l.stPoint.ptY + l.enPoint.ptY) / 2 - 6000) < (l.stPoint.ptX + l.enPoint.ptX) / 2 - 11000).ToList()
            Assert.True(Curve.Count >= 4)
            For Each l In Curve
                ' Every point after the first is as far from F as it is from the wall.
                If l.stPoint.ptY <> Curve(0).stPoint.ptY Then Assert.Equal(15000 - l.stPoint.ptX, Dst(l.stPoint, F), 6)
                Dim M = Pt((l.stPoint.ptX + l.enPoint.ptX) / 2, (l.stPoint.ptY + l.enPoint.ptY) / 2)
                ' A chord midpoint lies inside the curve, so it may be up to 25 closer to F than
                ' to the wall.
                Assert.InRange(Dst(M, F) - (15000 - M.ptX), -25, 1)
            Next
            '曲線と二等分線の継ぎ目：詳細ならちょうど法線上、そうでなければ刻み幅の内
            For Each p In {Curve.First.stPoint, Curve.Last.enPoint}
                ' Off is the distance from p to the nearer of the two 45° normals through F.
                Dim Off = Math.Abs(Math.Abs(p.ptY - F.ptY) - (p.ptX - F.ptX)) / Math.Sqrt(2)
                If Detail Then Assert.True(Off < 0.000001) Else Assert.InRange(Off, 0.000001, 100)
            Next
        Next
    End Sub

    <Fact>
    Sub SeparateCentreLines_OnlyTheNearestUnlessAllCenterLine()
        Dim Mw = Reset()
        '二つの塔のある建物１、建物２は上に：塔の間は5mを越えるので中心線が二つに分かれる
        stPolyLine1 = Poly(0, 0, 0, 1000, 1000, 31000, 1000, 31000, 11000, 26000, 11000, 26000, 3000, 6000, 3000, 6000, 11000, 1000, 11000)
        stPolyLine2 = Rect(1000, 14500, 31000, 21000)
        Assert.False(Mw.AllCenterLine)
        Mw.CenterLineMake()
        Dim One = Segs()
        ' By default only one side's line is kept, around tower centre x 3500 or 28500.
        Assert.True(One.All(Function(l) l.stPoint.ptX < 16000) Or One.All(Function(l) l.stPoint.ptX > 16000))
        Assert.Contains(MinDstPnt.ptX, {3500.0, 28500.0})
        Assert.DoesNotContain(stPolyLineC, Function(p) p.ptX = 0 And p.ptY = 0)

        Mw.AllCenterLine = True
        Mw.CenterLineMake()
        Dim All = Segs()
        ' Every column is now filled: the nearest chain comes first and unchanged, then the other
        ' one more than 5000 away, with a single (0,0) point separating them in stPolyLineC.
        Assert.Equal(stCenterLine.GetLength(1), All.Count)
        '初めは最短の中心線、続けてもう一つ（つながらない）
        Assert.Equal(One, All.Take(One.Count))
        Assert.True(All.Skip(One.Count).All(Function(l) (l.stPoint.ptX > 16000) <> (One(0).stPoint.ptX > 16000)))
        Assert.True(Dst(All(One.Count - 1).enPoint, All(One.Count).stPoint) > 5000)
        Assert.Equal(1, stPolyLineC.Count(Function(p) p.ptX = 0 And p.ptY = 0))
    End Sub

    <Fact>
    Sub EnclosedBuilding_ClosedChainSetsRoupFlg()
        Dim Mw = Reset()
        ' Building 1 lies inside building 2's outline, 3000 from each side, so the centre line
        ' closes on itself.
        stPolyLine1 = Rect(5000, 5000, 15000, 15000)
        stPolyLine2 = Poly(0, 0, 0, 2000, 2000, 2000, 18000, 18000, 18000, 18000, 2000)
        Mw.CenterLineMake()
        Dim C = Segs()
        Assert.Equal(1, RoupFlg)
        Assert.Equal(0, Dst(C(0).stPoint, C.Last.enPoint), 6)
        '建物１が左：建物１のまわりを左回り
        Assert.True(C.Sum(Function(l) l.stPoint.ptX * l.enPoint.ptY - l.enPoint.ptX * l.stPoint.ptY) > 0)
        Assert.All(C, Sub(l) Assert.InRange(SideDst(Pt(10000, 10000), l.stPoint, l.enPoint), 0, 1.0E+20))
    End Sub

    <Fact>
    Sub TouchingBuildings_NoCentreLine_EnshyoSenMakeWarnsAndStops()
        Dim Mw = Reset()
        stPolyLine1 = Rect(1000, 1000, 11000, 11000)
        ' The outlines share x = 11000, so no centre line exists; stLineEL3 is cleared so the Null
        ' check shows EnshyoSenMake stopped before filling it.
        stPolyLine2 = Rect(11000, 3000, 21000, 9000)
        Mw.CenterLineMake()
        Assert.Empty(Segs())
        stLineEL3 = Nothing
        Dim Shown = WithDialogsClosed(Sub() Mw.EnshyoSenMake())
        Assert.Contains("エラー通知", Shown)
        Assert.Contains(Shown, Function(s) s IsNot Nothing AndAlso s.Contains("特定することができません"))
        Assert.Null(stLineEL3)
    End Sub

    <Fact>
    Sub SiteBoundaryMode_FacingWallsAndClosedBoundary()
        Dim Mw = Reset()
        Mw.RinchiMode = 1
        stPolyLine1 = Rect(1000, 1000, 11000, 11000)
        '境界は東だけ3m、他は10m離れる
        stPolyLine2 = Rect(-9000, -9000, 14000, 21000)
        Mw.CenterLineMake()
        Assert.Equal(1, RinchiFix)
        Assert.Equal(4, stTjiLine2.Length)
        Assert.Equal(stPolyLine2(1), stTjiLine2(1).BaseLine.stPoint)
        ' ActiveLineBld1 is private, so it is read through reflection.
        Dim Act = CType(GetType(ModelWork).GetField("ActiveLineBld1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Mw), Hairetsu.Line())
        Assert.Equal(stTjiLine1.Length, Act.Length)
        '東の外壁（1）とその両端の外壁（0, 2）は境界に向き、西（3）は向かない
        Assert.Equal({True, True, True, False}, Act.Select(Function(l) l.stPoint.ptX <> 0).ToArray())
        Assert.Equal(stTjiLine1(1).BaseLine, Act(1))
        ' Dropping the repeated closing point leaves the boundary open, so RinchiFix falls to 0.
        stPolyLine2 = stPolyLine2.Take(4).ToArray()
        Mw.CenterLineMake()
        Assert.Equal(0, RinchiFix)
    End Sub
End Class

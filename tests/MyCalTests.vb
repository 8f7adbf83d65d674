''' <summary>
''' Hairetsu.MyCal：ChckWorkとEnshyoSenMakeが頼る約束（左右は歩く向きに見て、角度はx軸から反時計回り）。
''' </summary>
Public Class MyCalTests

    Shared ReadOnly PI As Double = Math.PI

    ''' <summary>
    ''' The lengths must match, then each value must agree to six decimal places.
    ''' </summary>
    Shared Sub Near(expected As Double(), actual As IEnumerable(Of Double))
        Assert.Equal(expected.Length, actual.Count)
        For i = 0 To expected.Length - 1 : Assert.Equal(expected(i), actual(i), 6) : Next
    End Sub

    Shared Sub Near(expected As Hairetsu.Point, actual As Hairetsu.Point)
        Near({expected.ptX, expected.ptY}, {actual.ptX, actual.ptY})
    End Sub

    Shared Function Lines(ParamArray c() As Double) As Hairetsu.Line()
        ' Coordinates are taken in x, y pairs; an odd trailing value is dropped by the integer
        ' division.
        Return ChckWork.PolyToLine(Enumerable.Range(0, c.Length \ 2).Select(Function(i) Pt(c(2 * i), c(2 * i + 1))).ToArray())
    End Function

    '交差：Sec2は接触も数え、Secは端点の一致だけを数えず、SecSは内部同士だけ。長さ0は交わらない。
    <Fact>
    Sub Crossings_TouchSharedEndZeroLengthAndParallel()
        ' All three checks run on the same eight numbers, two segments given end to end.
        Dim Jd = Function(s() As Double) New Boolean() {
            MyCal.JdgLineIntSec(s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7)),
            MyCal.JdgLineIntSec2(s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7)),
            MyCal.JdgLineIntSecS(s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7))}
        Assert.Equal({True, True, True}, Jd({0, 0, 10, 10, 0, 10, 10, 0}))      'X
        Assert.Equal({False, True, False}, Jd({0, 0, 10, 0, 10, 0, 10, 10}))    '隣り合う辺（端点を共有）
        Assert.Equal({True, True, False}, Jd({0, 0, 10, 0, 5, 0, 5, 10}))       'T（端点が他方の内部に乗る）
        Assert.Equal({False, False, False}, Jd({0, 0, 10, 0, 5, 1, 5, 10}))     '延長線上でだけ交わる
        Assert.Equal({False, False, False}, Jd({5, 0, 5, 0, 0, 0, 10, 0}))      '長さ0
        Assert.Equal({False, True, False}, Jd({0, 0, 10, 0, 5, 0, 15, 0}))      '一直線上の重なり
        ' A zero-length segment does not even contain its own point.
        Assert.False(MyCal.JdgLineSegPoint(5, 0, 5, 0, 5, 0))

        '交点は二度返り、平行なら線分1の終点と線分2の始点のまま
        Near({5, 5, 5, 5}, MyCal.LineIntSec(0, 0, 10, 10, 0, 10, 10, 0))
        ' The lines meet at (5,0), outside both segments, and that point is still returned.
        Near({5, 0, 5, 0}, MyCal.LineIntSec(0, 0, 1, 0, 5, 1, 5, 10))
        Near({10, 0, 20, 5}, MyCal.LineIntSec(0, 0, 10, 0, 20, 5, 30, 5))
        ' Opposite directions still count as parallel, while a rise of 0.01 over 10 does not.
        Assert.True(MyCal.JdgParallel(0, 0, 10, 0, 30, 5, 20, 5))
        Assert.False(MyCal.JdgParallel(0, 0, 10, 0, 0, 0, 10, 0.01))
        Assert.True(Double.IsNaN(MyCal.LineIntSecC(0, 0, 10, 0, 20, 5, 30, 5).ptX))
        Near(Pt(5, 0), MyCal.LineIntSecC(0, 0, 1, 0, 5, 1, 5, 10))

        'CrosChck：閉じた四角は隣り合う辺が端点を共有しても交差なし、蝶形は交差
        Assert.True(ChckWork.CrosChck(Lines(0, 0, 10, 0, 10, 10, 0, 10)))
        Assert.False(ChckWork.CrosChck(Lines(0, 0, 10, 10, 10, 0, 0, 10)))
    End Sub

    '投影：垂線の足は線分の外でも直線上に返り、線分上かどうかは端点を含めてJdgLineSegPointが決める
    <Fact>
    Sub Projections_FootOnLineAndSegmentTest()
        Near(Pt(5, 5), MyCal.NormalPntToSegLineC(0, 10, 0, 0, 10, 10))
        Dim F = MyCal.NormalPntToSegLineC(15, 3, 0, 0, 10, 0)
        Near(Pt(15, 0), F)
        Assert.False(MyCal.JdgLineSegPoint(F.ptX, F.ptY, 0, 0, 10, 0))
        Assert.True(MyCal.JdgLineSegPoint(10, 0, 0, 0, 10, 0))
        Assert.True(MyCal.JdgLineSegPoint(5, 5, 0, 0, 10, 10))
        ' A point 0.001 off the segment already counts as off it.
        Assert.False(MyCal.JdgLineSegPoint(5, 0.001, 0, 0, 10, 0))
    End Sub

    '平行移動：右は歩く向きの右（東向きなら南）、左はその逆。法線と単位ベクトルも同じ向き。
    <Fact>
    Sub Offsets_RightAndLeftAsSeenWalking()
        Near({0, -3, 10, -3}, MyCal.VecParaMoveRight(0, 0, 10, 0, 3))
        Near({0, 3, 10, 3}, MyCal.VecParaMoveLeft(0, 0, 10, 0, 3))
        ' (1,1)→(4,5) is (3,4) with length 5, giving (0.6, 0.8); the right normal turns it
        ' clockwise to (0.8, −0.6).
        Dim U = MyCal.AxisToUnitC(1, 1, 4, 5)
        Near({0.6, 0.8}, {U.amtX, U.amtY})
        Near({0.8, -0.6}, {MyCal.NormalVectorRC(U).amtX, MyCal.NormalVectorRC(U).amtY})
        Near({-0.8, 0.6}, {MyCal.NormalVectorLC(U).amtX, MyCal.NormalVectorLC(U).amtY})
        Near({0, 0}, {MyCal.AxisToUnitC(2, 2, 2, 2).amtX, MyCal.AxisToUnitC(2, 2, 2, 2).amtY})
        'ChckLine：右へ1000ずらすと、時計回りの外形は縮み、反時計回りは縮まない
        Assert.True(ChckWork.ChckLine(Lines(0, 0, 0, 5000, 5000, 5000, 5000, 0)))
        Assert.False(ChckWork.ChckLine(Lines(0, 0, 5000, 0, 5000, 5000, 0, 5000)))
    End Sub

    '角度：SegAngfrmOrgnは反時計回り0..2π、SegAngleは線分2の向きから線分1の向きへ反時計回り（左の点で>π）
    <Fact>
    Sub Angles_CounterClockwiseFromXAxisAndSegAngleSides()
        Near({0, PI / 2, PI, PI * 3 / 2}, {MyCal.SegAngfrmOrgn(1, 1, 2, 1), MyCal.SegAngfrmOrgn(0, 0, 0, 3),
                                          MyCal.SegAngfrmOrgn(0, 0, -1, 0), MyCal.SegAngfrmOrgn(0, 0, 0, -2)})
        ' Segment 2 points north, and turning counterclockwise from north to east is 3π/2, while
        ' from south to east it is π/2.
        Assert.Equal(PI * 3 / 2, MyCal.SegAngle(0, 0, 10, 0, 0, 0, 0, 5), 9)
        Assert.Equal(PI / 2, MyCal.SegAngle(0, 0, 10, 0, 0, 0, 0, -5), 9)
        'LinetoPolygonのinAngleは右側の角：左へ曲がる角は3π/2
        Dim Pg(2) As Hairetsu.Polygon
        ChckWork.LinetoPolygon(Lines(0, 0, 10, 0, 10, 10), Pg)
        Assert.Equal(PI * 3 / 2, Pg(1).inAngle, 9)
        'VctRotationCは反時計回り、WCは時計回り
        Dim V As New Hairetsu.Amount With {.amtX = 1, .amtY = 0}
        Near({0, 1}, {MyCal.VctRotationC(V, PI / 2).amtX, MyCal.VctRotationC(V, PI / 2).amtY})
        Near({0, -1}, {MyCal.VctRotationWC(V, PI / 2).amtX, MyCal.VctRotationWC(V, PI / 2).amtY})
        ' Angles 2π apart count as the same, but angles 0.01 apart do not.
        Assert.True(MyCal.JdgSameAngle(0.3, 0.3 + PI * 2))
        Assert.False(MyCal.JdgSameAngle(0.3, 0.31))
        Near({180, PI / 2}, {MyCal.RadToDeg(PI), MyCal.DegToRad(90)})
    End Sub

    '隣地モード：SegAngleの票で境界の向きが決まり、どちらの順で入れても建物１が境界の左に来て、3mの線は境界と建物の間
    <Fact>
    Sub Angles_SiteBoundaryVoteKeepsBuilding1OnTheLeft()
        For Each Rev In {False, True}
            bKanwa1 = False : bKanwa2 = False : bEdgeArc = False
            Dim Mw As New ModelWork With {.RinchiMode = 1}
            stPolyLine1 = {Pt(1000, 1000), Pt(11000, 1000), Pt(11000, 11000), Pt(1000, 11000), Pt(1000, 1000)}
            ' The open boundary runs up x = 16000 and along y = 17000, so the 3 m lines sit at
            ' 13000 and 14000 whichever way the points are given.
            stPolyLine2 = {Pt(16000, -5000), Pt(16000, 17000), Pt(-5000, 17000)}
            If Rev Then stPolyLine2 = stPolyLine2.Reverse().ToArray()
            Mw.CenterLineMake()
            Mw.EnshyoSenMake()
            Assert.Equal(2, stLineEL3.Length)
            Near({13000, 13000, 14000, 14000}, {stLineEL3(0).stPoint.ptX, stLineEL3(0).enPoint.ptX, stLineEL3(1).stPoint.ptY, stLineEL3(1).enPoint.ptY})
        Next
    End Sub

    '円弧の交点：両方の弧（端点を結ぶπ以下の側、向きは問わない）に乗る交点を二度返し、なければ0
    <Fact>
    Sub ArcCrossings_PointOnBothArcsOrZeros()
        ' (0,3000) and (3000,0) lie on the radius-3000 circle about the origin, whose height at x
        ' = 2000 is H = √5000000 ≈ 2236.07.
        Dim H As Double = Math.Sqrt(3000 ^ 2 - 2000 ^ 2)
        Near({2000, H, 2000, H}, MyCal.ArcIntSec(0, 3000, 3000, 0, 1000, 0, 4000, 3000, 3000, 3000, 4000, 0))
        ' Swapping both arcs' end points gives the same crossing, so direction does not matter.
        Near({2000, H, 2000, H}, MyCal.ArcIntSec(3000, 0, 0, 3000, 4000, 3000, 1000, 0, 3000, 3000, 4000, 0))
        ' Mirrored below the x axis, the crossing is at −H.
        Near({2000, -H, 2000, -H}, MyCal.ArcIntSec(0, -3000, 3000, 0, 1000, 0, 4000, -3000, 3000, 3000, 4000, 0))
        ' Moving the second arc 3000 further away leaves no crossing, so all four values are 0.
        Near({0, 0, 0, 0}, MyCal.ArcIntSec(0, 3000, 3000, 0, 1000, 0, 7000, 3000, 3000, 3000, 7000, 0))
        '円と線分：弧と線分の両方に乗る点
        Near({4, 3, 4, 3}, MyCal.ArcSegIntSec(5, 0, 0, 5, -10, 3, 10, 3, 5))
        Near({-4, 3, -4, 3}, MyCal.ArcSegIntSec(-5, 0, 0, 5, -10, 3, 10, 3, 5))
        ' y = 6 passes above the circle.
        Near({0, 0, 0, 0}, MyCal.ArcSegIntSec(5, 0, 0, 5, -10, 6, 10, 6, 5))
        ' A zero-length segment at (4,3) gives zeros even though the point lies on the circle.
        Near({0, 0, 0, 0}, MyCal.ArcSegIntSec(5, 0, 0, 5, 4, 3, 4, 3, 5))
    End Sub
End Class

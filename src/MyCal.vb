Namespace Global.Hairetsu

    ''' <summary>
    ''' 幾何計算。座標は図面の単位（mm）、y軸は上向き、角度はラジアンでx軸から反時計回り。
    ''' 左右は線分の始点から終点へ歩いて見た向き。長さ0の線分は交差せず、その上の点もない。
    ''' </summary>
    Public Module MyCal
        ''' <summary>VctRotationC/WC、NormalVectorLC/RCに渡す単位ベクトルの置き場（呼び出し側が使う）</summary>
        Public Vector As Amount

        '距離の許容（mm）と角度の許容（rad）
        Const Tol As Double = 0.000001, AngTol As Double = 0.000000001
        ''' <summary>
        ''' Math.Atan is not a constant expression, so π is held in a ReadOnly field set once when
        ''' the module initialises instead of in a Const. Every wrap into 0 to 2π below uses PI * 2.
        ''' </summary>
        ReadOnly PI As Double = Math.Atan(1) * 4

        Public Function DegToRad(dDeg As Double) As Double
            ' The multiplication runs before the division, so 180 gives PI exactly and 90 gives
            ' about 1.5708.
            Return dDeg * PI / 180
        End Function

        Public Function RadToDeg(dRad As Double) As Double
            ' This is the inverse of DegToRad. AcadOut uses it for angle labels, where PI / 6
            ' comes back as about 30.
            Return dRad * 180 / PI
        End Function

        ''' <summary>点1から点2へのベクトルのx軸からの角度（反時計回り、0以上2π未満）。長さ0は0。</summary>
        Public Function SegAngfrmOrgn(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
            ' Math.Atan2 returns a value from −π to π and returns 0 when both differences are 0,
            ' which is where the zero-length result of 0 comes from.
            Dim a As Double = Math.Atan2(y2 - y1, x2 - x1)
            ' Negative results move up by one full turn. Example: the direction (1, −1) goes from
            ' −π/4 to 7π/4.
            If a < 0 Then a = a + PI * 2
            ' Adding 2π to a tiny negative angle can round to exactly 2π, so that case is reset to
            ' 0 to keep the result below 2π.
            If a >= PI * 2 Then a = 0
            Return a
        End Function

        ''' <summary>
        ''' 線分1（1→2）の向きから線分2（3→4）の向きまでを時計回りに測った角度（0以上2π未満）、
        ''' つまり線分2の角度から線分1の角度まで反時計回り。線分2の向きが線分1の左ならπより大きい。
        ''' </summary>
        Public Function SegAngle(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                 x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Double
            Dim a As Double = SegAngfrmOrgn(x1, y1, x2, y2) - SegAngfrmOrgn(x3, y3, x4, y4)
            If a < 0 Then a = a + PI * 2
            Return a
        End Function

        ''' <summary>二つの角度が2πの倍数を除いて等しいか</summary>
        Public Function JdgSameAngle(a1 As Double, a2 As Double) As Boolean
            ' Mod on Doubles keeps the fractional remainder, so the difference is folded into 0 to
            ' 2π before the test. Example: 0.1 and 0.1 + 2π give d close to 0.
            Dim d As Double = Math.Abs(a1 - a2) Mod (PI * 2)
            ' Both ends of the folded range count as equal, so a difference just under a full
            ' turn, such as 2π − 1E-10, also returns True.
            Return d < AngTol Or PI * 2 - d < AngTol
        End Function

        ''' <summary>点1から点2への単位ベクトル。長さ0なら(0, 0)。</summary>
        Public Function AxisToUnitC(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Amount
            Dim l As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            ' When l is 0, the implicit return value is never written, so its default comes back
            ' with both components 0. ArcSegIntSec relies on this by testing for exactly (0, 0).
            If l > 0 Then
                AxisToUnitC.amtX = (x2 - x1) / l
                AxisToUnitC.amtY = (y2 - y1) / l
            End If
        End Function

        ''' <summary>左の法線（反時計回りに90°）</summary>
        Public Function NormalVectorLC(v As Amount) As Amount
            ' A quarter turn counterclockwise maps (x, y) to (−y, x). Example: (1, 0) becomes (0,
            ' 1).
            NormalVectorLC.amtX = -v.amtY
            NormalVectorLC.amtY = v.amtX
        End Function

        ''' <summary>右の法線（時計回りに90°）</summary>
        Public Function NormalVectorRC(v As Amount) As Amount
            ' A quarter turn clockwise maps (x, y) to (y, −x). Example: (1, 0) becomes (0, −1),
            ' the side to the right of an eastward walk.
            NormalVectorRC.amtX = v.amtY
            NormalVectorRC.amtY = -v.amtX
        End Function

        ''' <summary>反時計回りにang回したベクトル</summary>
        Public Function VctRotationC(v As Amount, ang As Double) As Amount
            ' This is the standard 2D rotation. Example: (1, 0) turned by π/2 gives (cos π/2, sin
            ' π/2), which is (0, 1) up to rounding.
            VctRotationC.amtX = v.amtX * Math.Cos(ang) - v.amtY * Math.Sin(ang)
            VctRotationC.amtY = v.amtX * Math.Sin(ang) + v.amtY * Math.Cos(ang)
        End Function

        ''' <summary>時計回りにang回したベクトル</summary>
        Public Function VctRotationWC(v As Amount, ang As Double) As Amount
            ' Rotating counterclockwise by −ang equals rotating clockwise by ang, so one formula
            ' serves both directions.
            Return VctRotationC(v, -ang)
        End Function

        ''' <summary>線分を右へdst平行移動した{始点X, 始点Y, 終点X, 終点Y}</summary>
        Public Function VecParaMoveRight(x1 As Double, y1 As Double, x2 As Double, y2 As Double, dst As Double) As Double()
            ' The right normal of the unit direction gives the offset direction. A zero-length
            ' segment gives a (0, 0) normal and comes back unmoved.
            Dim n As Amount = NormalVectorRC(AxisToUnitC(x1, y1, x2, y2))
            ' The same offset is added to both ends, so the copy keeps its length and direction.
            ' Example: (0, 0)-(10, 0) with dst 2 has right normal (0, −1) and gives {0, −2, 10,
            ' −2}. A negative dst moves the copy left, which VecParaMoveLeft relies on.
            Return {x1 + n.amtX * dst, y1 + n.amtY * dst, x2 + n.amtX * dst, y2 + n.amtY * dst}
        End Function

        ''' <summary>線分を左へdst平行移動した{始点X, 始点Y, 終点X, 終点Y}</summary>
        Public Function VecParaMoveLeft(x1 As Double, y1 As Double, x2 As Double, y2 As Double, dst As Double) As Double()
            Return VecParaMoveRight(x1, y1, x2, y2, -dst)
        End Function

        ''' <summary>点Pから点1-2を通る直線への垂線の足（線分の外でも返す）。長さ0なら点1。</summary>
        Public Function NormalPntToSegLineC(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Point
            Dim u As Amount = AxisToUnitC(x1, y1, x2, y2)
            ' t is the signed distance from point 1 along the line, found by projecting P − point
            ' 1 onto the unit direction. It is not clamped, so the foot can lie beyond either end.
            ' Example: P (3, 4) on the line (0, 0)-(10, 0) gives t 3 and foot (3, 0).
            Dim t As Double = (px - x1) * u.amtX + (py - y1) * u.amtY
            NormalPntToSegLineC.ptX = x1 + u.amtX * t
            NormalPntToSegLineC.ptY = y1 + u.amtY * t
        End Function

        ''' <summary>点Pが線分1-2の上（端点を含む、Tolの許容）にあるか。長さ0の線分ではFalse。</summary>
        Public Function JdgLineSegPoint(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
            Dim l As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            ' A segment of length Tol or less rejects every point.
            If l <= Tol Then Return False
            ' t is the projection of P − point 1 onto the segment direction in distance units, so
            ' the range test compares it with the length l.
            Dim t As Double = ((px - x1) * (x2 - x1) + (py - y1) * (y2 - y1)) / l
            ' The perpendicular distance (Side) and the position along the segment get the same
            ' Tol slack, so end points count. Example: P (5, 5E-7) against (0, 0)-(10, 0) has Side
            ' 5E-7 and t 5, and returns True.
            Return Math.Abs(Side(px, py, x1, y1, x2, y2)) <= Tol And t >= -Tol And t <= l + Tol
        End Function

        ''' <summary>二つの線分の向きが平行（逆向きを含む）か。長さ0の線分は平行とみなす。</summary>
        Public Function JdgParallel(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                    x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            Dim u As Amount = AxisToUnitC(x1, y1, x2, y2), v As Amount = AxisToUnitC(x3, y3, x4, y4)
            ' The cross product of two unit vectors is the sine of the angle between them, so the
            ' test does not depend on scale, and opposite directions also give 0. A zero-length
            ' segment has a (0, 0) vector, which also gives a cross product of 0.
            Return Math.Abs(u.amtX * v.amtY - u.amtY * v.amtX) < AngTol
        End Function

        ''' <summary>
        ''' 線分が交わるか：内部同士の交差、または一方の端点が他方に乗る場合。端点同士が一致するだけ
        ''' （隣り合う辺）は数えない。平行・長さ0はFalse。
        ''' </summary>
        Public Function JdgLineIntSec(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                      x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            ' With bCol False, collinear overlaps never count here; only a single crossing or
            ' touching point does.
            If Not IntSecAll(x1, y1, x2, y2, x3, y3, x4, y4, False) Then Return False
            ' A shared end point rejects the pair. Example: (0, 0)-(10, 0) and (10, 0)-(10, 5)
            ' meet only at their shared end and return False. (0, 0)-(10, 0) and (5, 0)-(5, 5)
            ' touch mid-segment and return True.
            Return Not (Near(x1, y1, x3, y3) Or Near(x1, y1, x4, y4) Or Near(x2, y2, x3, y3) Or Near(x2, y2, x4, y4))
        End Function

        ''' <summary>線分が共有点を持つか（端点の接触、一直線上の重なりを含む）。長さ0はFalse。</summary>
        Public Function JdgLineIntSec2(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                       x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            Return IntSecAll(x1, y1, x2, y2, x3, y3, x4, y4, True)
        End Function

        ''' <summary>線分が内部同士で交差するか（端点で接するだけ、平行、長さ0はFalse）</summary>
        Public Function JdgLineIntSecS(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                       x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Boolean
            If Not IntSecAll(x1, y1, x2, y2, x3, y3, x4, y4, False) Then Return False
            ' Every end point must lie more than Tol from the other segment's line, which removes
            ' T-contacts and end-to-end joins. Example: (0, 0)-(10, 0) and (5, 0)-(5, 5) fail
            ' because (5, 0) has Side 0.
            Return Math.Abs(Side(x3, y3, x1, y1, x2, y2)) > Tol And Math.Abs(Side(x4, y4, x1, y1, x2, y2)) > Tol And
                   Math.Abs(Side(x1, y1, x3, y3, x4, y4)) > Tol And Math.Abs(Side(x2, y2, x3, y3, x4, y4)) > Tol
        End Function

        ''' <summary>点1-2と点3-4を通る二直線の交点。平行（長さ0を含む）ならNaN。</summary>
        Public Function LineIntSecC(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                    x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Point
            ' cr is the unnormalised cross product of the two directions and is the denominator of
            ' the solution below.
            Dim cr As Double = (x2 - x1) * (y4 - y3) - (y2 - y1) * (x4 - x3)
            ' Parallelism is judged on unit vectors with AngTol rather than by testing cr = 0, so
            ' the result does not depend on segment length. It also keeps the division below from
            ' running with cr 0.
            If JdgParallel(x1, y1, x2, y2, x3, y3, x4, y4) Then
                LineIntSecC.ptX = Double.NaN : LineIntSecC.ptY = Double.NaN
                Return LineIntSecC
            End If
            Dim t As Double = ((x3 - x1) * (y4 - y3) - (y3 - y1) * (x4 - x3)) / cr
            LineIntSecC.ptX = x1 + (x2 - x1) * t
            LineIntSecC.ptY = y1 + (y2 - y1) * t
        End Function

        ''' <summary>
        ''' {線分1の新しい終点X, Y, 線分2の新しい始点X, Y}：二直線の交点を二度。平行なら線分1の終点と
        ''' 線分2の始点をそのまま返す（つなぎ直さない）。
        ''' </summary>
        Public Function LineIntSec(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                   x3 As Double, y3 As Double, x4 As Double, y4 As Double) As Double()
            Dim p As Point = LineIntSecC(x1, y1, x2, y2, x3, y3, x4, y4)
            ' LineIntSecC sets both coordinates to NaN together, so checking X is enough.
            If Double.IsNaN(p.ptX) Then Return {x2, y2, x3, y3}
            ' The same point fills both pairs, so the end of segment 1 and the start of segment 2
            ' meet at the corner.
            Return {p.ptX, p.ptY, p.ptX, p.ptY}
        End Function

        ''' <summary>
        ''' 原点中心・半径r1の円と(kx, ky)中心・半径r2の円の交点のうち、原点まわりの弧a1→a2と
        ''' (kx, ky)まわりの弧b1→b2（いずれも端点を結ぶπ以下の側）の両方に乗るもの（なければ一つ目）を
        ''' {X, Y, X, Y}で返す。円が交わらなければ{0, 0, 0, 0}。
        ''' </summary>
        Public Function ArcIntSec(ax1 As Double, ay1 As Double, ax2 As Double, ay2 As Double,
                                  bx1 As Double, by1 As Double, bx2 As Double, by2 As Double,
                                  r1 As Double, r2 As Double, kx As Double, ky As Double) As Double()
            Dim d As Double = Math.Sqrt(kx ^ 2 + ky ^ 2)
            ' Concentric circles, circles farther apart than r1 + r2, and one circle inside the
            ' other all return a new four-element array of zeros.
            If d <= Tol Or d > r1 + r2 + Tol Or d < Math.Abs(r1 - r2) - Tol Then Return New Double(3) {}
            ' m is the distance from the origin along the line of centres to the common chord, and
            ' h is half the chord. Max(0, …) keeps a near-tangent case from taking the square root
            ' of a tiny negative. Example: r1 5, r2 5 and centre (6, 0) give d 6, m 3 and h 4.
            Dim m As Double = (r1 ^ 2 - r2 ^ 2 + d ^ 2) / (2 * d), h As Double = Math.Sqrt(Math.Max(0, r1 ^ 2 - m ^ 2))
            Dim Ps As New List(Of Point)
            ' s = 1 puts the point to the left of the direction from the origin to (kx, ky), and s
            ' = −1 puts it to the right, so Ps(0) is the left one. The example above gives (3, 4)
            ' and then (3, −4).
            For Each s As Integer In {1, -1}
                Ps.Add(New Point With {.ptX = (kx * m - ky * h * s) / d, .ptY = (ky * m + kx * h * s) / d})
            Next
            Return PickPnt(Ps, Function(p) OnArc(p.ptX, p.ptY, 0, 0, ax1, ay1, ax2, ay2) And OnArc(p.ptX, p.ptY, kx, ky, bx1, by1, bx2, by2))
        End Function

        ''' <summary>
        ''' 原点中心・半径rの円と線分s1→s2の直線の交点のうち、弧a1→a2（π以下の側）と線分の両方に
        ''' 乗るもの（なければ一つ目）を{X, Y, X, Y}で返す。交わらない・長さ0なら{0, 0, 0, 0}。
        ''' </summary>
        Public Function ArcSegIntSec(ax1 As Double, ay1 As Double, ax2 As Double, ay2 As Double,
                                     sx1 As Double, sy1 As Double, sx2 As Double, sy2 As Double, r As Double) As Double()
            Dim u As Amount = AxisToUnitC(sx1, sy1, sx2, sy2)
            ' AxisToUnitC returns exactly (0, 0) only for a zero-length segment, so the exact
            ' comparison is reliable here.
            If u.amtX = 0 And u.amtY = 0 Then Return New Double(3) {}
            Dim f As Point = NormalPntToSegLineC(0, 0, sx1, sy1, sx2, sy2)
            ' dd is r² minus the squared distance from the circle centre (the origin) to the line,
            ' which is the square of half the chord.
            Dim dd As Double = r ^ 2 - f.ptX ^ 2 - f.ptY ^ 2
            ' A line that misses the circle by a small amount is treated as tangent. dd is then
            ' clamped to 0, so both points become f.
            If dd < -Tol Then Return New Double(3) {}
            Dim h As Double = Math.Sqrt(Math.Max(0, dd)), Ps As New List(Of Point)
            ' s = −1 comes first, so Ps(0) lies back along the segment direction from f. Example:
            ' r 5 and (−10, 3)-(10, 3) give f (0, 3) and h 4, then (−4, 3) and (4, 3).
            For Each s As Integer In {-1, 1}
                Ps.Add(New Point With {.ptX = f.ptX + u.amtX * h * s, .ptY = f.ptY + u.amtY * h * s})
            Next
            ' The second test uses JdgLineSegPoint, so a point on the extended line but off the
            ' segment fails.
            Return PickPnt(Ps, Function(p) OnArc(p.ptX, p.ptY, 0, 0, ax1, ay1, ax2, ay2) And JdgLineSegPoint(p.ptX, p.ptY, sx1, sy1, sx2, sy2))
        End Function

        Private Function PickPnt(Ps As List(Of Point), Ok As Func(Of Point, Boolean)) As Double()
            ' Ps(1) is returned only when it passes and Ps(0) fails. When both fail, Ps(0) is
            ' returned anyway.
            Dim p As Point = If(Ok(Ps(0)) Or Not Ok(Ps(1)), Ps(0), Ps(1))
            Return {p.ptX, p.ptY, p.ptX, p.ptY}
        End Function

        '点Pが中心Cまわりで点1と点2の間（π以下の側、端を含む）の角度にあるか
        Private Function OnArc(px As Double, py As Double, cx As Double, cy As Double,
                               x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
            ' w is the counterclockwise sweep from point 1 to point 2 about C, and a is the
            ' counterclockwise sweep from point 1 to P, both from SegAngle.
            Dim w As Double = SegAngle(cx, cy, x2, y2, cx, cy, x1, y1), a As Double = SegAngle(cx, cy, px, py, cx, cy, x1, y1)
            ' In a single-line If, statements joined by a colon all belong to the Then part, so a
            ' is recomputed only when the arc is flipped. It then becomes the clockwise sweep from
            ' point 1 to P, to match w measured the other way.
            If w > PI Then w = PI * 2 - w : a = SegAngle(cx, cy, x1, y1, cx, cy, px, py)
            ' The second test accepts a P just short of point 1 across the wrap. Example: with
            ' point 1 at 0 and point 2 at π/2, w is π/2; P at π/4 gives a = π/4 and True, and P at
            ' π gives False.
            Return a <= w + AngTol Or a >= PI * 2 - AngTol
        End Function

        '点Pの直線1-2からの符号付き距離（左が正）。長さ0なら0。
        Private Function Side(px As Double, py As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
            Dim u As Amount = AxisToUnitC(x1, y1, x2, y2)
            ' This is the 2D cross product of the unit direction with P − point 1, positive on the
            ' left. Example: the line (0, 0)-(10, 0) and P (3, 2) give 2.
            Return u.amtX * (py - y1) - u.amtY * (px - x1)
        End Function

        Private Function Near(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
            Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2) <= Tol
        End Function

        '線分が共有点を持つか（端点の接触を含む）。bColは一直線上の重なりも数える。長さ0はFalse。
        Private Function IntSecAll(x1 As Double, y1 As Double, x2 As Double, y2 As Double,
                                   x3 As Double, y3 As Double, x4 As Double, y4 As Double, bCol As Boolean) As Boolean
            ' A segment with both ends within Tol returns False before any other test.
            If Near(x1, y1, x2, y2) Or Near(x3, y3, x4, y4) Then Return False
            If JdgParallel(x1, y1, x2, y2, x3, y3, x4, y4) Then
                ' Side of point 3 within Tol puts both segments on one line. They then overlap
                ' when point 3 or point 4 lies on segment 1, or when segment 2 covers segment 1,
                ' so that point 1 lies on segment 2.
                Return bCol AndAlso Math.Abs(Side(x3, y3, x1, y1, x2, y2)) <= Tol AndAlso
                    (JdgLineSegPoint(x3, y3, x1, y1, x2, y2) Or JdgLineSegPoint(x4, y4, x1, y1, x2, y2) Or JdgLineSegPoint(x1, y1, x3, y3, x4, y4))
            End If
            ' Non-parallel lines meet at exactly one point. The segments intersect only when that
            ' point lies on both within Tol, which includes end touches.
            Dim p As Point = LineIntSecC(x1, y1, x2, y2, x3, y3, x4, y4)
            Return JdgLineSegPoint(p.ptX, p.ptY, x1, y1, x2, y2) And JdgLineSegPoint(p.ptX, p.ptY, x3, y3, x4, y4)
        End Function

    End Module

End Namespace

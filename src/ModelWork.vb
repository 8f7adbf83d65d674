Option Strict Off
Option Explicit On

Partial Public Class ModelWork

	''' <summary>
	''' Only the value 1 switches CenterLineMake to boundary mode, where stPolyLine2 is treated as a
	''' site boundary; any other value builds the center line.
	''' </summary>
	Public Property RinchiMode As Integer = 0

	''' <summary>
	''' Indexed like Wall1 and Wall2: slot e holds the wall e only when that wall faces the traced
	''' center line or the boundary, and every other slot keeps its default value.
	''' </summary>
	Dim ActiveLineBld1() As Hairetsu.Line
	Dim ActiveLineBld2() As Hairetsu.Line

	''' <summary>
	''' The wall pair whose connecting segment won the shortest-distance search in CenterLineMake.
	''' </summary>
	Dim MinDstLineBld1 As Hairetsu.Line
	Dim MinDstLineBld2 As Hairetsu.Line

	Dim MinDstLineBld1b As Hairetsu.Line
	Dim MinDstLineBld2b As Hairetsu.Line

	''' <summary>
	''' Atan(1) is pi/4, so multiplying by 4 gives pi, about 3.14159.
	''' </summary>
	Dim PI As Double = Math.Atan(1) * 4

	''' <summary>
	''' 連続しない中心線がある場合に全て算出する（Form5のCheckBox5）。Offは最短距離を通る中心線だけ、
	''' Onは5mの範囲に入る中心線を全て、同じ行に続けて入れる。
	''' </summary>
	Public Property AllCenterLine As Boolean = False
	''' <summary>
	''' 中心線の交点を詳細に算出する（Form5のCheckBox9）。Onは中心線の折れ点を正確に求め、Offは刻み幅の精度。
	''' </summary>
	Public Property DetailCross As Boolean = False

	'中心線をたどる範囲（5m＋余裕）と刻み幅、許容するずれ
	Const Reach As Double = 5500, ChordTol As Double = 10
	''' <summary>
	''' Tracing step length, reset on each call to Min(100, D0 / 4); for example, a 200 gap gives a
	''' step of 50, so several steps fit across the narrowest gap.
	''' </summary>
	Dim Stp As Double = 100
	''' <summary>
	''' Segment arrays built from the two outlines; NearPnt callers such as ToCenter read them, so
	''' they must be set before any tracing.
	''' </summary>
	Dim Wall1() As Hairetsu.Line, Wall2() As Hairetsu.Line

	''' <summary>
	''' 建物１（stPolyLine1）と建物２（stPolyLine2）の外壁間の中心線を作る。MinDstLine/MinDstPnt、
	''' stCenterLine(0, 列)（建物１を左に見る向きの折線、5mの点を越えるまで）、stHojoLine0/1/2と
	''' dMidAng（角度のある外壁の二等分線）、RoupFlg、stTjiLine1/stTjiLine2、ActiveLineBld1/2、
	''' stPolyLineC（表示用の点列、(0,0)で区切る）を求める。RinchiMode 1 ではstPolyLine2を隣地境界とし、
	''' 中心線は作らずに建物１の対面する外壁とRinchiFixを求める。
	''' </summary>
	Public Sub CenterLineMake()
		Dim a As Integer, b As Integer, i As Integer, k As Integer, e As Integer
		Dim d As Double, D0 As Double = Double.MaxValue, Par As Boolean, BPar As Boolean
		Dim L As Hairetsu.Line, P As Hairetsu.Point, Q As Hairetsu.Point, G As Hairetsu.Point, F As Integer
		Wall1 = ChckWork.PolyToLineC(stPolyLine1)
		Wall2 = ChckWork.PolyToLineC(stPolyLine2)
		ReDim stTjiLine1(UBound(Wall1)), stTjiLine2(UBound(Wall2))
		ReDim ActiveLineBld1(UBound(Wall1)), ActiveLineBld2(UBound(Wall2))
		For e = 0 To UBound(Wall1) : stTjiLine1(e).BaseLine = Wall1(e) : Next
		For e = 0 To UBound(Wall2) : stTjiLine2(e).BaseLine = Wall2(e) : Next
		' Outputs are reset before any early Exit Sub, so a result from an earlier call never
		' survives into this one.
		ReDim stCenterLine(0, 0), stHojoLine0(0, 0), stHojoLine1(0, 0), stHojoLine2(0, 0), dMidAng(0, 0)
		stPolyLineC = New Hairetsu.Point(0) {}
		RoupFlg = 0
		RinchiFix = 0
		MinDstLine = Nothing
		MinDstPnt = Nothing

		'最短のつなぎ線（平行に向き合う外壁は重なりの中央）
		For a = 0 To UBound(Wall1)
			' A pair wins if it is shorter by more than 0.001; within that tolerance, a parallel
			' overlap replaces a non-parallel winner, so facing walls give the middle of their
			' overlap rather than a corner.
			For b = 0 To UBound(Wall2)
				L = SegSeg(Wall1(a), Wall2(b), Par)
				d = Math.Sqrt((L.stPoint.ptX - L.enPoint.ptX) ^ 2 + (L.stPoint.ptY - L.enPoint.ptY) ^ 2)
				If d < D0 - 0.001 Or (d < D0 + 0.001 And Par And Not BPar) Then
					D0 = d : BPar = Par : MinDstLine = L
					MinDstLineBld1 = Wall1(a) : MinDstLineBld2 = Wall2(b)
				End If
			Next
		Next
		' D0 is still MaxValue only if no pair was measured, and then nothing after this point is
		' computed.
		If D0 = Double.MaxValue Then Exit Sub
		MinDstPnt.ptX = (MinDstLine.stPoint.ptX + MinDstLine.enPoint.ptX) / 2
		MinDstPnt.ptY = (MinDstLine.stPoint.ptY + MinDstLine.enPoint.ptY) / 2
		Stp = Math.Min(100, D0 / 4)

		If RinchiMode = 1 Then
			'隣地境界：閉じていればRinchiFix = 1、境界から5m以内で最も近い建物１の外壁を対面とする
			If stPolyLine2(0).ptX = stPolyLine2(UBound(stPolyLine2)).ptX And stPolyLine2(0).ptY = stPolyLine2(UBound(stPolyLine2)).ptY Then RinchiFix = 1
			For e = 0 To UBound(Wall2)
				' Each boundary segment is sampled about every 100; for example, length 250 gives
				' i = 3 and t = 0, 1/3, 2/3, 1. Max(1, i) keeps a zero-length segment from
				' dividing by zero.
				i = CInt(Math.Ceiling(Math.Sqrt((Wall2(e).enPoint.ptX - Wall2(e).stPoint.ptX) ^ 2 + (Wall2(e).enPoint.ptY - Wall2(e).stPoint.ptY) ^ 2) / 100))
				For k = 0 To i
					P.ptX = Wall2(e).stPoint.ptX + (Wall2(e).enPoint.ptX - Wall2(e).stPoint.ptX) * k / Math.Max(1, i)
					P.ptY = Wall2(e).stPoint.ptY + (Wall2(e).enPoint.ptY - Wall2(e).stPoint.ptY) * k / Math.Max(1, i)
					If NearPnt(P, Wall1, Q, F) <= Reach Then MarkWall(F, Wall1, ActiveLineBld1)
				Next
			Next
			Exit Sub
		End If
		' A gap under 1 counts as touching, which also keeps Stp (D0 / 4) above zero.
		If D0 < 1 Then Exit Sub '接している（中心線なし）

		'種点：最短のつなぎ線の中点、全て算出する場合は各外壁の組の最短のつなぎ線の中点も
		Dim Seeds As New List(Of Hairetsu.Point) From {MinDstPnt}
		If AllCenterLine Then
			For a = 0 To UBound(Wall1)
				For b = 0 To UBound(Wall2)
					L = SegSeg(Wall1(a), Wall2(b), Par)
					P.ptX = (L.stPoint.ptX + L.enPoint.ptX) / 2 : P.ptY = (L.stPoint.ptY + L.enPoint.ptY) / 2
					d = Math.Sqrt((L.stPoint.ptX - L.enPoint.ptX) ^ 2 + (L.stPoint.ptY - L.enPoint.ptY) ^ 2) / 2
					' A pair's midpoint becomes a seed only if both outlines lie exactly half the
					' pair gap away from it (within 0.01), meaning no other wall is nearer, and
					' that half-gap is between 0.5 and Reach.
					If d >= 0.5 And d <= Reach AndAlso Math.Abs(NearPnt(P, Wall1, Q, F) - d) < 0.01 And Math.Abs(NearPnt(P, Wall2, Q, F) - d) < 0.01 Then Seeds.Add(P)
				Next
			Next
		End If

		Dim Raw As New List(Of Hairetsu.Point), Sg As New List(Of Hairetsu.Line), SgK As New List(Of Long), Pc As New List(Of Hairetsu.Point)
		For Each S As Hairetsu.Point In Seeds
			' A seed lying within one step of an already traced point would retrace the same line,
			' so it is skipped.
			If Raw.Exists(Function(Rp) Math.Sqrt((Rp.ptX - S.ptX) ^ 2 + (Rp.ptY - S.ptY) ^ 2) < Stp) Then Continue For
			'両方向にたどって一本の点列にする（建物１が左）
			Dim Fw As New List(Of Hairetsu.Point) From {S}, Bw As New List(Of Hairetsu.Point) From {S}
			Dim Cls As Boolean = TraceC(S, 1, Fw)
			' A closed loop already covers the whole line, so the backward trace is needed only
			' when the forward trace stays open.
			If Not Cls Then TraceC(S, -1, Bw)
			' RoupFlg reflects only the first line that produces segments.
			If Sg.Count = 0 Then RoupFlg = If(Cls, 1, 0)
			' Example: Bw = [S, b1, b2] and Fw = [S, f1] become [b2, b1, S, f1], with S kept once.
			Bw.Reverse() : Bw.AddRange(Fw.Skip(1))
			Dim C As List(Of Hairetsu.Point) = Bw, m As Integer = C.Count - 1
			If m < 1 Then Continue For
			Raw.AddRange(C)
			'各刻みの中点での最近要素の組、その外壁は中心線に向く
			Dim SM(m) As Hairetsu.Point, SK(m) As Long
			For i = 1 To m
				SM(i).ptX = (C(i - 1).ptX + C(i).ptX) / 2 : SM(i).ptY = (C(i - 1).ptY + C(i).ptY) / 2
				ToCenter(SM(i), G, SK(i))
				' The key splits back into the element of outline 1 (K \ 1000000) and the element
				' of outline 2 (K Mod 1000000).
				MarkWall(CInt(SK(i) \ 1000000), Wall1, ActiveLineBld1)
				MarkWall(CInt(SK(i) Mod 1000000), Wall2, ActiveLineBld2)
			Next
			'閉じた中心線は折れ点から始める
			If Cls Then
				' k is the first step after which the key changes, or 0 if it never does. A closed
				' trace ends with C(m) = C(0) = S. For example, with m = 6 and k = 2, C becomes
				' C2..C5 followed by C0..C2, and SM and SK are rotated the same way so that step 1
				' is the old step k + 1.
				k = Enumerable.Range(1, m - 1).FirstOrDefault(Function(j) SK(j) <> SK(j + 1))
				If k > 0 Then
					C = C.Skip(k).Take(m - k).Concat(C.Take(k + 1)).ToList()
					SM = SM.Skip(k + 1).Concat(SM.Skip(1).Take(k)).Prepend(SM(0)).ToArray()
					SK = SK.Skip(k + 1).Concat(SK.Skip(1).Take(k)).Prepend(0L).ToArray()
				End If
			End If
			'折れ点を詳細に求める
			If DetailCross Then
				For i = 1 To m - 1
					' Only vertices between steps with different keys move; DetailCross off keeps
					' them at step accuracy.
					If SK(i) <> SK(i + 1) Then C(i) = Junction(SM(i), SK(i), SM(i + 1))
				Next
			End If
			'同じ要素の組で、ずれが許容内の刻みをまとめて直線にする
			If Pc.Count > 0 Then Pc.Add(New Hairetsu.Point)
			a = 0
			For i = 1 To m
				' A run closes at the last step, when the next step's key differs from the run's
				' first step (a + 1), or when the chord from C(a) would pass more than ChordTol
				' from a point in between.
				If i = m OrElse SK(i + 1) <> SK(a + 1) OrElse Bends(C, a, i + 1) Then
					L.stPoint = C(a) : L.enPoint = C(i)
					If L.stPoint.ptX = 0 Then L.stPoint.ptX = 0.000000001 'X = 0は空きの印のため
					Sg.Add(L) : SgK.Add(SK(i))
					' The start point is written only at the beginning of a polyline, that is,
					' first or right after a separator.
					If Pc.Count = 0 OrElse Pc(Pc.Count - 1).ptX = 0 And Pc(Pc.Count - 1).ptY = 0 Then Pc.Add(L.stPoint)
					Pc.Add(C(i))
					a = i
				End If
			Next
			' With AllCenterLine off, Seeds holds only MinDstPnt.
			If Not AllCenterLine Then Exit For
		Next
		If Sg.Count = 0 Then Exit Sub
		If Sg.Count = 1 Then
			'EnshyoSenMakeは2本以上を前提にするので、1本の直線は中点で分ける
			L = Sg(0) : P.ptX = (L.stPoint.ptX + L.enPoint.ptX) / 2 : P.ptY = (L.stPoint.ptY + L.enPoint.ptY) / 2
			Sg(0) = New Hairetsu.Line With {.stPoint = L.stPoint, .enPoint = P}
			Sg.Add(New Hairetsu.Line With {.stPoint = P, .enPoint = L.enPoint}) : SgK.Add(SgK(0)) : Pc.Insert(1, P)
		End If

		k = Sg.Count - 1
		ReDim stCenterLine(0, k), stHojoLine0(0, k), stHojoLine1(0, k), stHojoLine2(0, k), dMidAng(0, k)
		stPolyLineC = Pc.ToArray()
		For b = 0 To k
			stCenterLine(0, b) = Sg(b)
			' Both keys must be odd, meaning edge interiors; a vertex on either side gives no
			' bisector data.
			a = CInt(SgK(b) \ 1000000) : i = CInt(SgK(b) Mod 1000000)
			If a Mod 2 = 0 Or i Mod 2 = 0 Then Continue For
			'角度のある外壁同士：外壁の延長の交点から二等分線、半角
			Dim W1 As Hairetsu.Line = Wall1(a \ 2), W2 As Hairetsu.Line = Wall2(i \ 2)
			Dim ux As Double = W1.enPoint.ptX - W1.stPoint.ptX, uy As Double = W1.enPoint.ptY - W1.stPoint.ptY
			Dim vx As Double = W2.enPoint.ptX - W2.stPoint.ptX, vy As Double = W2.enPoint.ptY - W2.stPoint.ptY
			Dim cr As Double = ux * vy - uy * vx
			' Parallel walls have no intersection point.
			If Math.Abs(cr) < 0.000000001 * Math.Sqrt((ux * ux + uy * uy) * (vx * vx + vy * vy)) Then Continue For
			' Solving W1.st + u·d on the line of W2 gives d = cross(W2.st − W1.st, v) / cross(u,
			' v).
			d = ((W2.stPoint.ptX - W1.stPoint.ptX) * vy - (W2.stPoint.ptY - W1.stPoint.ptY) * vx) / cr
			P.ptX = W1.stPoint.ptX + ux * d : P.ptY = W1.stPoint.ptY + uy * d
			stHojoLine1(0, b).stPoint = NearEnd(P, W1.stPoint, W1.enPoint) : stHojoLine1(0, b).enPoint = P
			stHojoLine2(0, b).stPoint = NearEnd(P, W2.stPoint, W2.enPoint) : stHojoLine2(0, b).enPoint = P
			stHojoLine0(0, b).stPoint = P : stHojoLine0(0, b).enPoint = NearEnd(P, Sg(b).stPoint, Sg(b).enPoint)
			Q.ptX = (Sg(b).stPoint.ptX + Sg(b).enPoint.ptX) / 2 : Q.ptY = (Sg(b).stPoint.ptY + Sg(b).enPoint.ptY) / 2
			' d is +1 when the segment midpoint projects the same way along both wall directions,
			' so Atan2 takes either the angle between u and v or its supplement (0..π), whichever
			' contains the segment; half of it is stored.
			d = Math.Sign((Q.ptX - P.ptX) * ux + (Q.ptY - P.ptY) * uy) * Math.Sign((Q.ptX - P.ptX) * vx + (Q.ptY - P.ptY) * vy)
			dMidAng(0, b) = Math.Atan2(Math.Abs(cr), d * (ux * vx + uy * vy)) / 2
		Next
	End Sub

	''' <summary>
	''' 外形線Wへの最短距離。Qに最近点、Fに最近要素（辺eの内部は2e+1、頂点vは2v、閉じた外形の終点は0）。
	''' </summary>
	Private Function NearPnt(P As Hairetsu.Point, W() As Hairetsu.Line, ByRef Q As Hairetsu.Point, ByRef F As Integer) As Double
		' Returns MaxValue, with Q and F untouched, when every segment has zero length.
		Dim e As Integer, n As Integer = UBound(W), t As Double, dx As Double, dy As Double, d As Double
		NearPnt = Double.MaxValue
		For e = 0 To n
			dx = W(e).enPoint.ptX - W(e).stPoint.ptX : dy = W(e).enPoint.ptY - W(e).stPoint.ptY
			If dx = 0 And dy = 0 Then Continue For
			' t is the projection parameter, clamped to the segment (0 at the start, 1 at the
			' end).
			t = Math.Max(0, Math.Min(1, ((P.ptX - W(e).stPoint.ptX) * dx + (P.ptY - W(e).stPoint.ptY) * dy) / (dx * dx + dy * dy)))
			d = Math.Sqrt((W(e).stPoint.ptX + t * dx - P.ptX) ^ 2 + (W(e).stPoint.ptY + t * dy - P.ptY) ^ 2)
			'距離が同じ（継ぎ目の近く）なら辺の内部を取る
			If d < NearPnt - 0.000000001 Or (d < NearPnt + 0.000000001 And t > 0 And t < 1) Then
				NearPnt = d
				Q.ptX = W(e).stPoint.ptX + t * dx : Q.ptY = W(e).stPoint.ptY + t * dy
				' Example: with n = 3, the interior of edge 3 gives 7 and its start gives 6; its
				' end gives 8, or 0 when the outline closes, so that it matches the start of edge
				' 0.
				F = If(t = 0, 2 * e, If(t < 1, 2 * e + 1, If(e = n And W(n).enPoint.ptX = W(0).stPoint.ptX And W(n).enPoint.ptY = W(0).stPoint.ptY, 0, 2 * e + 2)))
			End If
		Next
	End Function

	''' <summary>
	''' 二つの線分の最短のつなぎ線（Aの点からBの点へ）。平行で重なる場合は重なりの中央で、Par = True。
	''' </summary>
	Private Function SegSeg(A As Hairetsu.Line, B As Hairetsu.Line, ByRef Par As Boolean) As Hairetsu.Line
		' Four endpoint-to-segment distances are compared, and the result always runs from A's
		' side to B's side.
		Dim Ps() As Hairetsu.Point = {A.stPoint, A.enPoint, B.stPoint, B.enPoint}, Q As Hairetsu.Point, F As Integer
		Dim i As Integer, d As Double, m As Double = Double.MaxValue
		For i = 0 To 3
			d = NearPnt(Ps(i), {If(i < 2, B, A)}, Q, F)
			If d < m Then
				m = d
				If i < 2 Then SegSeg.stPoint = Ps(i) : SegSeg.enPoint = Q Else SegSeg.stPoint = Q : SegSeg.enPoint = Ps(i)
			End If
		Next
		Dim ux As Double = A.enPoint.ptX - A.stPoint.ptX, uy As Double = A.enPoint.ptY - A.stPoint.ptY
		Dim vx As Double = B.enPoint.ptX - B.stPoint.ptX, vy As Double = B.enPoint.ptY - B.stPoint.ptY
		Dim uu As Double = ux * ux + uy * uy, t0 As Double, t1 As Double
		Par = False
		' The cross-product test is relative to the segment lengths. t0 and t1 place B's ends on
		' A's parameter. For example, t0 = 0.5 and t1 = 1.5 give an overlap of 0.5..1 and d =
		' 0.75; touching or disjoint overlaps keep the endpoint result.
		If uu > 0 And Math.Abs(ux * vy - uy * vx) < 0.000000001 * Math.Sqrt(uu * (vx * vx + vy * vy)) Then
			t0 = ((B.stPoint.ptX - A.stPoint.ptX) * ux + (B.stPoint.ptY - A.stPoint.ptY) * uy) / uu
			t1 = ((B.enPoint.ptX - A.stPoint.ptX) * ux + (B.enPoint.ptY - A.stPoint.ptY) * uy) / uu
			d = (Math.Max(0, Math.Min(t0, t1)) + Math.Min(1, Math.Max(t0, t1))) / 2
			If Math.Max(0, Math.Min(t0, t1)) < Math.Min(1, Math.Max(t0, t1)) Then
				Par = True
				SegSeg.stPoint.ptX = A.stPoint.ptX + ux * d : SegSeg.stPoint.ptY = A.stPoint.ptY + uy * d
				NearPnt(SegSeg.stPoint, {B}, SegSeg.enPoint, F)
			End If
		End If
	End Function

	''' <summary>
	''' Pを両外形から等距離の点へ寄せる（d1 - d2のニュートン法）。戻り値は距離、失敗は-1。
	''' Gはd1 - d2の勾配（建物２の側を向く）、Kは最近要素の組（建物１の要素×1000000＋建物２の要素）。
	''' </summary>
	Private Function ToCenter(ByRef P As Hairetsu.Point, ByRef G As Hairetsu.Point, ByRef K As Long) As Double
		Dim Q1 As Hairetsu.Point, Q2 As Hairetsu.Point, F1 As Integer, F2 As Integer, d1 As Double, d2 As Double, gg As Double, i As Integer
		' Each pass is a Newton step on d1 − d2 along G. Between the walls, the two unit vectors
		' point roughly opposite ways, so |G| is about 2 and a step moves about half the
		' imbalance.
		For i = 0 To 30
			d1 = NearPnt(P, Wall1, Q1, F1) : d2 = NearPnt(P, Wall2, Q2, F2)
			' A point on either outline cannot be centered.
			If d1 = 0 Or d2 = 0 Then Return -1
			G.ptX = (P.ptX - Q1.ptX) / d1 - (P.ptX - Q2.ptX) / d2
			G.ptY = (P.ptY - Q1.ptY) / d1 - (P.ptY - Q2.ptY) / d2
			gg = G.ptX ^ 2 + G.ptY ^ 2
			If gg < 0.000001 Then Return -1
			' K is set before the convergence test, so it always belongs to the final P.
			K = F1 * 1000000L + F2
			If Math.Abs(d1 - d2) < 0.000001 Then Return d1
			P.ptX -= (d1 - d2) * G.ptX / gg : P.ptY -= (d1 - d2) * G.ptY / gg
		Next
		Return -1
	End Function

	''' <summary>
	''' Sから中心線を刻み幅Stpでたどり、点をPsに足す。Dir = 1は建物１を左に見る向き、-1は逆。
	''' 距離がReachを越えるか、始点に戻るまで（戻ったらTrue、最後の点は始点）。
	''' </summary>
	Private Function TraceC(S As Hairetsu.Point, Dir As Integer, Ps As List(Of Hairetsu.Point)) As Boolean
		Dim P As Hairetsu.Point = S, N As Hairetsu.Point, G As Hairetsu.Point, K As Long, d As Double, i As Integer, tx As Double, ty As Double
		If ToCenter(P, G, K) < 0 Then Return False
		' 20000 steps caps the trace in case neither stop condition is met.
		For i = 1 To 20000
			d = Math.Sqrt(G.ptX ^ 2 + G.ptY ^ 2)
			' G turned a quarter turn (counterclockwise for Dir = 1) gives a direction along the
			' center line instead of across it.
			tx = -G.ptY / d * Dir : ty = G.ptX / d * Dir
			N.ptX = P.ptX + Stp * tx : N.ptY = P.ptY + Stp * ty
			d = ToCenter(N, G, K)
			' Stop if centering failed or pulled the point back behind P.
			If d < 0 OrElse (N.ptX - P.ptX) * tx + (N.ptY - P.ptY) * ty <= 0 Then Return False
			' After more than three steps, coming within 0.75 of a step of S closes the loop
			' exactly at S.
			If i > 3 And Math.Sqrt((N.ptX - S.ptX) ^ 2 + (N.ptY - S.ptY) ^ 2) < Stp * 0.75 Then Ps.Add(S) : Return True
			Ps.Add(N)
			If d > Reach Then Return False
			P = N
		Next
		Return False
	End Function

	''' <summary>
	''' 最近要素の組がKAの点Aと、違う組の点Bの間で、中心線が折れる点を二分法で求める。
	''' </summary>
	Private Function Junction(A As Hairetsu.Point, KA As Long, B As Hairetsu.Point) As Hairetsu.Point
		Dim M As Hairetsu.Point, G As Hairetsu.Point, K As Long, i As Integer
		' Forty halvings shrink the interval by a factor of 2^40.
		For i = 1 To 40
			M.ptX = (A.ptX + B.ptX) / 2 : M.ptY = (A.ptY + B.ptY) / 2
			If ToCenter(M, G, K) < 0 Then Exit For
			' M has already been moved onto the center line, so A and B stay on it.
			If K = KA Then A = M Else B = M
		Next
		Return M
	End Function

	''' <summary>
	''' 最近要素Fに関わる外壁（辺の内部ならその辺、頂点なら両側の辺）をActに入れる。
	''' </summary>
	Private Sub MarkWall(F As Integer, W() As Hairetsu.Line, Act() As Hairetsu.Line)
		' An odd F marks one edge; an even F marks vertex F \ 2 and its edges on both sides, with
		' F = 0 also wrapping to the last edge. For example, F = 6 marks edges 2 and 3;
		' out-of-range indices are dropped.
		For Each e As Integer In If(F Mod 2 = 1, {F \ 2}, {F \ 2 - 1, F \ 2, If(F = 0, UBound(W), -1)})
			If e >= 0 And e <= UBound(W) Then Act(e) = W(e)
		Next
	End Sub

	''' <summary>点列CのaとbをつなぐとC(a + 1)～C(b - 1)のどれかがChordTolより離れるときTrue</summary>
	Private Function Bends(C As List(Of Hairetsu.Point), a As Integer, b As Integer) As Boolean
		' When b = a + 1 the range is empty and the result is False.
		Return Enumerable.Range(a + 1, b - a - 1).Any(Function(j) LineDst(C(j), C(a), C(b)) > ChordTol)
	End Function

	''' <summary>点Pから点AとBを通る直線までの距離</summary>
	Private Function LineDst(P As Hairetsu.Point, A As Hairetsu.Point, B As Hairetsu.Point) As Double
		Dim l As Double = Math.Sqrt((B.ptX - A.ptX) ^ 2 + (B.ptY - A.ptY) ^ 2)
		If l = 0 Then Return Math.Sqrt((P.ptX - A.ptX) ^ 2 + (P.ptY - A.ptY) ^ 2)
		' The cross product divided by the base length gives the perpendicular distance.
		Return Math.Abs((B.ptX - A.ptX) * (P.ptY - A.ptY) - (B.ptY - A.ptY) * (P.ptX - A.ptX)) / l
	End Function

	''' <summary>AとBのうちPに近い方</summary>
	Private Function NearEnd(P As Hairetsu.Point, A As Hairetsu.Point, B As Hairetsu.Point) As Hairetsu.Point
		' A tie returns A.
		Return If((A.ptX - P.ptX) ^ 2 + (A.ptY - P.ptY) ^ 2 <= (B.ptX - P.ptX) ^ 2 + (B.ptY - P.ptY) ^ 2, A, B)
	End Function

End Class

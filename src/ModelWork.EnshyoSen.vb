Partial Public Class ModelWork

    ''' <summary>
    ''' Builds the centre line stLineC between the building outlines and, for each centre segment,
    ''' works out the angle-corrected 3 m and 5 m distances for each side. It then offsets stLineC
    ''' to the right (stLineER3, stLineER5, RinchiMode 0 only) and to the left (stLineEL3,
    ''' stLineEL5, RinchiMode 0 or 1), and trims the offsets where they cross, fold or meet at
    ''' corners. 3000 is the 3 m distance in drawing units. Results go to class fields. If no
    ''' centre-line row can be chosen, a warning is shown, the per-segment arrays are cleared, and
    ''' the method returns early. Any RinchiMode other than 0 or 1 stops after the distances.
    ''' </summary>
    Public Sub EnshyoSenMake()

        Dim stMinPnt(3) As Double '要素数は適宜設定
        ' These scratch values are shared by every section of the method, and the same name (cx1,
        ' x1, n, buf) means different things in different sections. Check what a section assigned
        ' before reading a value there.
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double, x3 As Double, y3 As Double,
            x4 As Double, y4 As Double, MidX As Double, MidY As Double, n As Integer,
            cx1 As Double, cy1 As Double, cx2 As Double, cy2 As Double, BldMidX As Double, BldMidY As Double,
            cx3 As Double, cy3 As Double, cx4 As Double, cy4 As Double, buf As Object,
            kx1 As Double, ky1 As Double, kx2 As Double, ky2 As Double, FallbackCnt As Integer,
            Gikakud As Double, Gikaksd As Double,
            CtrMidX As Double, CtrMidY As Double,
            MinVtxDst As Double, ax1 As Double, ay1 As Double

        ' In the cut passes these hold points relative to a centre vertex: dx1 to dy2 are segment
        ' a, and ex1, ey1 is the start of segment b − 1.
        Dim dx1 As Double, dy1 As Double, dx2 As Double, dy2 As Double, ex1 As Double, ey1 As Double
        ' iY serves both as a flag and as a fill index into TenKariSenLocal. a and b are also
        ' assigned outside their loops, for example a = SepY − 1 and b as a fill index.
        Dim ix As Integer, iY As Integer, b As Integer, a As Integer, c As Integer, e As Integer, h As Integer
        ' bm..an and ss..tt are the angular ranges around vertices a and b, and ii and ff are the
        ' angles of the returned points. All are in radians, made increasing by adding PI * 2.
        Dim bm As Double, an As Double, ss As Double, tt As Double, ii As Double, ff As Double
        Dim LenBld As Double, SegLen As Double, MinLng As Double
        ' bCdt and bCdt2 are the pass flags of the two trial-line tests. DstTmp holds one
        ' candidate point's X and Y, in slots 0 and 1 or in slots 2 and 3.
        Dim SegTmp(3) As Double, DstTmp(3) As Double, SegMin(3) As Double, bCdt As Boolean, bCdt2 As Boolean
        Dim ix1 As Double, iy1 As Double, ix2 As Double, iy2 As Double
        ' LinePnt keeps centre vertex b, so the fourth cut can move its points back out of that
        ' vertex's frame. KaiDst is the arc radius, 3000 or 5000.
        Dim LinePnt(1) As Double, KariLine(1) As Double, KaiDst As Single, MoveDst As Single
        ' The offset, crossing and arc calls fill this array from slot 0. Slots a call does not
        ' write keep the values of the previous fill, and a call that yields more than four values
        ' would run past the end.
        Dim TenKariSenLocal(3) As Double
        ' KariSen holds the nine trial lines from centre segment a to one building edge.
        Dim KariSen(8) As Line, crossline(3) As Line
        Dim cntRoof As New List(Of Integer) '寄棟屋根判定用
        Dim ang_mostIn As Double
        ' This local hides the Point array stPolyLine of the Common module. The corner tests below
        ' therefore read inAngle from this Polygon array, which ChckWork.LinetoPolygon fills.
        Dim stPolyLine() As Polygon

        ' DstKpsn is the small difference used in the degenerate branches of the ratio checks,
        ' 0.001 drawing units.
        Dim DstKpsn As Double = 0.001

        ' SepX, SepY and SepZ are reused in each section as upper bounds or counters, and are
        ' reassigned from UBound where a section needs them.
        Dim SepX As Integer, SepY As Integer, SepZ As Integer, iSepY As Integer, iSepZ As Integer

        ' MindistLine is set to 1000000 before the row scan, so the first qualifying row always
        ' takes it.
        Dim MinJointLine(3) As Double, MindistLine As Double, dist As Double

        Dim tmpD As Double
        ' Each CutNo holds the index where the cut found by its test ends, and 0 means no cut. 0
        ' cannot clash with a real index, because b starts at a + 2, so b − 1 is at least 1.
        Dim CutNo1 As Integer, CutNo2 As Integer, CutNo3 As Integer, CutNo4 As Integer

        '折線生成
        If RinchiMode = 1 Then
            ' Mode 1: the centre line is taken directly from building 2's polyline. Its direction
            ' is decided by a vote against building 1's vertices.
            Dim nsl2 As Integer = UBound(stPolyLine2)
            ' Here iSepZ is building 1's last index, for the nearest-vertex search. It is
            ' reassigned to building 2's after the vote.
            iSepZ = UBound(stPolyLine1)
            ' n collects the votes, one for each edge of building 2.
            n = 0
            ' Edges run only from point a to a + 1, so this polyline is treated as open: the last
            ' point is not joined back to the first.
            For a = 0 To nsl2 - 1
                ' Edge a runs from point a to point a + 1. A building 2 with a single point gives
                ' nsl2 = 0, so the vote loop does not run and n stays 0.
                x1 = stPolyLine2(a).ptX
                y1 = stPolyLine2(a).ptY
                x2 = stPolyLine2(a + 1).ptX
                y2 = stPolyLine2(a + 1).ptY
                ' The nearest building-1 vertex is searched for from the edge's midpoint.
                MidX = (x1 + x2) / 2
                MidY = (y1 + y2) / 2


                ' This is the start value for the nearest-vertex search. If no vertex of
                ' stPolyLine1 is closer than 1000000, ax1 and ay1 keep the previous edge's vertex,
                ' or 0, 0 before the first edge.
                MinVtxDst = 1000000
                For b = 0 To iSepZ
                    cx1 = stPolyLine1(b).ptX
                    cy1 = stPolyLine1(b).ptY

                    ' On equal distances the first vertex found is kept, because the test is
                    ' strict.
                    tmpD = Math.Sqrt((cx1 - MidX) ^ 2 + (cy1 - MidY) ^ 2)
                    If tmpD < MinVtxDst Then
                        MinVtxDst = tmpD
                        ax1 = cx1
                        ay1 = cy1
                    End If
                Next


                ' Each edge votes −1 or +1, depending on whether SegAngle from the edge to its
                ' nearest building-1 vertex is above PI. The sign of the total n decides the
                ' storage order below.
                Gikaksd = MyCal.SegAngle(x1, y1, x2, y2, x1, y1, ax1, ay1)
                ' For three edges with SegAngle 4.0, 1.0 and 5.0 radians, the votes are −1, +1 and
                ' −1. n ends at −1, and the point order is kept.
                If Gikaksd > PI Then
                    n = n - 1
                Else
                    n = n + 1
                End If
            Next
            '包含図形の判定
            iSepZ = UBound(stPolyLine2)
            ' One row, with one slot per edge. Building 2 has iSepZ + 1 points, so its iSepZ edges
            ' fill slots 0 to iSepZ − 1.
            ReDim stCenterLine(0, iSepZ - 1)
            ' stLineC receives the same segments as row 0 of stCenterLine. This mode runs no row
            ' search and does not set Dsd_i.
            ReDim stLineC(iSepZ - 1)
            ' A negative total keeps building 2's point order. Zero or a positive total takes the
            ' Else branch and reverses it.
            If n < 0 Then
                '逆順に配列を格納しないと外側判定がうまく行かない
                SepY = 0
                ' Forward copy: slot b holds the segment from point b to point b + 1.
                For b = 0 To iSepZ - 1
                    '外側線の頂点格納
                    cx1 = stPolyLine2(b).ptX
                    cy1 = stPolyLine2(b).ptY
                    cx2 = stPolyLine2(b + 1).ptX
                    cy2 = stPolyLine2(b + 1).ptY
                    ' Each segment is written to both arrays, so the two stay identical.
                    stCenterLine(0, b).stPoint.ptX = cx1
                    stCenterLine(0, b).stPoint.ptY = cy1
                    stCenterLine(0, b).enPoint.ptX = cx2
                    stCenterLine(0, b).enPoint.ptY = cy2

                    stLineC(b).stPoint.ptX = cx1
                    stLineC(b).stPoint.ptY = cy1
                    stLineC(b).enPoint.ptX = cx2
                    stLineC(b).enPoint.ptY = cy2
                Next

            Else
                ' SepY is reset before the reversed copy and then set again for each slot.
                SepY = 0
                For b = 0 To iSepZ - 1
                    ' SepY walks backward. With points 0..3 (iSepZ = 3), b = 0, 1 and 2 store 3→2,
                    ' 2→1 and 1→0. Each segment is flipped too, so the chain stays connected.
                    SepY = iSepZ - 1 - b

                    '外側線の頂点格納
                    cx1 = stPolyLine2(SepY + 1).ptX
                    cy1 = stPolyLine2(SepY + 1).ptY
                    cx2 = stPolyLine2(SepY).ptX
                    cy2 = stPolyLine2(SepY).ptY
                    ' In reversed order, slot b runs from point SepY + 1 back to point SepY.
                    stCenterLine(0, b).stPoint.ptX = cx1
                    stCenterLine(0, b).stPoint.ptY = cy1
                    stCenterLine(0, b).enPoint.ptX = cx2
                    stCenterLine(0, b).enPoint.ptY = cy2

                    stLineC(b).stPoint.ptX = cx1
                    stLineC(b).stPoint.ptY = cy1
                    stLineC(b).enPoint.ptX = cx2
                    stLineC(b).enPoint.ptY = cy2
                Next
            End If
        Else
            ' Row a of stCenterLine is a candidate centre line and column b is one of its edges.
            ' The rows are scanned to pick one row, Dsd_i.
            SepX = UBound(stCenterLine, 1) '建物間
            SepY = UBound(stCenterLine, 2) '建物辺
            ' These ReDims have no Preserve, so stMinLine and stMinLng start as zeros. A slot for
            ' which no link is found below keeps those zeros.
            ReDim stMinLine(SepY)
            ReDim stMinLng(SepY)
            ' stLineC gets one slot per column now. It is trimmed to the filled slots of the
            ' chosen row at the end of this branch.
            ReDim stLineC(SepY)

            'Z軸は3次元化の場合折線の直線数を入れる
            'Z軸を建物に沿って取ったときに一番短い辺（つなぎの可能性）をまずは求める

            '距離が一番短いつなぎ線（建物と交差判定する）を取得

            cx1 = MinDstLine.stPoint.ptX
            cy1 = MinDstLine.stPoint.ptY
            cx2 = MinDstLine.enPoint.ptX
            cy2 = MinDstLine.enPoint.ptY

            ' LenBld is the length of MinDstLine. One fifth of it is the accept radius below, so
            ' 4000 gives 800.
            LenBld = Math.Sqrt((cx1 - cx2) ^ 2 + (cy1 - cy2) ^ 2)

            ' iSepY starts at 0. If it is still 0 after the scan, the method takes the warning
            ' exit.
            MindistLine = 1000000
            iSepY = 0

            ' Each row is scanned on its own. ix and iY are cleared for each row, but dist and
            ' MindistLine are not.
            For a = 0 To SepX
                iY = 0
                ix = 0
                For b = 0 To SepY
                    'Z軸は建物間の直線
                    'Y軸はMin長が同じになって折り返している場合の判定
                    'X軸配列NO=0は建物間の近いほうの辺を各々格納して
                    '交差判定するがもう一つのMin長の同じ辺が逆を引いた場合判定がうまくできない
                    '②はその押えの判定用
                    cx1 = stCenterLine(a, b).stPoint.ptX
                    cy1 = stCenterLine(a, b).stPoint.ptY
                    cx2 = stCenterLine(a, b).enPoint.ptX
                    cy2 = stCenterLine(a, b).enPoint.ptY

                    'stCenterLineをクリヤーしているので空の間はジャンプする。？
                    If (stCenterLine(a, b).stPoint.ptX = 0) Then
                        Continue For
                    End If

                    ' ix counts the filled slots in the row, plus one more for each slot that
                    ' crosses MinDstLine. ix > 1 therefore needs either two filled slots or one
                    ' crossing slot.
                    ix = ix + 1

                    'イ　まずは建物との関係でつながり線に達するか
                    If MinDstLine.stPoint.ptX <> 0 Then
                        ' A slot that crosses MinDstLine adds a second count to ix and may mark
                        ' the row.
                        If MyCal.JdgLineIntSec2(MinDstLine.stPoint.ptX, MinDstLine.stPoint.ptY, MinDstLine.enPoint.ptX, MinDstLine.enPoint.ptY, cx1, cy1, cx2, cy2) Then
                            'ロ　次はつながり線と中心線の関係で判定してOKなら隙間とする
                            'At⑨Ｌ原点を求める
                            'つなぎの端部は中心線の端部と一致する可能性あり　→交差判定でなく平行判定
                            'At⑩端部が一致している場合は交点は発生しないためつなぎとの最小距離で求める
                            ix = ix + 1
                            ' These are the feet of MinDstLine's two ends on the slot. Each foot
                            ' is requested twice, once for its X and once for its Y.
                            MinJointLine(0) = MyCal.NormalPntToSegLineC(MinDstLine.stPoint.ptX, MinDstLine.stPoint.ptY, cx1, cy1, cx2, cy2).ptX
                            MinJointLine(1) = MyCal.NormalPntToSegLineC(MinDstLine.stPoint.ptX, MinDstLine.stPoint.ptY, cx1, cy1, cx2, cy2).ptY
                            MinJointLine(2) = MyCal.NormalPntToSegLineC(MinDstLine.enPoint.ptX, MinDstLine.enPoint.ptY, cx1, cy1, cx2, cy2).ptX
                            MinJointLine(3) = MyCal.NormalPntToSegLineC(MinDstLine.enPoint.ptX, MinDstLine.enPoint.ptY, cx1, cy1, cx2, cy2).ptY

                            ' A foot that falls outside the slot is replaced by 0, 0.
                            If Not MyCal.JdgLineSegPoint(MinJointLine(0), MinJointLine(1), cx1, cy1, cx2, cy2) Then
                                MinJointLine(0) = 0
                                MinJointLine(1) = 0
                            End If
                            'あれ中点から求めたら遠くならないか？
                            If Not MyCal.JdgLineSegPoint(MinJointLine(2), MinJointLine(3), cx1, cy1, cx2, cy2) Then
                                MinJointLine(2) = 0
                                MinJointLine(3) = 0
                            End If
                            'intSecが返してくる交点の配列番号は関連ないらしい
                            n = 0
                            ' Only the first two values are used, as the point where MinDstLine
                            ' meets this slot. SegTmp has four slots.
                            For Each buf In MyCal.LineIntSec(MinDstLine.stPoint.ptX, MinDstLine.stPoint.ptY, MinDstLine.enPoint.ptX, MinDstLine.enPoint.ptY, cx1, cy1, cx2, cy2)

                                ' buf comes back as Object and is converted to Double on
                                ' assignment.
                                SegTmp(n) = buf
                                n = n + 1
                            Next

                            ' dist is the distance from MinDstPnt to that meeting point. The row
                            ' is marked with iY = 1 when dist is under LenBld / 5.
                            dist = Math.Sqrt((MinDstPnt.ptX - SegTmp(0)) ^ 2 + (MinDstPnt.ptY - SegTmp(1)) ^ 2)
                            '判定はMin長に対して1/5程度あればよい
                            If dist < LenBld / 5.0 Then
                                '隙間合致無し→あればあれば内積で求めた点が求まる
                                iY = 1
                            End If
                        End If
                    Else
                        ' With MinDstLine unset, every filled slot marks the row and dist is 0.
                        ' The first row with two filled slots then wins, because a later row would
                        ' need a dist below 0 to replace it.
                        iY = 1
                        dist = 0.0
                    End If
                Next
                ' Rows with no filled slot are ignored. If rows 1 and 3 qualify with dist 300 and
                ' 120, row 3 replaces row 1. With equal dist the earlier row stays, because the
                ' replacing test is strict.
                If ix > 0 Then
                    SepZ = SepZ + 1
                    ' A row qualifies when ix > 1 and iY = 1, and iSepY counts the qualifying
                    ' rows. The dist compared here is the value last assigned while scanning.
                    If ix > 1 And iY = 1 Then
                        'iY = 1の要素が複数あるかどうか　複素の場合Minみつける
                        'Min長より大きければ置き換える
                        iSepY = iSepY + 1
                        'Min長と最小距離を求めたY軸番号を記録しておく
                        If MindistLine > dist Then
                            'Min線と最小距離を求めたY軸番号を記録しておく
                            MindistLine = dist

                            ' The qualifying row with the smallest dist so far becomes the chosen
                            ' row. A later row with a smaller dist replaces it, together with all
                            ' of stMinLine and stMinLng.
                            Dsd_i = a

                            'Min長初期化１メートル＋（ほぼ不可能値）をY軸上でイニシャルする
                            For b = 0 To SepY
                                ' MinLng is reset for each slot, so every slot keeps its own
                                ' shortest link. 1000000 stands for "no link found yet".
                                MinLng = 1000000
                                ' The chosen row's slots are read again, one per column b,
                                ' including any empty ones.
                                cx1 = stCenterLine(a, b).stPoint.ptX
                                cy1 = stCenterLine(a, b).stPoint.ptY
                                cx2 = stCenterLine(a, b).enPoint.ptX
                                cy2 = stCenterLine(a, b).enPoint.ptY

                                ' The unit vector passes through the shared MyCal.Vector, which
                                ' NormalVectorLC then reads.
                                MyCal.Vector.amtX = MyCal.AxisToUnitC(cx1, cy1, cx2, cy2).amtX
                                MyCal.Vector.amtY = MyCal.AxisToUnitC(cx1, cy1, cx2, cy2).amtY

                                ' These are the ends of the 1000-unit normals from both ends of
                                ' the centre segment. They are stored now because MyCal.Vector is
                                ' overwritten for each building edge below.
                                cx3 = cx1 + MyCal.NormalVectorLC(MyCal.Vector).amtX * 1000
                                cy3 = cy1 + MyCal.NormalVectorLC(MyCal.Vector).amtY * 1000
                                cx4 = cx2 + MyCal.NormalVectorLC(MyCal.Vector).amtX * 1000
                                cy4 = cy2 + MyCal.NormalVectorLC(MyCal.Vector).amtY * 1000

                                ' iKnwBldng selects building 1 or building 2. Any other value
                                ' leaves stMinLine untouched for this row.
                                If iKnwBldng = 1 Then
                                    '建物１
                                    For c = 0 To UBound(stPolyLine1)
                                        ' The last vertex is joined back to vertex 0, so the
                                        ' outline is treated as closed here.
                                        If c <> UBound(stPolyLine1) Then
                                            x1 = stPolyLine1(c).ptX
                                            y1 = stPolyLine1(c).ptY
                                            x2 = stPolyLine1(c + 1).ptX
                                            y2 = stPolyLine1(c + 1).ptY
                                        Else
                                            x1 = stPolyLine1(c).ptX
                                            y1 = stPolyLine1(c).ptY
                                            x2 = stPolyLine1(0).ptX
                                            y2 = stPolyLine1(0).ptY
                                        End If
                                        ' MyCal.Vector now holds this edge's unit vector in place
                                        ' of the centre segment's.
                                        MyCal.Vector.amtX = MyCal.AxisToUnitC(x1, y1, x2, y2).amtX
                                        MyCal.Vector.amtY = MyCal.AxisToUnitC(x1, y1, x2, y2).amtY

                                        ' x3 to y4 are the ends of the 1000-unit normals from both
                                        ' ends of the building edge.
                                        x3 = x1 + MyCal.NormalVectorLC(MyCal.Vector).amtX * 1000
                                        y3 = y1 + MyCal.NormalVectorLC(MyCal.Vector).amtY * 1000
                                        x4 = x2 + MyCal.NormalVectorLC(MyCal.Vector).amtX * 1000
                                        y4 = y2 + MyCal.NormalVectorLC(MyCal.Vector).amtY * 1000

                                        ' There are eight candidates per building edge. The first
                                        ' four are perpendicular feet: from the two centre ends
                                        ' onto the edge, and from the two edge ends onto the
                                        ' centre segment. The last four are crossings of each
                                        ' segment's end normals with the other segment. A
                                        ' candidate counts only if its point lies on the target
                                        ' segment, and the shortest one is kept.
                                        DstTmp(0) = MyCal.NormalPntToSegLineC(cx1, cy1, x1, y1, x2, y2).ptX
                                        DstTmp(1) = MyCal.NormalPntToSegLineC(cx1, cy1, x1, y1, x2, y2).ptY

                                        ' A candidate replaces the stored link only when it is
                                        ' strictly shorter, so on a tie the earlier candidate in
                                        ' this order stays. For example, if the first foot gives
                                        ' 2400 and a later crossing also gives 2400, the first is
                                        ' kept.
                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx1 - DstTmp(0)) ^ 2 + (cy1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx1
                                                stMinLine(b).stPoint.ptY = cy1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        ' Foot from the centre segment's end onto the building
                                        ' edge. The link then runs from cx2.
                                        DstTmp(2) = MyCal.NormalPntToSegLineC(cx2, cy2, x1, y1, x2, y2).ptX
                                        DstTmp(3) = MyCal.NormalPntToSegLineC(cx2, cy2, x1, y1, x2, y2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx2 - DstTmp(2)) ^ 2 + (cy2 - DstTmp(3)) ^ 2)

                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx2
                                                stMinLine(b).stPoint.ptY = cy2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        ' From here the roles swap: the building edge's ends are
                                        ' projected onto the centre segment.
                                        DstTmp(0) = MyCal.NormalPntToSegLineC(x1, y1, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(1) = MyCal.NormalPntToSegLineC(x1, y1, cx1, cy1, cx2, cy2).ptY

                                        ' The foot from the edge's start must land on the centre
                                        ' segment. The link then runs from x1.
                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x1 - DstTmp(0)) ^ 2 + (y1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x1
                                                stMinLine(b).stPoint.ptY = y1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        ' Foot from the edge's end onto the centre segment.
                                        DstTmp(2) = MyCal.NormalPntToSegLineC(x2, y2, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(3) = MyCal.NormalPntToSegLineC(x2, y2, cx1, cy1, cx2, cy2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x2 - DstTmp(2)) ^ 2 + (y2 - DstTmp(3)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x2
                                                stMinLine(b).stPoint.ptY = y2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        'イ線間を繋いでみて判定してみる、交差する場合相手の線の頂点だろう
                                        DstTmp(0) = MyCal.LineIntSecC(cx1, cy1, cx3, cy3, x1, y1, x2, y2).ptX
                                        DstTmp(1) = MyCal.LineIntSecC(cx1, cy1, cx3, cy3, x1, y1, x2, y2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx1 - DstTmp(0)) ^ 2 + (cy1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx1
                                                stMinLine(b).stPoint.ptY = cy1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If

                                        ' This is the normal from the centre segment's end,
                                        ' crossed with the building edge.
                                        DstTmp(2) = MyCal.LineIntSecC(cx2, cy2, cx4, cy4, x1, y1, x2, y2).ptX
                                        DstTmp(3) = MyCal.LineIntSecC(cx2, cy2, cx4, cy4, x1, y1, x2, y2).ptY
                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx2 - DstTmp(2)) ^ 2 + (cy2 - DstTmp(3)) ^ 2)

                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx2
                                                stMinLine(b).stPoint.ptY = cy2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        ' These are the building edge's own normals, crossed with
                                        ' the centre segment.
                                        DstTmp(0) = MyCal.LineIntSecC(x1, y1, x3, y3, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(1) = MyCal.LineIntSecC(x1, y1, x3, y3, cx1, cy1, cx2, cy2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x1 - DstTmp(0)) ^ 2 + (y1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x1
                                                stMinLine(b).stPoint.ptY = y1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        ' Crossing of the normal at the edge's end with the centre
                                        ' segment. This is the last of the eight candidates, so it
                                        ' can win only by being strictly shortest.
                                        DstTmp(2) = MyCal.LineIntSecC(x2, y2, x4, y4, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(3) = MyCal.LineIntSecC(x2, y2, x4, y4, cx1, cy1, cx2, cy2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x2 - DstTmp(2)) ^ 2 + (y2 - DstTmp(3)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x2
                                                stMinLine(b).stPoint.ptY = y2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If

                                    Next
                                ElseIf iKnwBldng = 2 Then
                                    '建物2
                                    For c = 0 To UBound(stPolyLine2)
                                        ' The same eight candidates are computed against building
                                        ' 2's closed outline.
                                        If c <> UBound(stPolyLine2) Then
                                            ' The edge from the last vertex back to vertex 0
                                            ' closes building 2's outline, as for building 1.
                                            x1 = stPolyLine2(c).ptX
                                            y1 = stPolyLine2(c).ptY
                                            x2 = stPolyLine2(c + 1).ptX
                                            y2 = stPolyLine2(c + 1).ptY
                                        Else
                                            x1 = stPolyLine2(c).ptX
                                            y1 = stPolyLine2(c).ptY
                                            x2 = stPolyLine2(0).ptX
                                            y2 = stPolyLine2(0).ptY
                                        End If
                                        MyCal.Vector.amtX = MyCal.AxisToUnitC(x1, y1, x2, y2).amtX
                                        MyCal.Vector.amtY = MyCal.AxisToUnitC(x1, y1, x2, y2).amtY

                                        x3 = x1 + MyCal.NormalVectorLC(MyCal.Vector).amtX * 1000
                                        y3 = y1 + MyCal.NormalVectorLC(MyCal.Vector).amtY * 1000
                                        x4 = x2 + MyCal.NormalVectorLC(MyCal.Vector).amtX * 1000
                                        y4 = y2 + MyCal.NormalVectorLC(MyCal.Vector).amtY * 1000

                                        DstTmp(0) = MyCal.NormalPntToSegLineC(cx1, cy1, x1, y1, x2, y2).ptX
                                        DstTmp(1) = MyCal.NormalPntToSegLineC(cx1, cy1, x1, y1, x2, y2).ptY

                                        ' A foot counts only if it lies on building 2's edge. The
                                        ' link then runs from cx1 to that foot.
                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx1 - DstTmp(0)) ^ 2 + (cy1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx1
                                                stMinLine(b).stPoint.ptY = cy1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        DstTmp(2) = MyCal.NormalPntToSegLineC(cx2, cy2, x1, y1, x2, y2).ptX
                                        DstTmp(3) = MyCal.NormalPntToSegLineC(cx2, cy2, x1, y1, x2, y2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx2 - DstTmp(2)) ^ 2 + (cy2 - DstTmp(3)) ^ 2)

                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx2
                                                stMinLine(b).stPoint.ptY = cy2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        DstTmp(0) = MyCal.NormalPntToSegLineC(x1, y1, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(1) = MyCal.NormalPntToSegLineC(x1, y1, cx1, cy1, cx2, cy2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x1 - DstTmp(0)) ^ 2 + (y1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x1
                                                stMinLine(b).stPoint.ptY = y1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        DstTmp(2) = MyCal.NormalPntToSegLineC(x2, y2, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(3) = MyCal.NormalPntToSegLineC(x2, y2, cx1, cy1, cx2, cy2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x2 - DstTmp(2)) ^ 2 + (y2 - DstTmp(3)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x2
                                                stMinLine(b).stPoint.ptY = y2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        'イ線間を繋いでみて判定してみる、交差する場合相手の線の頂点だろう
                                        DstTmp(0) = MyCal.LineIntSecC(cx1, cy1, cx3, cy3, x1, y1, x2, y2).ptX
                                        DstTmp(1) = MyCal.LineIntSecC(cx1, cy1, cx3, cy3, x1, y1, x2, y2).ptY

                                        ' Normal at the centre start, crossed with building 2's
                                        ' edge.
                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx1 - DstTmp(0)) ^ 2 + (cy1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx1
                                                stMinLine(b).stPoint.ptY = cy1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If

                                        DstTmp(2) = MyCal.LineIntSecC(cx2, cy2, cx4, cy4, x1, y1, x2, y2).ptX
                                        DstTmp(3) = MyCal.LineIntSecC(cx2, cy2, cx4, cy4, x1, y1, x2, y2).ptY
                                        ' Normal at the centre end, crossed with building 2's
                                        ' edge.
                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), x1, y1, x2, y2) Then
                                            SegLen = Math.Sqrt((cx2 - DstTmp(2)) ^ 2 + (cy2 - DstTmp(3)) ^ 2)

                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = cx2
                                                stMinLine(b).stPoint.ptY = cy2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        DstTmp(0) = MyCal.LineIntSecC(x1, y1, x3, y3, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(1) = MyCal.LineIntSecC(x1, y1, x3, y3, cx1, cy1, cx2, cy2).ptY

                                        ' Building 2's own edge normals, crossed with the centre
                                        ' segment. The link runs from the edge end.
                                        If MyCal.JdgLineSegPoint(DstTmp(0), DstTmp(1), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x1 - DstTmp(0)) ^ 2 + (y1 - DstTmp(1)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x1
                                                stMinLine(b).stPoint.ptY = y1
                                                stMinLine(b).enPoint.ptX = DstTmp(0)
                                                stMinLine(b).enPoint.ptY = DstTmp(1)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                        DstTmp(2) = MyCal.LineIntSecC(x2, y2, x4, y4, cx1, cy1, cx2, cy2).ptX
                                        DstTmp(3) = MyCal.LineIntSecC(x2, y2, x4, y4, cx1, cy1, cx2, cy2).ptY

                                        If MyCal.JdgLineSegPoint(DstTmp(2), DstTmp(3), cx1, cy1, cx2, cy2) Then
                                            SegLen = Math.Sqrt((x2 - DstTmp(2)) ^ 2 + (y2 - DstTmp(3)) ^ 2)
                                            If SegLen < MinLng Then
                                                MinLng = SegLen
                                                stMinLine(b).stPoint.ptX = x2
                                                stMinLine(b).stPoint.ptY = y2
                                                stMinLine(b).enPoint.ptX = DstTmp(2)
                                                stMinLine(b).enPoint.ptY = DstTmp(3)
                                                stMinLng(b) = MinLng
                                            End If
                                        End If
                                    Next

                                End If
                            Next
                        End If

                    End If
                End If

            Next

            ' No row qualified, so a warning is shown suggesting that building 1 and building 2 be
            ' swapped. The per-segment outputs are cleared and the method stops.
            If iSepY = 0 Then
                MessageBox.Show("建物が近接しすぎているか中心線の候補が複数存在し" & vbCrLf &
                                "特定することができません。" & vbCrLf &
                                "建物１と２を入れ替えることで整理できる場合があります。", "エラー通知",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)

                ' These ReDims have no Preserve, so results from an earlier call are dropped. The
                ' arrays are sized to the candidate edge count.
                ReDim dKanwDst1_3(SepY)
                ReDim dKanwDst1_5(SepY)
                ReDim dKanwDst2_3(SepY)
                ReDim dKanwDst2_5(SepY)
                ReDim MinAng1(SepY)
                ReDim MinAng2(SepY)
                ReDim MinAngPnt1(SepY)
                ReDim MinAngPnt2(SepY)
                ReDim stKanwaHojo1(SepY, UBound(stTjiLine1))
                ReDim stKanwaHojo2(SepY, UBound(stTjiLine2))
                Exit Sub

            End If

            ' The filled slots of row Dsd_i are copied into stLineC in order. This closes the gaps
            ' left by cleared slots.
            SepZ = 0
            For b = 0 To SepY

                'クリヤーしている場合ジャンプする
                If stCenterLine(Dsd_i, b).stPoint.ptX = 0 Then
                    Continue For
                End If
                ' Slots with a start X of 0 were skipped above, so only real segments reach this
                ' point.
                cx1 = stCenterLine(Dsd_i, b).stPoint.ptX
                cy1 = stCenterLine(Dsd_i, b).stPoint.ptY
                cx2 = stCenterLine(Dsd_i, b).enPoint.ptX
                cy2 = stCenterLine(Dsd_i, b).enPoint.ptY


                ' SepZ is the next free slot of stLineC.
                stLineC(SepZ).stPoint.ptX = cx1
                stLineC(SepZ).stPoint.ptY = cy1
                stLineC(SepZ).enPoint.ptX = cx2
                stLineC(SepZ).enPoint.ptY = cy2
                ' SepZ ends at 1 or more, because the chosen row qualified only with a filled
                ' slot. The trim that follows therefore keeps at least one segment.
                SepZ = SepZ + 1
            Next

            ' stLineC is trimmed to the number of segments actually copied.
            ReDim Preserve stLineC(SepZ - 1)

        End If
        '中心線と延長線の切り取り
        SepX = UBound(stLineC)

        ' From here both modes share stLineC, and every per-segment array is sized to its segment
        ' count. The ReDims clear the angle data from an earlier call, which the ang <> 0 test
        ' below relies on.
        ReDim dKanwDst1_3(SepX)
        ReDim dKanwDst1_5(SepX)
        ReDim dKanwDst2_3(SepX)
        ReDim dKanwDst2_5(SepX)
        ReDim MinAng1(SepX)
        ReDim MinAng2(SepX)
        ReDim MinAngPnt1(SepX)
        ReDim MinAngPnt2(SepX)
        ' The second index of stKanwaHojo1 runs up to UBound(stTjiLine1), and the same holds for
        ' stKanwaHojo2 with stTjiLine2.
        ReDim stKanwaHojo1(SepX, UBound(stTjiLine1))
        ReDim stKanwaHojo2(SepX, UBound(stTjiLine2))

        ' For each centre segment, the smallest angle to the facing walls of each building sets
        ' that side's distances.
        For a = 0 To SepX
            ' Centre segment a is measured against every edge of each building in turn.
            cx1 = stLineC(a).stPoint.ptX
            cy1 = stLineC(a).stPoint.ptY
            cx2 = stLineC(a).enPoint.ptX
            cy2 = stLineC(a).enPoint.ptY

            ' CtrMidX and CtrMidY are the midpoint of centre segment a. They serve as the middle start
            ' point of the trial lines.
            CtrMidX = (cx1 + cx2) / 2
            CtrMidY = (cy1 + cy2) / 2
            '*1
            If bKanwa1 Then
                ' Building 1 is measured only when bKanwa1 is on. Otherwise the plain 3000 and
                ' 5000 are used.
                SepY = UBound(ActiveLineBld1)
                '属性
                iY = 0
                ' 360 lies above any folded angle (0..90), so it marks "no edge measured yet".
                ' After the loop it is turned back into a 0 angle.
                ang_mostIn = 360
                ' For each edge b of ActiveLineBld1 with a set start, the nine trial lines are
                ' built and tested.
                For b = 0 To SepY
                    ' Entries with a start X of 0 are treated as unused.
                    If ActiveLineBld1(b).stPoint.ptX <> 0 Then


                        ' x1 to y2 are building edge b, kept until the next edge.
                        x1 = ActiveLineBld1(b).stPoint.ptX
                        y1 = ActiveLineBld1(b).stPoint.ptY
                        x2 = ActiveLineBld1(b).enPoint.ptX
                        y2 = ActiveLineBld1(b).enPoint.ptY

                        ' The edge's midpoint is the middle end point of the trial lines.
                        BldMidX = (x1 + x2) / 2
                        BldMidY = (y1 + y2) / 2

                        ' KariSen(0..2) start at the centre start, KariSen(3..5) at the centre
                        ' midpoint, and KariSen(6..8) at the centre end.
                        KariSen(0).stPoint.ptX = cx1
                        KariSen(0).stPoint.ptY = cy1
                        KariSen(0).enPoint.ptX = x1
                        KariSen(0).enPoint.ptY = y1

                        KariSen(1).stPoint.ptX = cx1
                        KariSen(1).stPoint.ptY = cy1
                        KariSen(1).enPoint.ptX = BldMidX
                        KariSen(1).enPoint.ptY = BldMidY

                        KariSen(2).stPoint.ptX = cx1
                        KariSen(2).stPoint.ptY = cy1
                        KariSen(2).enPoint.ptX = x2
                        KariSen(2).enPoint.ptY = y2

                        KariSen(3).stPoint.ptX = CtrMidX
                        KariSen(3).stPoint.ptY = CtrMidY
                        KariSen(3).enPoint.ptX = x1
                        KariSen(3).enPoint.ptY = y1

                        KariSen(4).stPoint.ptX = CtrMidX
                        KariSen(4).stPoint.ptY = CtrMidY
                        KariSen(4).enPoint.ptX = BldMidX
                        KariSen(4).enPoint.ptY = BldMidY

                        KariSen(5).stPoint.ptX = CtrMidX
                        KariSen(5).stPoint.ptY = CtrMidY
                        KariSen(5).enPoint.ptX = x2
                        KariSen(5).enPoint.ptY = y2

                        KariSen(6).stPoint.ptX = cx2
                        KariSen(6).stPoint.ptY = cy2
                        KariSen(6).enPoint.ptX = x1
                        KariSen(6).enPoint.ptY = y1

                        KariSen(7).stPoint.ptX = cx2
                        KariSen(7).stPoint.ptY = cy2
                        KariSen(7).enPoint.ptX = BldMidX
                        KariSen(7).enPoint.ptY = BldMidY

                        KariSen(8).stPoint.ptX = cx2
                        KariSen(8).stPoint.ptY = cy2
                        KariSen(8).enPoint.ptX = x2
                        KariSen(8).enPoint.ptY = y2

                        ' bCdt is reset for each edge.
                        bCdt = False
                        ' Nine trial lines join the start, midpoint and end of centre segment a to
                        ' the start, midpoint and end of the building edge. bCdt becomes True as
                        ' soon as one of them crosses no other centre segment. Segment a itself is
                        ' excluded from the test.
                        For c = 0 To 8
                            ' x3 to y4 are trial line c.
                            x3 = KariSen(c).stPoint.ptX
                            y3 = KariSen(c).stPoint.ptY
                            x4 = KariSen(c).enPoint.ptX
                            y4 = KariSen(c).enPoint.ptY

                            ' iY marks whether trial line c crosses any centre segment other than
                            ' a.
                            iY = 0
                            For e = 0 To UBound(stLineC)
                                ix1 = stLineC(e).stPoint.ptX
                                iy1 = stLineC(e).stPoint.ptY
                                ix2 = stLineC(e).enPoint.ptX
                                iy2 = stLineC(e).enPoint.ptY

                                ' The segment being measured is left out, because its own trial
                                ' lines always touch it.
                                If a <> e Then
                                    If MyCal.JdgLineIntSec2(x3, y3, x4, y4, ix1, iy1, ix2, iy2) Then
                                        iY = 1
                                    End If
                                End If
                            Next

                            ' The first trial line with no crossing ends the search, so later
                            ' trial lines are not tested.
                            If iY = 0 Then
                                bCdt = True
                                Exit For
                            End If
                        Next
                        bCdt2 = False
                        ' The second test runs separately over the same nine lines, this time
                        ' against the base lines of stTjiLine1, skipping index b. The trial line
                        ' that passes here need not be the one that passed the first test. Both
                        ' flags must be True before the edge is measured.
                        For c = 0 To 8
                            ' x3 to y4 are reloaded from the same trial line c for the second
                            ' test.
                            x3 = KariSen(c).stPoint.ptX
                            y3 = KariSen(c).stPoint.ptY
                            x4 = KariSen(c).enPoint.ptX
                            y4 = KariSen(c).enPoint.ptY

                            ' iY is cleared for each trial line.
                            iY = 0
                            For e = 0 To UBound(stTjiLine1)
                                ix1 = stTjiLine1(e).BaseLine.stPoint.ptX
                                iy1 = stTjiLine1(e).BaseLine.stPoint.ptY
                                ix2 = stTjiLine1(e).BaseLine.enPoint.ptX
                                iy2 = stTjiLine1(e).BaseLine.enPoint.ptY

                                ' Index b of ActiveLineBld1 is compared here with index e of
                                ' stTjiLine1. It is also used as the column of stKanwaHojo1, which
                                ' is sized to UBound(stTjiLine1). The two arrays must therefore
                                ' stay index-aligned, and ActiveLineBld1 must not have more
                                ' entries than stTjiLine1.
                                If b <> e Then
                                    If MyCal.JdgLineIntSec2(x3, y3, x4, y4, ix1, iy1, ix2, iy2) Then
                                        iY = 1
                                    End If
                                End If
                            Next

                            ' One clear trial line sets bCdt2 and stops the loop.
                            If iY = 0 Then
                                bCdt2 = True
                                Exit For
                            End If
                        Next
                        ' FallbackCnt counts the helper lines that had to fall back to an endpoint.
                        FallbackCnt = 0


                        'ここで中心線と寒さラインの関係をマトリックス計算
                        If bCdt And bCdt2 Then
                            ' A parallel edge has no crossing. Its angle is recorded as 0, and the
                            ' centre segment start is used as the minimum-angle point.
                            If MyCal.JdgParallel(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                'At⑥平行が帰っているのは１筆一致の場合のみで0°を入れる
                                stKanwaHojo1(a, b).ang = 0
                                ' Every folded ang is 0 or more. So once a parallel edge sets
                                ' ang_mostIn to 0, no later edge can lower it. MinAng1(a) then
                                ' stays 0 and the full 3000 and 5000 are used for this segment.
                                ang_mostIn = 0
                                'At⑩一軸上の角度で最小値は0もありうる
                                MinAng1(a) = 0
                                ' The parallel case stores no pnt and no helper lines for this
                                ' entry. They keep the zeros left by the ReDim.
                                MinAngPnt1(a).ptX = cx1
                                MinAngPnt1(a).ptY = cy1
                            Else
                                ' n is the fill index for MinJointLine.
                                n = 0
                                ' Only the first two returned values are read, as the X and Y of
                                ' the crossing. MinJointLine has four slots, so a call that yields
                                ' more than four values would overrun it.
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    MinJointLine(n) = buf
                                    n = n + 1
                                Next
                                ' The crossing of the centre line and the building edge is kept as
                                ' this entry's point.
                                stKanwaHojo1(a, b).pnt.ptX = MinJointLine(0)
                                stKanwaHojo1(a, b).pnt.ptY = MinJointLine(1)

                                ' Only the tangent of this angle is used next. Angles that differ
                                ' by a multiple of π therefore give the same ang, whichever range
                                ' SegAngle returns.
                                Gikakud = MyCal.SegAngle(x1, y1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), cx1, cy1)
                                ' Atan(|Tan g|) folds any angle into 0..90°, so only the acute
                                ' angle between the centre segment and the building edge is kept.
                                ' For example, a 120° angle has Tan = −1.732, and Atan(1.732)
                                ' gives 60°.
                                stKanwaHojo1(a, b).ang = MyCal.RadToDeg(Math.Atan(Math.Abs(Math.Tan(Gikakud))))

                                ' The helper line toward the centre starts at the crossing.
                                stKanwaHojo1(a, b).HojoLineC.stPoint.ptX = MinJointLine(0)
                                stKanwaHojo1(a, b).HojoLineC.stPoint.ptY = MinJointLine(1)
                                ' Gikaksd repeats the angle to the centre start. Gikakud now
                                ' measures the angle to the centre end instead.
                                Gikaksd = MyCal.SegAngle(x1, y1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), cx1, cy1)
                                Gikakud = MyCal.SegAngle(x1, y1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), cx2, cy2)

                                ' The helper line from the crossing runs to whichever centre
                                ' endpoint gives a SegAngle under 90.01° or over 269.99°, measured
                                ' against the edge direction from x1 to the crossing. The 0.01°
                                ' gives slack on both sides of the right angle. If neither
                                ' endpoint passes, cx1 is used and FallbackCnt counts one fallback.
                                If MyCal.RadToDeg(Gikaksd) < 90.01 Or
                                    MyCal.RadToDeg(Gikaksd) > 269.99 Then
                                    stKanwaHojo1(a, b).HojoLineC.enPoint.ptX = cx1
                                    stKanwaHojo1(a, b).HojoLineC.enPoint.ptY = cy1
                                ElseIf MyCal.RadToDeg(Gikakud) < 90.01 Or
                                    MyCal.RadToDeg(Gikakud) > 269.99 Then
                                    stKanwaHojo1(a, b).HojoLineC.enPoint.ptX = cx2
                                    stKanwaHojo1(a, b).HojoLineC.enPoint.ptY = cy2
                                Else
                                    stKanwaHojo1(a, b).HojoLineC.enPoint.ptX = cx1
                                    stKanwaHojo1(a, b).HojoLineC.enPoint.ptY = cy1
                                    ' Neither centre endpoint passed the angle test.
                                    FallbackCnt = FallbackCnt + 1
                                End If
                                ' The helper line toward the building starts at the same crossing.
                                stKanwaHojo1(a, b).HojoLineT.stPoint.ptX = MinJointLine(0)
                                stKanwaHojo1(a, b).HojoLineT.stPoint.ptY = MinJointLine(1)
                                ' The same choice is made for the helper line toward the building
                                ' edge, measured against the centre direction from cx1 to the
                                ' crossing. A fallback to x1 also counts in FallbackCnt.
                                Gikaksd = MyCal.SegAngle(cx1, cy1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), x1, y1)
                                Gikakud = MyCal.SegAngle(cx1, cy1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), x2, y2)

                                If MyCal.RadToDeg(Gikaksd) < 90.01 Or
                                    MyCal.RadToDeg(Gikaksd) > 269.99 Then
                                    stKanwaHojo1(a, b).HojoLineT.enPoint.ptX = x1
                                    stKanwaHojo1(a, b).HojoLineT.enPoint.ptY = y1
                                ElseIf MyCal.RadToDeg(Gikakud) < 90.01 Or
                                    MyCal.RadToDeg(Gikakud) > 269.99 Then
                                    stKanwaHojo1(a, b).HojoLineT.enPoint.ptX = x2
                                    stKanwaHojo1(a, b).HojoLineT.enPoint.ptY = y2
                                Else
                                    stKanwaHojo1(a, b).HojoLineT.enPoint.ptX = x1
                                    stKanwaHojo1(a, b).HojoLineT.enPoint.ptY = y1
                                    ' Neither edge endpoint passed the angle test.
                                    FallbackCnt = FallbackCnt + 1
                                End If

                                ' FallbackCnt reaches 2 only when both helper lines fell back. ang2 then
                                ' keeps the obtuse counterpart, so an ang of 35 gives an ang2 of
                                ' 145.
                                If FallbackCnt = 2 Then
                                    stKanwaHojo1(a, b).ang2 = 180 - stKanwaHojo1(a, b).ang
                                End If

                            End If
                        End If

                        '最小角度を求める
                        If stKanwaHojo1(a, b).ang <> 0 And ang_mostIn > stKanwaHojo1(a, b).ang Then
                            ' The per-segment minimum skips entries whose ang is 0. That covers
                            ' parallel edges and every entry not reached in this call, because the
                            ' array was cleared by the ReDim above. An entry with a nonzero ang
                            ' was set on this same b, so MinJointLine still holds this edge's
                            ' crossing point.
                            ang_mostIn = stKanwaHojo1(a, b).ang
                            MinAng1(a) = ang_mostIn

                            ' MinAngPnt1 takes the crossing of this same edge.
                            MinAngPnt1(a).ptX = MinJointLine(0)
                            MinAngPnt1(a).ptY = MinJointLine(1)
                        End If


                    End If

                Next
                'At⑩１方向だが一軸だけしか判定してないため結果が0の場合MAXが入ってる？
                If ang_mostIn = 360 Then MinAng1(a) = 0

                ' Angle-corrected 3 m distance: 3000 × (1 − 0.000068 × θ²), where θ is MinAng1(a)
                ' rounded to 0.1°, and never less than 2500. θ = 30 gives 3000 × (1 − 0.0612) =
                ' 2816.4. θ = 60 gives 2265.6, which the floor lifts to 2500. The floor takes over
                ' from about θ = 49.5°. θ = 0 keeps the full 3000. An ang_mostIn still at 360
                ' means no edge was measured, so MinAng1(a) is set to 0 just above and the
                ' distance stays 3000. Math.Round here uses the .NET default, which rounds halves
                ' to even.
                dKanwDst1_3(a) = Math.Max(2500, 3000 * (1 - 0.000068 * (Math.Round(MinAng1(a) * 10) / 10) ^ 2))
                ' The same curve for the 5 m line, with a floor of 4000. θ = 30 gives 5000 ×
                ' 0.9388 = 4694. The floor takes over from about θ = 54.2°, where 1 − 0.000068 ×
                ' θ² reaches 0.8.
                dKanwDst1_5(a) = Math.Max(4000, 5000 * (1 - 0.000068 * (Math.Round(MinAng1(a) * 10) / 10) ^ 2))

            Else
                ' No correction for building 1, so the full 3 m and 5 m distances are used.
                dKanwDst1_3(a) = 3000
                dKanwDst1_5(a) = 5000
            End If

            ' Building 2 is measured only in RinchiMode 0. Otherwise its distances stay at the
            ' plain 3000 and 5000.
            If RinchiMode = 0 And bKanwa2 Then


                ' This is the same measurement as for building 1, using ActiveLineBld2, stTjiLine2
                ' and stKanwaHojo2.
                SepY = UBound(ActiveLineBld2)
                '属性
                iY = 0
                ' ang_mostIn is reset to 360 for building 2, so its minimum does not depend on
                ' building 1's.
                ang_mostIn = 360
                For b = 0 To SepY
                    ' Building 2's edges with a start X of 0 are skipped, as for building 1.
                    If ActiveLineBld2(b).stPoint.ptX <> 0 Then


                        ' x1 to y2 are building 2's edge b.
                        x1 = ActiveLineBld2(b).stPoint.ptX
                        y1 = ActiveLineBld2(b).stPoint.ptY
                        x2 = ActiveLineBld2(b).enPoint.ptX
                        y2 = ActiveLineBld2(b).enPoint.ptY

                        BldMidX = (x1 + x2) / 2
                        BldMidY = (y1 + y2) / 2

                        ' The nine trial lines have the same layout as for building 1: from the
                        ' start, midpoint and end of segment a to the edge's start, midpoint and
                        ' end.
                        KariSen(0).stPoint.ptX = cx1
                        KariSen(0).stPoint.ptY = cy1
                        KariSen(0).enPoint.ptX = x1
                        KariSen(0).enPoint.ptY = y1

                        KariSen(1).stPoint.ptX = cx1
                        KariSen(1).stPoint.ptY = cy1
                        KariSen(1).enPoint.ptX = BldMidX
                        KariSen(1).enPoint.ptY = BldMidY

                        KariSen(2).stPoint.ptX = cx1
                        KariSen(2).stPoint.ptY = cy1
                        KariSen(2).enPoint.ptX = x2
                        KariSen(2).enPoint.ptY = y2

                        KariSen(3).stPoint.ptX = CtrMidX
                        KariSen(3).stPoint.ptY = CtrMidY
                        KariSen(3).enPoint.ptX = x1
                        KariSen(3).enPoint.ptY = y1

                        KariSen(4).stPoint.ptX = CtrMidX
                        KariSen(4).stPoint.ptY = CtrMidY
                        KariSen(4).enPoint.ptX = BldMidX
                        KariSen(4).enPoint.ptY = BldMidY

                        KariSen(5).stPoint.ptX = CtrMidX
                        KariSen(5).stPoint.ptY = CtrMidY
                        KariSen(5).enPoint.ptX = x2
                        KariSen(5).enPoint.ptY = y2

                        KariSen(6).stPoint.ptX = cx2
                        KariSen(6).stPoint.ptY = cy2
                        KariSen(6).enPoint.ptX = x1
                        KariSen(6).enPoint.ptY = y1

                        KariSen(7).stPoint.ptX = cx2
                        KariSen(7).stPoint.ptY = cy2
                        KariSen(7).enPoint.ptX = BldMidX
                        KariSen(7).enPoint.ptY = BldMidY

                        KariSen(8).stPoint.ptX = cx2
                        KariSen(8).stPoint.ptY = cy2
                        KariSen(8).enPoint.ptX = x2
                        KariSen(8).enPoint.ptY = y2

                        bCdt = False
                        For c = 0 To 8
                            x3 = KariSen(c).stPoint.ptX
                            y3 = KariSen(c).stPoint.ptY
                            x4 = KariSen(c).enPoint.ptX
                            y4 = KariSen(c).enPoint.ptY

                            iY = 0
                            ' The centre chain is the same for both buildings, so this first test
                            ' differs from building 1's only in its trial lines.
                            For e = 0 To UBound(stLineC)
                                ix1 = stLineC(e).stPoint.ptX
                                iy1 = stLineC(e).stPoint.ptY
                                ix2 = stLineC(e).enPoint.ptX
                                iy2 = stLineC(e).enPoint.ptY

                                If a <> e Then
                                    If MyCal.JdgLineIntSec2(x3, y3, x4, y4, ix1, iy1, ix2, iy2) Then
                                        iY = 1
                                    End If
                                End If
                            Next

                            If iY = 0 Then
                                bCdt = True
                                Exit For
                            End If
                        Next
                        bCdt2 = False
                        For c = 0 To 8
                            x3 = KariSen(c).stPoint.ptX
                            y3 = KariSen(c).stPoint.ptY
                            x4 = KariSen(c).enPoint.ptX
                            y4 = KariSen(c).enPoint.ptY

                            iY = 0
                            ' The second test uses stTjiLine2, so ActiveLineBld2 and stTjiLine2
                            ' must stay index-aligned, and ActiveLineBld2 must not have more
                            ' entries than stTjiLine2.
                            For e = 0 To UBound(stTjiLine2)
                                ix1 = stTjiLine2(e).BaseLine.stPoint.ptX
                                iy1 = stTjiLine2(e).BaseLine.stPoint.ptY
                                ix2 = stTjiLine2(e).BaseLine.enPoint.ptX
                                iy2 = stTjiLine2(e).BaseLine.enPoint.ptY

                                If b <> e Then
                                    If MyCal.JdgLineIntSec2(x3, y3, x4, y4, ix1, iy1, ix2, iy2) Then
                                        iY = 1
                                    End If
                                End If
                            Next

                            If iY = 0 Then
                                bCdt2 = True
                                Exit For
                            End If
                        Next
                        FallbackCnt = 0


                        'ここで中心線と寒さラインの関係をマトリックス計算
                        If bCdt And bCdt2 Then
                            ' A parallel edge of building 2 records an angle of 0 and the centre
                            ' start, mirroring building 1.
                            If MyCal.JdgParallel(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                'At⑥平行が帰っているのは１筆一致の場合のみで0°を入れる
                                stKanwaHojo2(a, b).ang = 0
                                ang_mostIn = 0
                                'At⑩一軸上の角度で最小値は0もありうる
                                MinAng2(a) = 0
                                MinAngPnt2(a).ptX = cx1
                                MinAngPnt2(a).ptY = cy1
                            Else
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)

                                    MinJointLine(n) = buf
                                    n = n + 1
                                Next
                                ' The crossing is stored as this entry's point.
                                stKanwaHojo2(a, b).pnt.ptX = MinJointLine(0)
                                stKanwaHojo2(a, b).pnt.ptY = MinJointLine(1)

                                Gikakud = MyCal.SegAngle(x1, y1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), cx1, cy1)
                                ' The Atan fold gives a value from 0 to 90°, so 150° is stored as
                                ' 30.
                                stKanwaHojo2(a, b).ang = MyCal.RadToDeg(Math.Atan(Math.Abs(Math.Tan(Gikakud))))

                                stKanwaHojo2(a, b).HojoLineC.stPoint.ptX = MinJointLine(0)
                                stKanwaHojo2(a, b).HojoLineC.stPoint.ptY = MinJointLine(1)
                                Gikaksd = MyCal.SegAngle(x1, y1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), cx1, cy1)
                                Gikakud = MyCal.SegAngle(x1, y1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), cx2, cy2)

                                ' The helper line ends at the centre endpoint that passes the
                                ' 90.01 / 269.99 test. If neither passes, it ends at cx1.
                                If MyCal.RadToDeg(Gikaksd) < 90.01 Or
                                    MyCal.RadToDeg(Gikaksd) > 269.99 Then
                                    stKanwaHojo2(a, b).HojoLineC.enPoint.ptX = cx1
                                    stKanwaHojo2(a, b).HojoLineC.enPoint.ptY = cy1
                                ElseIf MyCal.RadToDeg(Gikakud) < 90.01 Or
                                    MyCal.RadToDeg(Gikakud) > 269.99 Then
                                    stKanwaHojo2(a, b).HojoLineC.enPoint.ptX = cx2
                                    stKanwaHojo2(a, b).HojoLineC.enPoint.ptY = cy2
                                Else
                                    stKanwaHojo2(a, b).HojoLineC.enPoint.ptX = cx1
                                    stKanwaHojo2(a, b).HojoLineC.enPoint.ptY = cy1
                                    FallbackCnt = FallbackCnt + 1
                                End If
                                stKanwaHojo2(a, b).HojoLineT.stPoint.ptX = MinJointLine(0)
                                stKanwaHojo2(a, b).HojoLineT.stPoint.ptY = MinJointLine(1)
                                Gikaksd = MyCal.SegAngle(cx1, cy1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), x1, y1)
                                Gikakud = MyCal.SegAngle(cx1, cy1, MinJointLine(0), MinJointLine(1), MinJointLine(0), MinJointLine(1), x2, y2)

                                ' The helper line toward building 2's edge is chosen with the same
                                ' thresholds.
                                If MyCal.RadToDeg(Gikaksd) < 90.01 Or
                                    MyCal.RadToDeg(Gikaksd) > 269.99 Then
                                    stKanwaHojo2(a, b).HojoLineT.enPoint.ptX = x1
                                    stKanwaHojo2(a, b).HojoLineT.enPoint.ptY = y1
                                ElseIf MyCal.RadToDeg(Gikakud) < 90.01 Or
                                    MyCal.RadToDeg(Gikakud) > 269.99 Then
                                    stKanwaHojo2(a, b).HojoLineT.enPoint.ptX = x2
                                    stKanwaHojo2(a, b).HojoLineT.enPoint.ptY = y2
                                Else
                                    stKanwaHojo2(a, b).HojoLineT.enPoint.ptX = x1
                                    stKanwaHojo2(a, b).HojoLineT.enPoint.ptY = y1
                                    FallbackCnt = FallbackCnt + 1
                                End If

                                ' With both fallbacks, an ang of 20 gives an ang2 of 160.
                                If FallbackCnt = 2 Then
                                    stKanwaHojo2(a, b).ang2 = 180 - stKanwaHojo2(a, b).ang
                                End If

                            End If
                        End If

                        '最小角度を求める
                        If stKanwaHojo2(a, b).ang <> 0 And ang_mostIn > stKanwaHojo2(a, b).ang Then
                            ' Entries with an ang of 0 are skipped, so a parallel edge can set the
                            ' minimum only through the branch above.
                            ang_mostIn = stKanwaHojo2(a, b).ang
                            MinAng2(a) = ang_mostIn

                            ' MinJointLine still holds this edge's crossing.
                            MinAngPnt2(a).ptX = MinJointLine(0)
                            MinAngPnt2(a).ptY = MinJointLine(1)
                        End If


                    End If
                Next
                If ang_mostIn = 360 Then MinAng2(a) = 0
                ' The same corrected-distance curve as for building 1. MinAng2 = 30 gives 2816.4
                ' and 4694.
                dKanwDst2_3(a) = Math.Max(2500, 3000 * (1 - 0.000068 * (Math.Round(MinAng2(a) * 10) / 10) ^ 2))
                ' With MinAng2 = 60, the 5 m value is 5000 × (1 − 0.2448) = 3776, which the floor
                ' lifts to 4000. The rounding turns 29.96 into 30.0 before squaring.
                dKanwDst2_5(a) = Math.Max(4000, 5000 * (1 - 0.000068 * (Math.Round(MinAng2(a) * 10) / 10) ^ 2))
            Else
                ' Building 2 without correction, or in mode 1: the full distances are used.
                dKanwDst2_3(a) = 3000
                dKanwDst2_5(a) = 5000
            End If
        Next


        ' Right side, RinchiMode 0 only. Each centre segment is offset by its building-2 distance,
        ' then the offsets are trimmed into one chain. The 3 m line comes first, then the 5 m
        ' line.
        If RinchiMode = 0 Then
            ' SepY is the index of the last centre segment. Each side rebuilds its offset array
            ' from scratch.
            SepY = UBound(stLineC)
            ' The ReDim clears stLineER3, so nothing from an earlier call remains.
            ReDim stLineER3(SepY)
            For a = 0 To SepY
                ' MoveDst is a Single, so the offset distance is carried with about seven significant
                ' digits.
                MoveDst = dKanwDst2_3(a)
                ' MoveDst, set just above, holds the distance as a Single. For example, 2816.4
                ' reaches the offset call as 2816.39990234375.
                cx1 = stLineC(a).stPoint.ptX
                cy1 = stLineC(a).stPoint.ptY
                cx2 = stLineC(a).enPoint.ptX
                cy2 = stLineC(a).enPoint.ptY
                ' Here b is only the fill index for TenKariSenLocal.
                b = 0
                ' The first four returned values are taken as the moved segment's start X, start
                ' Y, end X and end Y.
                For Each buf In MyCal.VecParaMoveRight(cx1, cy1, cx2, cy2, MoveDst)
                    TenKariSenLocal(b) = buf
                    b = b + 1
                Next


                '直線端部の処理
                stLineER3(a).stPoint.ptX = TenKariSenLocal(0)
                stLineER3(a).stPoint.ptY = TenKariSenLocal(1)
                stLineER3(a).enPoint.ptX = TenKariSenLocal(2)
                stLineER3(a).enPoint.ptY = TenKariSenLocal(3)
            Next

            'ループ３５４、、、ここでの判定つなぎ線無しキラー失敗

            If RoupFlg = 1 Then
                ' With RoupFlg = 1 a warning is shown and the corner cut is skipped. The fold
                ' steps below still run. The outer cut pass needs RoupFlg = 0.
                MessageBox.Show("ループ形状のため包絡処理に失敗しました。" & vbCrLf & "建物１と２を入れ替えることで異なる結果が得られます。",
                                "通知",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation)
            Else

                ' stPolyLine gets one slot per segment before LinetoPolygon fills it.
                ReDim stPolyLine(SepY)
                ' At least two segments are needed. The corner angles are read from stPolyLine,
                ' which is built from the offset segments themselves.
                If SepY > 0 Then
                    Call ChckWork.LinetoPolygon(stLineER3, stPolyLine)
                    ' Each pair a, a + 1 is handled in order, so a cut at a moves the start of a +
                    ' 1 before the pair a + 1, a + 2 is read.
                    For a = 0 To SepY - 1
                        cx1 = stLineER3(a).stPoint.ptX
                        cy1 = stLineER3(a).stPoint.ptY
                        cx2 = stLineER3(a).enPoint.ptX
                        cy2 = stLineER3(a).enPoint.ptY

                        ' On the right side, a corner whose inAngle is at most PI has its two
                        ' offsets cut back to their crossing. A value of exactly PI qualifies on
                        ' both sides. The inAngle of vertex a + 1 is read as the corner between
                        ' segments a and a + 1.
                        If stPolyLine(a + 1).inAngle <= PI Then
                            '隣が凸なら交差判定
                            x1 = stLineER3(a + 1).stPoint.ptX
                            y1 = stLineER3(a + 1).stPoint.ptY
                            x2 = stLineER3(a + 1).enPoint.ptX
                            y2 = stLineER3(a + 1).enPoint.ptY
                            ' The cut is made only when the two segments really cross. Segment a
                            ' then ends, and a + 1 starts, at the crossing, which keeps the chain
                            ' joined.
                            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                ' The first two returned values are the crossing.
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                stLineER3(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineER3(a).enPoint.ptY = TenKariSenLocal(1)
                                stLineER3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineER3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                End If
            End If

            ' UBound is read again. stLineER3 has not been resized, so SepY keeps its value.
            SepY = UBound(stLineER3)

            '折り返している辺が平行な場合の処理（ループ処理は別でやる必要がある）
            For a = 0 To SepY - 2
                ' When segment a crosses a + 2, the middle segment a + 1 is reduced to a
                ' zero-length point at the crossing. Segment a + 2 starts at the third and fourth
                ' returned values.
                cx1 = stLineER3(a).stPoint.ptX
                cy1 = stLineER3(a).stPoint.ptY
                cx2 = stLineER3(a).enPoint.ptX
                cy2 = stLineER3(a).enPoint.ptY

                x1 = stLineER3(a + 2).stPoint.ptX
                y1 = stLineER3(a + 2).stPoint.ptY
                x2 = stLineER3(a + 2).enPoint.ptX
                y2 = stLineER3(a + 2).enPoint.ptY
                iY = 0
                ' With four segments (SepY = 3), a takes the values 0 and 1, so segment 0 is
                ' tested against 2 and segment 1 against 3.
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    ' On a crossing, segment a ends at the first returned point and segment a + 1
                    ' shrinks onto that point.
                    stLineER3(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineER3(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineER3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                    stLineER3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                    stLineER3(a + 1).enPoint.ptX = TenKariSenLocal(0)
                    stLineER3(a + 1).enPoint.ptY = TenKariSenLocal(1)
                    stLineER3(a + 2).stPoint.ptX = TenKariSenLocal(2)
                    stLineER3(a + 2).stPoint.ptY = TenKariSenLocal(3)
                End If
            Next
            ' Wrap-around step: the last-but-one segment is tested against segment 0, and the last
            ' segment is reduced to the crossing. This assumes SepY is 1 or more; with SepY = 0, a
            ' becomes −1.
            a = SepY - 1
            ' With SepY = 1, a is 0 and this test compares segment 0 with itself. This step runs
            ' whether or not the chain is closed.
            cx1 = stLineER3(a).stPoint.ptX
            cy1 = stLineER3(a).stPoint.ptY
            cx2 = stLineER3(a).enPoint.ptX
            cy2 = stLineER3(a).enPoint.ptY
            x1 = stLineER3(0).stPoint.ptX
            y1 = stLineER3(0).stPoint.ptY
            x2 = stLineER3(0).enPoint.ptX
            y2 = stLineER3(0).enPoint.ptY
            iY = 0
            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                n = 0
                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                    TenKariSenLocal(n) = buf
                    n = n + 1
                Next
                stLineER3(a).enPoint.ptX = TenKariSenLocal(0)
                stLineER3(a).enPoint.ptY = TenKariSenLocal(1)
                stLineER3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                stLineER3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                stLineER3(a + 1).enPoint.ptX = TenKariSenLocal(0)
                stLineER3(a + 1).enPoint.ptY = TenKariSenLocal(1)
                stLineER3(0).stPoint.ptX = TenKariSenLocal(2)
                stLineER3(0).stPoint.ptY = TenKariSenLocal(3)
            End If

            ' Wrap-around step: the last segment is tested against segment 1, and segment 0 is
            ' reduced to the crossing.
            a = SepY
            ' With SepY = 1, this test compares segment 1 with itself.
            cx1 = stLineER3(a).stPoint.ptX
            cy1 = stLineER3(a).stPoint.ptY
            cx2 = stLineER3(a).enPoint.ptX
            cy2 = stLineER3(a).enPoint.ptY
            x1 = stLineER3(1).stPoint.ptX
            y1 = stLineER3(1).stPoint.ptY
            x2 = stLineER3(1).enPoint.ptX
            y2 = stLineER3(1).enPoint.ptY
            iY = 0
            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                n = 0
                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                    TenKariSenLocal(n) = buf
                    n = n + 1
                Next
                stLineER3(a).enPoint.ptX = TenKariSenLocal(0)
                stLineER3(a).enPoint.ptY = TenKariSenLocal(1)
                stLineER3(0).stPoint.ptX = TenKariSenLocal(0)
                stLineER3(0).stPoint.ptY = TenKariSenLocal(1)
                stLineER3(0).enPoint.ptX = TenKariSenLocal(0)
                stLineER3(0).enPoint.ptY = TenKariSenLocal(1)
                stLineER3(1).stPoint.ptX = TenKariSenLocal(2)
                stLineER3(1).stPoint.ptY = TenKariSenLocal(3)
            End If

            ' The cut pass runs twice over the already trimmed segments. A cut made in the first
            ' run can therefore open another cut in the second run.
            For h = 0 To 1
                '外側にでた考え方
                If RoupFlg = 0 Then
                    ' c is the index where the last cut ended. Start segments below c are skipped
                    ' because they were merged into that cut. It is reset on each of the two runs.
                    c = -1
                    ' a runs over every segment. With c = −1 the first run admits every a.
                    For a = 0 To SepY
                        ' An a equal to c is tested, so the segment where the last cut ended is
                        ' itself taken as a new start.
                        If a >= c Then
                            ' b runs over the later segments, skipping the direct neighbour a + 1.
                            ' b = UBound + 1 stands for the end of the last segment, which closes
                            ' the scan.
                            For b = a + 2 To UBound(stLineER3) + 1
                                ' iSepY is cleared for each b, and each later test requires it to
                                ' be 0, so each b step makes at most one cut.
                                iSepY = 0
                                ' cx1 and cy1 are the end of the previous offset segment, relative
                                ' to the centre vertex of a. At a = 0 there is no previous segment,
                                ' so they are 0.
                                If a > 0 Then
                                    cx1 = stLineER3(a - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                    cy1 = stLineER3(a - 1).enPoint.ptY - stLineC(a).stPoint.ptY
                                Else
                                    cx1 = 0
                                    cy1 = 0
                                End If

                                ' All points are shifted so that the start of centre segment a is
                                ' the origin. This lets the arc tests below measure angles around
                                ' that vertex from (0, 0).
                                dx1 = stLineER3(a).stPoint.ptX - stLineC(a).stPoint.ptX
                                dy1 = stLineER3(a).stPoint.ptY - stLineC(a).stPoint.ptY

                                dx2 = stLineER3(a).enPoint.ptX - stLineC(a).stPoint.ptX
                                dy2 = stLineER3(a).enPoint.ptY - stLineC(a).stPoint.ptY

                                ' x1, y1 is the end of segment b − 1 and ex1, ey1 below is its
                                ' start, both in the frame of centre vertex a.
                                x1 = stLineER3(b - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                y1 = stLineER3(b - 1).enPoint.ptY - stLineC(a).stPoint.ptY

                                ex1 = stLineER3(b - 1).stPoint.ptX - stLineC(a).stPoint.ptX
                                ey1 = stLineER3(b - 1).stPoint.ptY - stLineC(a).stPoint.ptY


                                ' kx1 and ky1 are the centre vertex of b in the same frame. x2, y2
                                ' and kx2, ky2 are the start and end of offset segment b.
                                If b < UBound(stLineER3) + 1 Then
                                    x2 = stLineER3(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                    y2 = stLineER3(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                    kx1 = stLineC(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                    ky1 = stLineC(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                    kx2 = stLineER3(b).enPoint.ptX - stLineC(a).stPoint.ptX
                                    ky2 = stLineER3(b).enPoint.ptY - stLineC(a).stPoint.ptY
                                ElseIf b = (UBound(stLineER3) + 1) Then
                                    x2 = stLineER3(UBound(stLineER3)).enPoint.ptX - stLineC(a).stPoint.ptX
                                    y2 = stLineER3(UBound(stLineER3)).enPoint.ptY - stLineC(a).stPoint.ptY

                                    kx1 = stLineC(UBound(stLineC)).enPoint.ptX - stLineC(a).stPoint.ptX
                                    ky1 = stLineC(UBound(stLineC)).enPoint.ptY - stLineC(a).stPoint.ptY

                                    kx2 = stLineER3(UBound(stLineER3)).enPoint.ptX - stLineC(a).stPoint.ptX
                                    ky2 = stLineER3(UBound(stLineER3)).enPoint.ptY - stLineC(a).stPoint.ptY

                                End If


                                '弓型判定　建物の円弧判定方法と円の中心判定
                                '1/2辺 ＜かつ両方の建物が平面の場合　弓型を検出する
                                'この辺が平行に並んでいる場合、、、
                                '未対応　必ず交差する
                                'ハ
                                'イ．重なり時の」加工
                                'Dsd a.bの辺が一定長内の場合 αｂβabβαの順で検出 かっこ内の判定
                                'Dsd 弧度が中心点に一周分近づくと範囲外となって作図されないため複数個所作図しない

                                If bEdgeArc And Not bKanwa2 Then
                                    ' Arcs are used only when bEdgeArc is on and this side has no
                                    ' angle correction, meaning bKanwa2 is off. The radius is then
                                    ' the plain 3 m distance.
                                    KaiDst = 3000

                                    ' Two circles of radius KaiDst around the centre vertices of a
                                    ' and b can only meet when the vertices are less than 2 ×
                                    ' KaiDst apart, for example under 6000 for 3000. The previous
                                    ' segment's end (cx1, cy1) must also be set, meaning it is not
                                    ' at the local origin.
                                    If Math.Sqrt(kx1 ^ 2 + ky1 ^ 2) < KaiDst * 2 And (cx1 <> 0 Or cy1 <> 0) Then
                                        ' iY is the fill index for the values ArcIntSec returns.
                                        iY = 0
                                        ' The arguments are the previous end, this segment's
                                        ' start, the end of b − 1, the start of b, the two radii
                                        ' and centre vertex b. Values 0 and 1 are read around
                                        ' vertex a, and values 2 and 3 around vertex b.
                                        For Each buf In MyCal.ArcIntSec(cx1, cy1, dx1, dy1, x1, y1, x2, y2, KaiDst,
                                                          KaiDst, kx1, ky1)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next

                                        ' bm..an is the angular range around vertex a, from the
                                        ' previous offset segment's end to this segment's start.
                                        ' When an comes out smaller than bm, 2π is added so the
                                        ' range increases. For example, bm = 5.9 and an = 0.3
                                        ' becomes 0.3 + 6.283 = 6.583.
                                        bm = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                        an = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                        If an < bm Then
                                            an = an + PI * 2
                                        End If
                                        ' ss..tt is the angular range around vertex b, from the
                                        ' end of segment b − 1 to the start of segment b. It is
                                        ' made increasing in the same way.
                                        ss = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                        tt = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                        If tt < ss Then
                                            tt = tt + PI * 2
                                        End If
                                        '結果判定は形態判定の交点同様根によるぶれる可能性あり
                                        '但し、水平の時構成辺について根のぶれが無い限り等号はつけない
                                        ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                        ' ii and ff are the angles of the two returned points,
                                        ' each around its own vertex. Each is tested both as is
                                        ' and with 2π added. So ii = 0.1 falls inside the
                                        ' 5.9..6.583 range as 6.383.
                                        ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                        ' CutNo1 is reset for each b.
                                        CutNo1 = 0
                                        ' The test is skipped when either range has equal start
                                        ' and end angles by JdgSameAngle, because no arc is left
                                        ' to test against.
                                        If Not (MyCal.JdgSameAngle(bm, an) Or MyCal.JdgSameAngle(ss, tt)) Then
                                            ' Besides both angle ranges, the first point must have
                                            ' neither X nor Y exactly 0. The product test also
                                            ' rejects an all-zero result, which is what remains
                                            ' when nothing was returned.
                                            If (ii >= bm And ii <= an Or
                                                ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                (ff >= ss And ff <= tt Or
                                                ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                Not (TenKariSenLocal(0) * TenKariSenLocal(1) = 0) Then
                                                'イアの弓型にでてる場合はの判定ならいいような、、、
                                                'そうでなければ現在の開始点
                                                CutNo1 = b
                                                'イ切断前の直線の延長線
                                                stLineER3(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineER3(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineER3(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineER3(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                ' Segment a becomes the span between the two
                                                ' returned points. Every segment from a + 1 to
                                                ' CutNo1 − 1 is set to the same span, so those
                                                ' segments collapse onto it and drop out of the
                                                ' chain. Points are moved back from the local frame
                                                ' by adding the start of centre segment a.
                                                For iY = a + 1 To CutNo1 - 1
                                                    ' Indexes past the end wrap to the front. With
                                                    ' UBound 5, index 6 maps to 0 and index 7 maps to 1.
                                                    If iY <= UBound(stLineER3) Then
                                                        stLineER3(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineER3(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineER3(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineER3(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    Else
                                                        stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    End If
                                                Next
                                                'ロ切断開始点
                                                c = CutNo1

                                                ' iSepY records which cut ran (1 to 4). The later
                                                ' cuts in this b step are tested only while it is
                                                ' still 0. Setting c to the cut index also makes the
                                                ' outer loop skip start segments below it.
                                                iSepY = 1
                                            End If
                                        End If
                                    End If
                                    'ハ切断開始点が終点含め範囲外にある場合
                                    'Dsd a辺開始点 bの辺　各々の判定が必要だと思う
                                    'つまりa辺の開始点0°、水平、90所を取る設定にしたい
                                    If iSepY < 1 And (cx1 <> 0 Or cy1 <> 0) Then
                                        'Dsd a辺開始点と終点とa辺の段数軸の生成角度を取って→bの直線開始終点の角度と比較
                                        iY = 0
                                        ' This second arc test runs only if the first cut did not.
                                        ' It checks the arc around vertex a against segment b − 1,
                                        ' from ex1, ey1 to x1, y1.
                                        For Each buf In MyCal.ArcSegIntSec(cx1, cy1, dx1, dy1, ex1, ey1, x1, y1,
                                                               KaiDst)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next
                                        ' bm and an are recomputed because the first test may have
                                        ' been skipped by the distance check.
                                        bm = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                        an = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                        If an < bm Then
                                            an = an + PI * 2
                                        End If
                                        ' ii is the angle of the first returned point around
                                        ' vertex a.
                                        ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                        '始点はab含めて0never

                                        CutNo2 = 0
                                        ' A returned point of exactly (0, 0) is treated as no
                                        ' result.
                                        If Not (TenKariSenLocal(0) = 0 And TenKariSenLocal(1) = 0) Then
                                            ' The returned point must lie within segment ex1 → x1.
                                            ' This is checked as a 0..1 ratio per coordinate. Each
                                            ' difference is checked for zero before it is used as
                                            ' a divisor.
                                            If (x1 - ex1) <> 0 And (y1 - ey1) <> 0 Then
                                                ' For example, with ex1 = 0, x1 = 1000 and a
                                                ' returned X of 250, the ratio is 0.25 and passes. A
                                                ' returned X of 1200 gives 1.2 and fails. Y is
                                                ' checked the same way.
                                                If (ii >= bm And ii <= an Or
                                                    ii + PI * 2 >= bm And ii + PI * 2 <=
                                                    an) And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 _
                                                    And (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And
                                                    (TenKariSenLocal(3) - ey1) / (y1 - ey1) <=
                                                    1 Then

                                                    ' This cut ends on segment b − 1.
                                                    CutNo2 = b - 1
                                                End If

                                            ElseIf (x1 - ex1) <> 0 And y1 - ey1 < DstKpsn Then
                                                ' This branch is reached only when one difference is
                                                ' exactly 0, so the DstKpsn comparison always holds.
                                                ' The branch checks only the coordinate that still
                                                ' changes. When both differences are 0, no branch
                                                ' runs and no cut is made.
                                                If (ii >= bm And ii <= an Or
                                                    ii + PI * 2 >= bm And ii + PI * 2 <=
                                                    an) And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 Then

                                                    ' Segment b − 1 has a constant Y here, so only the X
                                                    ' ratio was checked.
                                                    CutNo2 = b - 1
                                                End If

                                            ElseIf x1 - ex1 < DstKpsn And (y1 - ey1) <> 0 Then
                                                If (ii >= bm And ii <= an Or
                                                    ii + PI * 2 >= bm And ii + PI * 2 <=
                                                    an) And
                                                    (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And
                                                       (TenKariSenLocal(3) - ey1) / (y1 - ey1) <=
                                                       1 Then
                                                    ' Segment b − 1 has a constant X here, so only the Y
                                                    ' ratio was checked.
                                                    CutNo2 = b - 1
                                                End If
                                            End If
                                        End If

                                        ' CutNo2 starts at 0, and b − 1 is at least 1 because b
                                        ' starts at a + 2. So this test is true only when a cut
                                        ' was found. Segment a takes the arc span, b − 1 starts at
                                        ' the span's end, and the segments in between collapse
                                        ' onto the span.
                                        If CutNo2 = b - 1 Then
                                            'イ切断前の直線の延長線
                                            stLineER3(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                            stLineER3(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                            stLineER3(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineER3(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            ' Indexes past the end wrap to the front, as in the
                                            ' first test.
                                            If CutNo2 <= UBound(stLineER3) Then
                                                ' Segment b − 1 now starts at the span's end, so the
                                                ' chain runs from a's span straight into it.
                                                stLineER3(CutNo2).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineER3(CutNo2).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            Else
                                                stLineER3(CutNo2 - UBound(stLineER3) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineER3(CutNo2 - UBound(stLineER3) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            End If
                                            ' Segments a + 1 to b − 2 collapse onto the span. With
                                            ' a = 0 and b = 4, those are segments 1 and 2.
                                            For iY = a + 1 To CutNo2 - 1
                                                If iY <= UBound(stLineER3) Then
                                                    stLineER3(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                    stLineER3(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                    stLineER3(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineER3(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                Else
                                                    stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                    stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                    stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                End If
                                            Next
                                            'ロ切断開始点
                                            c = CutNo2
                                            ' 2 records that the arc-to-segment cut around vertex
                                            ' a ran.
                                            iSepY = 2
                                        End If
                                    End If


                                End If
                                ' CutNo3 is reset for each b.
                                CutNo3 = 0
                                'イa'b'の交点をだす　但し一つでも延長線に乗っていたら処理しない
                                If MyCal.JdgLineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2) And
                                    iSepY < 1 Then
                                    ' This is a straight cut, used when no arc cut ran. Where
                                    ' segment a crosses segment b, a ends at the first returned
                                    ' point and b starts at the second. The segments between them
                                    ' collapse.
                                    CutNo3 = b
                                    iY = 0
                                    ' Both segments are in the frame of centre vertex a, so the
                                    ' returned points are moved back by adding that vertex.
                                    For Each buf In MyCal.LineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2)
                                        TenKariSenLocal(iY) = buf
                                        iY += 1
                                    Next
                                    'イ切断前の直線の延長線
                                    stLineER3(a).enPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                    stLineER3(a).enPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                    ' In the closing case CutNo3 is UBound + 1 and wraps to 0.
                                    ' With UBound 5, b = 6 moves the start of segment 0.
                                    If CutNo3 <= UBound(stLineER3) Then
                                        stLineER3(CutNo3).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                        stLineER3(CutNo3).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                    Else
                                        stLineER3(CutNo3 - UBound(stLineER3) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                        stLineER3(CutNo3 - UBound(stLineER3) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                    End If
                                    For iY = a + 1 To CutNo3 - 1
                                        If iY <= UBound(stLineER3) Then
                                            stLineER3(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                            stLineER3(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                            stLineER3(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineER3(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        Else
                                            stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                            stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                            stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        End If
                                    Next
                                    'ロ切断開始点
                                    c = CutNo3
                                    ' 3 records that the straight cut ran.
                                    iSepY = 3
                                End If
                                'イ 弧線が外部にある場合の角度検出
                                'この二つは同時に発生しない筈　片方0
                                'この０の処理はbkanwa1,2が複数の場合が適用しない
                                kx1 = 0

                                ky1 = 0
                                ' For the fourth test the frame moves to the start of centre
                                ' segment b, or to the end of the last centre segment for the
                                ' closing case. This is why kx1 and ky1 were set to 0 just above.
                                ' LinePnt keeps that vertex to move the cut points back.
                                If b < UBound(stLineER3) + 1 Then
                                    ' LinePnt holds centre vertex b, which is used to move the
                                    ' points back afterwards.
                                    LinePnt(0) = stLineC(b).stPoint.ptX
                                    LinePnt(1) = stLineC(b).stPoint.ptY
                                    ' These values are read again from stLineER3, so any change a
                                    ' cut made earlier in this b step is seen here.
                                    dx1 = stLineER3(a).stPoint.ptX - stLineC(b).stPoint.ptX
                                    dy1 = stLineER3(a).stPoint.ptY - stLineC(b).stPoint.ptY
                                    x1 = stLineER3(b - 1).enPoint.ptX - stLineC(b).stPoint.ptX
                                    y1 = stLineER3(b - 1).enPoint.ptY - stLineC(b).stPoint.ptY
                                    dx2 = stLineER3(a).enPoint.ptX - stLineC(b).stPoint.ptX
                                    dy2 = stLineER3(a).enPoint.ptY - stLineC(b).stPoint.ptY
                                    x2 = stLineER3(b).stPoint.ptX - stLineC(b).stPoint.ptX
                                    y2 = stLineER3(b).stPoint.ptY - stLineC(b).stPoint.ptY
                                ElseIf b = (UBound(stLineER3) + 1) Then
                                    LinePnt(0) = stLineC(UBound(stLineC)).enPoint.ptX
                                    LinePnt(1) = stLineC(UBound(stLineC)).enPoint.ptY
                                    dx1 = stLineER3(a).stPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    dy1 = stLineER3(a).stPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                    x1 = stLineER3(b - 1).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    y1 = stLineER3(b - 1).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY

                                    dx2 = stLineER3(a).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    dy2 = stLineER3(a).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                    x2 = stLineER3(UBound(stLineER3)).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    y2 = stLineER3(UBound(stLineER3)).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                End If
                                ' The fourth test runs only with arcs on for this side.
                                If bEdgeArc And Not bKanwa2 Then
                                    KaiDst = 3000
                                    ' It also needs that no cut has run yet in this b step.
                                    If iSepY < 1 Then
                                        iY = 0
                                        ' This is the arc around vertex b, tested against segment
                                        ' a. The point is kept when its angle lies between the
                                        ' ends of b − 1 and b around that vertex, and it falls
                                        ' within segment a.
                                        For Each buf In MyCal.ArcSegIntSec(x1, y1, x2, y2, dx1, dy1, dx2, dy2,
                                                               KaiDst)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next

                                        ' ss..tt is the range around vertex b, from the end of b −
                                        ' 1 to the start of b. kx1 and ky1 are 0 here.
                                        ss = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                        tt = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                        If tt < ss Then
                                            tt = tt + PI * 2
                                        End If
                                        ' ff is the angle of the second returned point around
                                        ' vertex b.
                                        ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                        '始点はab含めて0never

                                        CutNo4 = 0
                                        ' The same per-coordinate ratio checks as in the second
                                        ' test. This time the point is checked against segment a,
                                        ' dx1 → dx2.
                                        If Not (TenKariSenLocal(2) = 0 And TenKariSenLocal(3) = 0) Then
                                            ' The point must lie within segment a, checked per
                                            ' coordinate as in the second test.
                                            If (dx2 - dx1) <> 0 And (dy2 - dy1) <> 0 Then
                                                If (ff >= ss And ff <= tt Or
                                                    ff + PI * 2 >= ss And ff + PI * 2 <=
                                                    tt) And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 _
                                                    And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And
                                                    (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <=
                                                    1 Then

                                                    ' This cut ends at segment b.
                                                    CutNo4 = b
                                                End If

                                            ElseIf (dx2 - dx1) <> 0 And dy2 - dy1 < DstKpsn Then
                                                If (ff >= ss And ff <= tt Or
                                                    ff + PI * 2 >= ss And ff + PI * 2 <=
                                                    tt) And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 Then

                                                    ' Segment a has a constant Y here, so only the X
                                                    ' ratio is checked.
                                                    CutNo4 = b
                                                End If

                                            ElseIf dx2 - dx1 < DstKpsn And (dy2 - dy1) <> 0 Then
                                                If (ff >= ss And ff <= tt Or
                                                    ff + PI * 2 >= ss And ff + PI * 2 <=
                                                    tt) And
                                                    (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And
                                                       (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <=
                                                       1 Then
                                                    ' Segment a has a constant X here, so only the Y
                                                    ' ratio is checked.
                                                    CutNo4 = b
                                                End If
                                            End If
                                        End If
                                        ' CutNo4 also starts at 0 while b is at least 2. Segment a
                                        ' ends on the arc and the segments between a and b
                                        ' collapse. Segment b itself is not moved.
                                        If CutNo4 = b Then
                                            'イ切断前の直線の延長線
                                            stLineER3(a).enPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                            stLineER3(a).enPoint.ptY = TenKariSenLocal(1) + LinePnt(1)

                                            ' Points are moved back by LinePnt, which is vertex b,
                                            ' not the start of centre segment a. Segment a keeps
                                            ' its start.
                                            For iY = a + 1 To CutNo4 - 1
                                                If iY <= UBound(stLineER3) Then
                                                    stLineER3(iY).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                    stLineER3(iY).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                    stLineER3(iY).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                    stLineER3(iY).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                Else
                                                    stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                    stLineER3(iY - UBound(stLineER3) - 1).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                    stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                    stLineER3(iY - UBound(stLineER3) - 1).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                End If
                                            Next
                                            'ロ切断開始点
                                            c = CutNo4
                                            iSepY = 4
                                        End If
                                    End If
                                End If

                            Next
                        End If
                    Next

                End If


                '弧線かつ一定長未満の場合

                If Not bEdgeArc Or bKanwa2 Then
                    ' This runs when arcs are off or this side is corrected. Where consecutive
                    ' centre segments touch, with end and start within 0.1 in both X and Y, their
                    ' offsets are extended or cut to their crossing. It sits inside the two-run
                    ' loop, so it runs twice.
                    For a = 0 To UBound(stLineER3) - 1
                        ' Centre segments that do not touch within 0.1 are left with their plain
                        ' offsets.
                        If Math.Abs(stLineC(a).enPoint.ptX - stLineC(a + 1).stPoint.ptX) < 0.1 And
                            Math.Abs(stLineC(a).enPoint.ptY - stLineC(a + 1).stPoint.ptY) < 0.1 Then
                            ' cx1 to cy2 are offset a, and x1 to y2 below are offset a + 1.
                            cx1 = stLineER3(a).stPoint.ptX
                            cy1 = stLineER3(a).stPoint.ptY
                            cx2 = stLineER3(a).enPoint.ptX
                            cy2 = stLineER3(a).enPoint.ptY

                            x1 = stLineER3(a + 1).stPoint.ptX
                            y1 = stLineER3(a + 1).stPoint.ptY
                            x2 = stLineER3(a + 1).enPoint.ptX
                            y2 = stLineER3(a + 1).enPoint.ptY
                            ' Math.Abs makes a negative angle positive. A 90° turn is joined at
                            ' its crossing, while a 5° turn keeps its ends.
                            Gikakud = Math.Abs(MyCal.SegAngle(cx1, cy1, cx2, cy2, x1, y1, x2, y2))
                            ' Pairs closer than 10° to parallel, meaning under 10° or over 350°,
                            ' keep their ends. They are not joined at a far-off crossing.
                            If Not (MyCal.RadToDeg(Gikakud) < 10 Or MyCal.RadToDeg(Gikakud) > 350) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' Segment a ends, and segment a + 1 starts, at the first two
                                ' returned values.
                                stLineER3(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineER3(a).enPoint.ptY = TenKariSenLocal(1)

                                stLineER3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineER3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                End If
            Next
            ' 5 m right side. It follows the same steps as the 3 m right side, using dKanwDst2_5
            ' for the offset and 5000 as the arc radius.
            SepY = UBound(stLineC)
            ' stLineER5 is built from the same centre chain and is independent of stLineER3.
            ReDim stLineER5(SepY)
            For a = 0 To SepY
                ' dKanwDst2_5 is 5000 without correction. With correction it lies between 4000 and
                ' 5000; for example, θ = 20 gives 5000 × 0.9728 = 4864.
                MoveDst = dKanwDst2_5(a)
                cx1 = stLineC(a).stPoint.ptX
                cy1 = stLineC(a).stPoint.ptY
                cx2 = stLineC(a).enPoint.ptX
                cy2 = stLineC(a).enPoint.ptY
                b = 0
                ' The four returned values are the start and end of the moved 5 m segment.
                For Each buf In MyCal.VecParaMoveRight(cx1, cy1, cx2, cy2, MoveDst)
                    TenKariSenLocal(b) = buf
                    b = b + 1
                Next
                '直線端部の処理
                stLineER5(a).stPoint.ptX = TenKariSenLocal(0)
                stLineER5(a).stPoint.ptY = TenKariSenLocal(1)
                stLineER5(a).enPoint.ptX = TenKariSenLocal(2)
                stLineER5(a).enPoint.ptY = TenKariSenLocal(3)
            Next


            ' As on the 3 m line, the corner cut is skipped when RoupFlg = 1, but without a
            ' warning this time.
            If RoupFlg <> 1 Then
                ReDim stPolyLine(SepY)
                If SepY > 0 Then
                    ' The corner angles come from the 5 m offsets themselves, not from the 3 m
                    ' ones.
                    Call ChckWork.LinetoPolygon(stLineER5, stPolyLine)
                    For a = 0 To SepY - 1
                        cx1 = stLineER5(a).stPoint.ptX
                        cy1 = stLineER5(a).stPoint.ptY
                        cx2 = stLineER5(a).enPoint.ptX
                        cy2 = stLineER5(a).enPoint.ptY

                        ' Corners with an inAngle of at most PI are cut to the crossing, as on the
                        ' 3 m line.
                        If stPolyLine(a + 1).inAngle <= PI Then
                            '隣が凸なら交差判定
                            x1 = stLineER5(a + 1).stPoint.ptX
                            y1 = stLineER5(a + 1).stPoint.ptY
                            x2 = stLineER5(a + 1).enPoint.ptX
                            y2 = stLineER5(a + 1).enPoint.ptY
                            ' The corner is cut only when the two 5 m segments cross.
                            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                stLineER5(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineER5(a).enPoint.ptY = TenKariSenLocal(1)
                                stLineER5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineER5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                End If
            End If

            ' The fold and wrap-around steps below repeat the 3 m ones. They also assume SepY is
            ' at least 1.
            SepY = UBound(stLineER5)

            '折り返している辺が平行な場合の処理（ループ処理は別でやる必要がある）
            For a = 0 To SepY - 2
                ' The fold step on the 5 m line tests segment a against a + 2, as on the 3 m line.
                cx1 = stLineER5(a).stPoint.ptX
                cy1 = stLineER5(a).stPoint.ptY
                cx2 = stLineER5(a).enPoint.ptX
                cy2 = stLineER5(a).enPoint.ptY

                x1 = stLineER5(a + 2).stPoint.ptX
                y1 = stLineER5(a + 2).stPoint.ptY
                x2 = stLineER5(a + 2).enPoint.ptX
                y2 = stLineER5(a + 2).enPoint.ptY
                iY = 0
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    stLineER5(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineER5(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineER5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                    stLineER5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                    stLineER5(a + 1).enPoint.ptX = TenKariSenLocal(0)
                    stLineER5(a + 1).enPoint.ptY = TenKariSenLocal(1)
                    stLineER5(a + 2).stPoint.ptX = TenKariSenLocal(2)
                    stLineER5(a + 2).stPoint.ptY = TenKariSenLocal(3)
                End If
            Next
            ' Wrap-around step: the last-but-one segment against segment 0.
            a = SepY - 1
            ' With SepY = 1 this compares segment 0 with itself.
            cx1 = stLineER5(a).stPoint.ptX
            cy1 = stLineER5(a).stPoint.ptY
            cx2 = stLineER5(a).enPoint.ptX
            cy2 = stLineER5(a).enPoint.ptY
            x1 = stLineER5(0).stPoint.ptX
            y1 = stLineER5(0).stPoint.ptY
            x2 = stLineER5(0).enPoint.ptX
            y2 = stLineER5(0).enPoint.ptY
            iY = 0
            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                n = 0
                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                    TenKariSenLocal(n) = buf
                    n = n + 1
                Next
                stLineER5(a).enPoint.ptX = TenKariSenLocal(0)
                stLineER5(a).enPoint.ptY = TenKariSenLocal(1)
                stLineER5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                stLineER5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                stLineER5(a + 1).enPoint.ptX = TenKariSenLocal(0)
                stLineER5(a + 1).enPoint.ptY = TenKariSenLocal(1)
                stLineER5(0).stPoint.ptX = TenKariSenLocal(2)
                stLineER5(0).stPoint.ptY = TenKariSenLocal(3)
            End If

            ' Wrap-around step: the last segment against segment 1.
            a = SepY
            ' With SepY = 1 this compares segment 1 with itself.
            cx1 = stLineER5(a).stPoint.ptX
            cy1 = stLineER5(a).stPoint.ptY
            cx2 = stLineER5(a).enPoint.ptX
            cy2 = stLineER5(a).enPoint.ptY
            x1 = stLineER5(1).stPoint.ptX
            y1 = stLineER5(1).stPoint.ptY
            x2 = stLineER5(1).enPoint.ptX
            y2 = stLineER5(1).enPoint.ptY
            iY = 0
            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                n = 0
                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                    TenKariSenLocal(n) = buf
                    n = n + 1
                Next
                stLineER5(a).enPoint.ptX = TenKariSenLocal(0)
                stLineER5(a).enPoint.ptY = TenKariSenLocal(1)
                stLineER5(0).stPoint.ptX = TenKariSenLocal(0)
                stLineER5(0).stPoint.ptY = TenKariSenLocal(1)
                stLineER5(0).enPoint.ptX = TenKariSenLocal(0)
                stLineER5(0).enPoint.ptY = TenKariSenLocal(1)
                stLineER5(1).stPoint.ptX = TenKariSenLocal(2)
                stLineER5(1).stPoint.ptY = TenKariSenLocal(3)
            End If

            ' The cut pass runs twice, as on the 3 m line.
            For h = 0 To 1
                '外側にでた考え方
                If RoupFlg = 0 Then
                    ' c is reset at the start of each of the two runs.
                    c = -1
                    For a = 0 To SepY
                        If a >= c Then
                            For b = a + 2 To UBound(stLineER5) + 1
                                ' At most one cut is made in each b step.
                                iSepY = 0
                                If a > 0 Then
                                    ' The previous end is taken from stLineER5, relative to the
                                    ' start of centre segment a.
                                    cx1 = stLineER5(a - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                    cy1 = stLineER5(a - 1).enPoint.ptY - stLineC(a).stPoint.ptY
                                Else
                                    cx1 = 0
                                    cy1 = 0
                                End If

                                ' The frame is the start of centre segment a.
                                dx1 = stLineER5(a).stPoint.ptX - stLineC(a).stPoint.ptX
                                dy1 = stLineER5(a).stPoint.ptY - stLineC(a).stPoint.ptY

                                dx2 = stLineER5(a).enPoint.ptX - stLineC(a).stPoint.ptX
                                dy2 = stLineER5(a).enPoint.ptY - stLineC(a).stPoint.ptY

                                ' The end and start of segment b − 1 on the 5 m line.
                                x1 = stLineER5(b - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                y1 = stLineER5(b - 1).enPoint.ptY - stLineC(a).stPoint.ptY

                                ex1 = stLineER5(b - 1).stPoint.ptX - stLineC(a).stPoint.ptX
                                ey1 = stLineER5(b - 1).stPoint.ptY - stLineC(a).stPoint.ptY


                                If b < UBound(stLineER5) + 1 Then
                                    x2 = stLineER5(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                    y2 = stLineER5(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                    kx1 = stLineC(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                    ky1 = stLineC(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                    kx2 = stLineER5(b).enPoint.ptX - stLineC(a).stPoint.ptX
                                    ky2 = stLineER5(b).enPoint.ptY - stLineC(a).stPoint.ptY
                                ElseIf b = (UBound(stLineER5) + 1) Then
                                    ' Closing case: segment b is the single point at the last
                                    ' offset's end.
                                    x2 = stLineER5(UBound(stLineER5)).enPoint.ptX - stLineC(a).stPoint.ptX
                                    y2 = stLineER5(UBound(stLineER5)).enPoint.ptY - stLineC(a).stPoint.ptY

                                    kx1 = stLineC(UBound(stLineC)).enPoint.ptX - stLineC(a).stPoint.ptX
                                    ky1 = stLineC(UBound(stLineC)).enPoint.ptY - stLineC(a).stPoint.ptY

                                    kx2 = stLineER5(UBound(stLineER5)).enPoint.ptX - stLineC(a).stPoint.ptX
                                    ky2 = stLineER5(UBound(stLineER5)).enPoint.ptY - stLineC(a).stPoint.ptY

                                End If

                                '弓型判定　建物の円弧判定方法と円の中心判定
                                '1/2辺 ＜かつ両方の建物が平面の場合　弓型を検出する
                                'この辺が平行に並んでいる場合、、、
                                '未対応　必ず交差する
                                'ハ
                                'イ．重なり時の」加工
                                'Dsd a.bの辺が一定長内の場合 αｂβabβαの順で検出 かっこ内の判定
                                'Dsd 弧度が中心点に一周分近づくと範囲外となって作図されないため複数個所作図しない

                                If bEdgeArc And Not bKanwa2 Then
                                    ' With KaiDst at 5000, the vertices must be under 10000 apart
                                    ' for the two arcs to meet.
                                    KaiDst = 5000

                                    ' With KaiDst = 5000, vertex b must lie within 10000 of vertex
                                    ' a, and the previous end must be set.
                                    If Math.Sqrt(kx1 ^ 2 + ky1 ^ 2) < KaiDst * 2 And (cx1 <> 0 Or cy1 <> 0) Then
                                        iY = 0
                                        ' Values 0 and 1 are read around vertex a, and values 2
                                        ' and 3 around vertex b.
                                        For Each buf In MyCal.ArcIntSec(cx1, cy1, dx1, dy1, x1, y1, x2, y2, KaiDst,
                                                          KaiDst, kx1, ky1)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next

                                        ' The ranges are made increasing by adding 2π, as on the 3
                                        ' m line.
                                        bm = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                        an = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                        If an < bm Then
                                            an = an + PI * 2
                                        End If
                                        ' ss..tt is the range around vertex b, from the end of b −
                                        ' 1 to the start of b.
                                        ss = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                        tt = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                        If tt < ss Then
                                            tt = tt + PI * 2
                                        End If
                                        '結果判定は形態判定の交点同様根によるぶれる可能性あり
                                        '但し、水平の時構成辺について根のぶれが無い限り等号はつけない
                                        ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                        ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                        ' CutNo1 is reset for each b.
                                        CutNo1 = 0
                                        ' Zero-width ranges are skipped, and points with an X or Y
                                        ' of 0 are rejected.
                                        If Not (MyCal.JdgSameAngle(bm, an) Or MyCal.JdgSameAngle(ss, tt)) Then
                                            ' Both angles must fall in range, and the first point
                                            ' needs a nonzero X and Y.
                                            If (ii >= bm And ii <= an Or
                                                ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                (ff >= ss And ff <= tt Or
                                                ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                Not (TenKariSenLocal(0) * TenKariSenLocal(1) = 0) Then
                                                'イアの弓型にでてる場合はの判定ならいいような、、、
                                                'そうでなければ現在の開始点
                                                CutNo1 = b
                                                'イ切断前の直線の延長線
                                                stLineER5(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineER5(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineER5(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineER5(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                ' Segments a + 1 to b − 1 collapse onto the span,
                                                ' which is moved back by the start of centre segment
                                                ' a.
                                                For iY = a + 1 To CutNo1 - 1
                                                    If iY <= UBound(stLineER5) Then
                                                        stLineER5(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineER5(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineER5(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineER5(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    Else
                                                        ' Indexes past the end wrap to the front.
                                                        stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    End If
                                                Next
                                                'ロ切断開始点
                                                c = CutNo1

                                                ' This marks the cut type, so the later tests for
                                                ' this b are skipped.
                                                iSepY = 1
                                            End If
                                        End If
                                    End If
                                    'ハ切断開始点が終点含め範囲外にある場合
                                    'Dsd a辺開始点 bの辺　各々の判定が必要だと思う
                                    'つまりa辺の開始点0°、水平、90所を取る設定にしたい
                                    If iSepY < 1 And (cx1 <> 0 Or cy1 <> 0) Then
                                        'Dsd a辺開始点と終点とa辺の段数軸の生成角度を取って→bの直線開始終点の角度と比較
                                        iY = 0
                                        ' Arc around vertex a, tested against segment b − 1.
                                        For Each buf In MyCal.ArcSegIntSec(cx1, cy1, dx1, dy1, ex1, ey1, x1, y1,
                                                               KaiDst)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next
                                        ' bm and an are recomputed because the first test may have
                                        ' been skipped.
                                        bm = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                        an = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                        If an < bm Then
                                            an = an + PI * 2
                                        End If
                                        ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                        '始点はab含めて0never

                                        CutNo2 = 0
                                        ' A returned point of (0, 0) counts as no result.
                                        If Not (TenKariSenLocal(0) = 0 And TenKariSenLocal(1) = 0) Then
                                            ' For example, with ey1 = 500, y1 = 1500 and a
                                            ' returned Y of 900, the Y ratio is 0.4 and passes.
                                            If (x1 - ex1) <> 0 And (y1 - ey1) <> 0 Then
                                                If (ii >= bm And ii <= an Or
                                                    ii + PI * 2 >= bm And ii + PI * 2 <=
                                                    an) And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 _
                                                    And (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And
                                                    (TenKariSenLocal(3) - ey1) / (y1 - ey1) <=
                                                    1 Then

                                                    ' The cut ends on segment b − 1.
                                                    CutNo2 = b - 1
                                                End If

                                            ElseIf (x1 - ex1) <> 0 And y1 - ey1 < DstKpsn Then
                                                ' As on the 3 m line, this branch is reached only
                                                ' when one difference is exactly 0.
                                                If (ii >= bm And ii <= an Or
                                                    ii + PI * 2 >= bm And ii + PI * 2 <=
                                                    an) And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And
                                                    (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 Then

                                                    ' Segment b − 1 has a constant Y here.
                                                    CutNo2 = b - 1
                                                End If

                                            ElseIf x1 - ex1 < DstKpsn And (y1 - ey1) <> 0 Then
                                                If (ii >= bm And ii <= an Or
                                                    ii + PI * 2 >= bm And ii + PI * 2 <=
                                                    an) And
                                                    (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And
                                                       (TenKariSenLocal(3) - ey1) / (y1 - ey1) <=
                                                       1 Then
                                                    ' Segment b − 1 has a constant X here.
                                                    CutNo2 = b - 1
                                                End If
                                            End If
                                        End If

                                        ' b − 1 is at least 1, so this is true only when a cut was
                                        ' found.
                                        If CutNo2 = b - 1 Then
                                            'イ切断前の直線の延長線
                                            stLineER5(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                            stLineER5(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                            stLineER5(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineER5(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            If CutNo2 <= UBound(stLineER5) Then
                                                stLineER5(CutNo2).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineER5(CutNo2).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            Else
                                                stLineER5(CutNo2 - UBound(stLineER5) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineER5(CutNo2 - UBound(stLineER5) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            End If
                                            ' Segments a + 1 to b − 2 collapse onto the span.
                                            For iY = a + 1 To CutNo2 - 1
                                                If iY <= UBound(stLineER5) Then
                                                    stLineER5(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                    stLineER5(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                    stLineER5(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineER5(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                Else
                                                    stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                    stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                    stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                End If
                                            Next
                                            'ロ切断開始点
                                            c = CutNo2
                                            iSepY = 2
                                        End If
                                    End If


                                End If
                                ' CutNo3 is reset for each b.
                                CutNo3 = 0
                                'イa'b'の交点をだす　但し一つでも延長線に乗っていたら処理しない
                                If MyCal.JdgLineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2) And
                                    iSepY < 1 Then
                                    ' Straight cut where segment a crosses segment b.
                                    CutNo3 = b
                                    iY = 0
                                    ' Both segments are in the frame of vertex a, and the results
                                    ' are moved back by its start.
                                    For Each buf In MyCal.LineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2)
                                        TenKariSenLocal(iY) = buf
                                        iY += 1
                                    Next
                                    'イ切断前の直線の延長線
                                    stLineER5(a).enPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                    stLineER5(a).enPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                    ' In the closing case CutNo3 wraps to 0, so segment 0's start
                                    ' is moved.
                                    If CutNo3 <= UBound(stLineER5) Then
                                        stLineER5(CutNo3).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                        stLineER5(CutNo3).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                    Else
                                        stLineER5(CutNo3 - UBound(stLineER5) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                        stLineER5(CutNo3 - UBound(stLineER5) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                    End If
                                    ' The segments between a and b collapse onto the cut points.
                                    For iY = a + 1 To CutNo3 - 1
                                        If iY <= UBound(stLineER5) Then
                                            stLineER5(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                            stLineER5(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                            stLineER5(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineER5(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        Else
                                            stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                            stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                            stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        End If
                                    Next
                                    'ロ切断開始点
                                    c = CutNo3
                                    iSepY = 3
                                End If
                                'イ 弧線が外部にある場合の角度検出
                                'この二つは同時に発生しない筈　片方0
                                'この０の処理はbkanwa1,2が複数の場合が適用しない
                                kx1 = 0

                                ky1 = 0
                                ' The frame moves to the centre vertex of b for the fourth test.
                                If b < UBound(stLineER5) + 1 Then
                                    ' LinePnt holds centre vertex b, which is used to move the
                                    ' points back.
                                    LinePnt(0) = stLineC(b).stPoint.ptX
                                    LinePnt(1) = stLineC(b).stPoint.ptY
                                    dx1 = stLineER5(a).stPoint.ptX - stLineC(b).stPoint.ptX
                                    dy1 = stLineER5(a).stPoint.ptY - stLineC(b).stPoint.ptY
                                    x1 = stLineER5(b - 1).enPoint.ptX - stLineC(b).stPoint.ptX
                                    y1 = stLineER5(b - 1).enPoint.ptY - stLineC(b).stPoint.ptY
                                    dx2 = stLineER5(a).enPoint.ptX - stLineC(b).stPoint.ptX
                                    dy2 = stLineER5(a).enPoint.ptY - stLineC(b).stPoint.ptY
                                    x2 = stLineER5(b).stPoint.ptX - stLineC(b).stPoint.ptX
                                    y2 = stLineER5(b).stPoint.ptY - stLineC(b).stPoint.ptY
                                ElseIf b = (UBound(stLineER5) + 1) Then
                                    LinePnt(0) = stLineC(UBound(stLineC)).enPoint.ptX
                                    LinePnt(1) = stLineC(UBound(stLineC)).enPoint.ptY
                                    dx1 = stLineER5(a).stPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    dy1 = stLineER5(a).stPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                    x1 = stLineER5(b - 1).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    y1 = stLineER5(b - 1).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY

                                    dx2 = stLineER5(a).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    dy2 = stLineER5(a).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                    x2 = stLineER5(UBound(stLineER5)).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                    y2 = stLineER5(UBound(stLineER5)).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                End If
                                ' Arc around vertex b, tested against segment a. The 5 m radius is
                                ' used.
                                If bEdgeArc And Not bKanwa2 Then
                                    ' The fourth test uses the 5 m radius.
                                    KaiDst = 5000
                                    If iSepY < 1 Then
                                        iY = 0
                                        For Each buf In MyCal.ArcSegIntSec(x1, y1, x2, y2, dx1, dy1, dx2, dy2,
                                                               KaiDst)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next

                                        ' ss..tt is the range around vertex b from the end of b −
                                        ' 1 to the start of b, with kx1 and ky1 at 0.
                                        ss = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                        tt = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                        If tt < ss Then
                                            tt = tt + PI * 2
                                        End If
                                        ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                        '始点はab含めて0never

                                        CutNo4 = 0
                                        ' A second returned point of (0, 0) counts as no result.
                                        If Not (TenKariSenLocal(2) = 0 And TenKariSenLocal(3) = 0) Then
                                            If (dx2 - dx1) <> 0 And (dy2 - dy1) <> 0 Then
                                                If (ff >= ss And ff <= tt Or
                                                    ff + PI * 2 >= ss And ff + PI * 2 <=
                                                    tt) And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 _
                                                    And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And
                                                    (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <=
                                                    1 Then

                                                    ' This cut ends at segment b.
                                                    CutNo4 = b
                                                End If

                                            ElseIf (dx2 - dx1) <> 0 And dy2 - dy1 < DstKpsn Then
                                                If (ff >= ss And ff <= tt Or
                                                    ff + PI * 2 >= ss And ff + PI * 2 <=
                                                    tt) And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And
                                                    (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 Then

                                                    ' Segment a has a constant Y here.
                                                    CutNo4 = b
                                                End If

                                            ElseIf dx2 - dx1 < DstKpsn And (dy2 - dy1) <> 0 Then
                                                If (ff >= ss And ff <= tt Or
                                                    ff + PI * 2 >= ss And ff + PI * 2 <=
                                                    tt) And
                                                    (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And
                                                       (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <=
                                                       1 Then
                                                    ' Segment a has a constant X here.
                                                    CutNo4 = b
                                                End If
                                            End If
                                        End If
                                        ' Segment a ends on the arc. The segments up to b
                                        ' collapse, and b is not moved.
                                        If CutNo4 = b Then
                                            'イ切断前の直線の延長線
                                            stLineER5(a).enPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                            stLineER5(a).enPoint.ptY = TenKariSenLocal(1) + LinePnt(1)

                                            ' The segments between a and b collapse, moved back by
                                            ' LinePnt.
                                            For iY = a + 1 To CutNo4 - 1
                                                If iY <= UBound(stLineER5) Then
                                                    stLineER5(iY).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                    stLineER5(iY).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                    stLineER5(iY).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                    stLineER5(iY).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                Else
                                                    stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                    stLineER5(iY - UBound(stLineER5) - 1).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                    stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                    stLineER5(iY - UBound(stLineER5) - 1).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                End If
                                            Next
                                            'ロ切断開始点
                                            c = CutNo4
                                            iSepY = 4
                                        End If
                                    End If
                                End If

                            Next
                        End If
                    Next

                End If


                '弧線かつ一定長未満の場合

                If Not bEdgeArc Or bKanwa2 Then
                    ' Corner joins without arcs, with the same 0.1 touch limit and the same 10°
                    ' limit as on the 3 m line.
                    For a = 0 To UBound(stLineER5) - 1
                        ' The centre segments count as touching only when the end of a and the
                        ' start of a + 1 differ by less than 0.1 in both X and Y.
                        If Math.Abs(stLineC(a).enPoint.ptX - stLineC(a + 1).stPoint.ptX) < 0.1 And
                            Math.Abs(stLineC(a).enPoint.ptY - stLineC(a + 1).stPoint.ptY) < 0.1 Then
                            cx1 = stLineER5(a).stPoint.ptX
                            cy1 = stLineER5(a).stPoint.ptY
                            cx2 = stLineER5(a).enPoint.ptX
                            cy2 = stLineER5(a).enPoint.ptY

                            x1 = stLineER5(a + 1).stPoint.ptX
                            y1 = stLineER5(a + 1).stPoint.ptY
                            x2 = stLineER5(a + 1).enPoint.ptX
                            y2 = stLineER5(a + 1).enPoint.ptY
                            ' The angle is between consecutive 5 m offsets.
                            Gikakud = Math.Abs(MyCal.SegAngle(cx1, cy1, cx2, cy2, x1, y1, x2, y2))
                            If Not (MyCal.RadToDeg(Gikakud) < 10 Or MyCal.RadToDeg(Gikakud) > 350) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' Offset a ends, and offset a + 1 starts, at the returned
                                ' crossing.
                                stLineER5(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineER5(a).enPoint.ptY = TenKariSenLocal(1)

                                stLineER5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineER5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                End If
            Next
        End If

        ' Left side, drawn in RinchiMode 0 and 1. It uses building 1's distances and
        ' VecParaMoveLeft. The 3 m line comes first, then the 5 m line.
        If RinchiMode = 0 Or RinchiMode = 1 Then

            ' SepY is the index of the last centre segment, read again for the left side.
            SepY = UBound(stLineC)
            ' The ReDim clears stLineEL3 from any earlier call.
            ReDim stLineEL3(SepY)
            For a = 0 To SepY
                ' MoveDst is a Single, so the offset keeps about seven significant digits.
                MoveDst = dKanwDst1_3(a)
                ' For example, with θ = 45 building 1's 3 m distance is 3000 × 0.8623 = 2586.9.
                cx1 = stLineC(a).stPoint.ptX
                cy1 = stLineC(a).stPoint.ptY
                cx2 = stLineC(a).enPoint.ptX
                cy2 = stLineC(a).enPoint.ptY
                b = 0
                ' The four returned values are the start and end of the moved segment.
                For Each buf In MyCal.VecParaMoveLeft(cx1, cy1, cx2, cy2, MoveDst)
                    TenKariSenLocal(b) = buf
                    b = b + 1
                Next

                '直線端部の処理
                stLineEL3(a).stPoint.ptX = TenKariSenLocal(0)
                stLineEL3(a).stPoint.ptY = TenKariSenLocal(1)
                stLineEL3(a).enPoint.ptX = TenKariSenLocal(2)
                stLineEL3(a).enPoint.ptY = TenKariSenLocal(3)
            Next


            'ループがなかった場合の引っ張って追越の処理となる　よって結合空き処理は必要
            '最初に全直線の移動後の交点生成処理をいれる（

            If RoupFlg <> 1 Then
                ' stPolyLine gets one slot per segment before LinetoPolygon fills it.
                ReDim stPolyLine(SepY)


                If SepY > 0 Then
                    ' The corner angles come from the left 3 m offsets themselves.
                    Call ChckWork.LinetoPolygon(stLineEL3, stPolyLine)
                    For a = 0 To SepY - 1
                        cx1 = stLineEL3(a).stPoint.ptX
                        cy1 = stLineEL3(a).stPoint.ptY
                        cx2 = stLineEL3(a).enPoint.ptX
                        cy2 = stLineEL3(a).enPoint.ptY

                        ' On the left side the corner test is mirrored: corners with an inAngle of
                        ' at least PI are cut back to their crossing.
                        If stPolyLine(a + 1).inAngle >= PI Then
                            '隣が凹なら交差判定
                            x1 = stLineEL3(a + 1).stPoint.ptX
                            y1 = stLineEL3(a + 1).stPoint.ptY
                            x2 = stLineEL3(a + 1).enPoint.ptX
                            y2 = stLineEL3(a + 1).enPoint.ptY
                            ' The corner is cut only when the two segments cross.
                            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' Segment a ends, and segment a + 1 starts, at the crossing, which
                                ' keeps the chain joined.
                                stLineEL3(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(a).enPoint.ptY = TenKariSenLocal(1)
                                stLineEL3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                    ' RinchiFix = 1 also joins the last segment back to segment 0 at vertex 0,
                    ' treating the chain as closed. The right side has no such step.
                    If RinchiFix = 1 Then
                        ' The last segment and segment 0 are read for the closing corner.
                        cx1 = stLineEL3(SepY).stPoint.ptX
                        cy1 = stLineEL3(SepY).stPoint.ptY
                        cx2 = stLineEL3(SepY).enPoint.ptX
                        cy2 = stLineEL3(SepY).enPoint.ptY
                        ' The inAngle of vertex 0 is read as the corner between the last segment
                        ' and the first.
                        If stPolyLine(0).inAngle >= PI Then
                            '隣が凹なら交差判定
                            x1 = stLineEL3(0).stPoint.ptX
                            y1 = stLineEL3(0).stPoint.ptY
                            x2 = stLineEL3(0).enPoint.ptX
                            y2 = stLineEL3(0).enPoint.ptY
                            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' The last segment ends, and segment 0 starts, at the crossing.
                                stLineEL3(SepY).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(SepY).enPoint.ptY = TenKariSenLocal(1)
                                stLineEL3(0).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(0).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    End If
                End If
                'ループ終了
            End If

            ' The fold steps match the right side. Segment a + 1 is reduced to a point when a
            ' crosses a + 2.
            SepY = UBound(stLineEL3)

            '折り返している辺が凹凹の場合の処理（ループ処理は別でやる必要がある）
            For a = 0 To SepY - 2
                ' With SepY = 1 this loop does not run, because its upper bound is −1.
                cx1 = stLineEL3(a).stPoint.ptX
                cy1 = stLineEL3(a).stPoint.ptY
                cx2 = stLineEL3(a).enPoint.ptX
                cy2 = stLineEL3(a).enPoint.ptY

                x1 = stLineEL3(a + 2).stPoint.ptX
                y1 = stLineEL3(a + 2).stPoint.ptY
                x2 = stLineEL3(a + 2).enPoint.ptX
                y2 = stLineEL3(a + 2).enPoint.ptY
                iY = 0
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    stLineEL3(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(a + 1).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(a + 1).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(a + 2).stPoint.ptX = TenKariSenLocal(2)
                    stLineEL3(a + 2).stPoint.ptY = TenKariSenLocal(3)
                End If
            Next
            ' The wrap-around steps run only when there are two segments or more (SepY > 0). A
            ' straight 隣地 boundary has one.
            If SepY > 0 Then
                ' Wrap-around step: the last-but-one segment against segment 0.
                a = SepY - 1
                ' With SepY = 1, a is 0 and this compares segment 0 with itself.
                cx1 = stLineEL3(a).stPoint.ptX
                cy1 = stLineEL3(a).stPoint.ptY
                cx2 = stLineEL3(a).enPoint.ptX
                cy2 = stLineEL3(a).enPoint.ptY
                x1 = stLineEL3(0).stPoint.ptX
                y1 = stLineEL3(0).stPoint.ptY
                x2 = stLineEL3(0).enPoint.ptX
                y2 = stLineEL3(0).enPoint.ptY
                iY = 0
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    stLineEL3(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(a + 1).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(a + 1).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(0).stPoint.ptX = TenKariSenLocal(2)
                    stLineEL3(0).stPoint.ptY = TenKariSenLocal(3)
                End If

                ' Wrap-around step: the last segment against segment 1, with segment 0 reduced to the
                ' crossing.
                a = SepY
                ' With SepY = 1, this compares segment 1 with itself.
                cx1 = stLineEL3(a).stPoint.ptX
                cy1 = stLineEL3(a).stPoint.ptY
                cx2 = stLineEL3(a).enPoint.ptX
                cy2 = stLineEL3(a).enPoint.ptY
                x1 = stLineEL3(1).stPoint.ptX
                y1 = stLineEL3(1).stPoint.ptY
                x2 = stLineEL3(1).enPoint.ptX
                y2 = stLineEL3(1).enPoint.ptY
                iY = 0
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    stLineEL3(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(0).stPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(0).stPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(0).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL3(0).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL3(1).stPoint.ptX = TenKariSenLocal(2)
                    stLineEL3(1).stPoint.ptY = TenKariSenLocal(3)
                End If
            End If

            ' The cut pass runs twice, so cuts from the first run are seen by the second.
            For h = 0 To 1

                ' The arc and cut pass runs only in RinchiMode 0. In mode 1 only the straight
                ' corner joins further down run.
                If RinchiMode = 0 Then

                    ' With RoupFlg = 1 the left cut pass is skipped, but the corner joins below
                    ' still run.
                    If RoupFlg = 0 Then
                        '内側に入り込む場合の処理　スタートのBをbkanwa1にすればよい　ここでは判定しない
                        c = -1
                        ' c skips start segments that an earlier cut has already merged.
                        For a = 0 To SepY
                            ' An a equal to c is tested again as a new start.
                            If a >= c Then
                                ' b skips the neighbour a + 1. UBound + 1 stands for the end of
                                ' the last segment.
                                For b = a + 2 To UBound(stLineEL3) + 1
                                    ' iSepY is cleared for each b, so at most one cut runs per b
                                    ' step.
                                    iSepY = 0
                                    ' cx1 and cy1 are 0 at a = 0, which has no previous segment.
                                    If a > 0 Then
                                        ' The previous end is taken from stLineEL3, relative to
                                        ' the start of centre segment a.
                                        cx1 = stLineEL3(a - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                        cy1 = stLineEL3(a - 1).enPoint.ptY - stLineC(a).stPoint.ptY
                                    Else
                                        cx1 = 0
                                        cy1 = 0
                                    End If

                                    ' Points are made relative to the start of centre segment a.
                                    dx1 = stLineEL3(a).stPoint.ptX - stLineC(a).stPoint.ptX
                                    dy1 = stLineEL3(a).stPoint.ptY - stLineC(a).stPoint.ptY

                                    dx2 = stLineEL3(a).enPoint.ptX - stLineC(a).stPoint.ptX
                                    dy2 = stLineEL3(a).enPoint.ptY - stLineC(a).stPoint.ptY

                                    ' The end and start of segment b − 1 on the left 3 m line.
                                    x1 = stLineEL3(b - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                    y1 = stLineEL3(b - 1).enPoint.ptY - stLineC(a).stPoint.ptY

                                    ex1 = stLineEL3(b - 1).stPoint.ptX - stLineC(a).stPoint.ptX
                                    ey1 = stLineEL3(b - 1).stPoint.ptY - stLineC(a).stPoint.ptY


                                    ' kx1, ky1 is centre vertex b, and x2 and kx2 are the start
                                    ' and end of offset b.
                                    If b < UBound(stLineEL3) + 1 Then
                                        x2 = stLineEL3(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                        y2 = stLineEL3(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                        kx1 = stLineC(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                        ky1 = stLineC(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                        kx2 = stLineEL3(b).enPoint.ptX - stLineC(a).stPoint.ptX
                                        ky2 = stLineEL3(b).enPoint.ptY - stLineC(a).stPoint.ptY
                                    ElseIf b = (UBound(stLineEL3) + 1) Then
                                        x2 = stLineEL3(UBound(stLineEL3)).enPoint.ptX - stLineC(a).stPoint.ptX
                                        y2 = stLineEL3(UBound(stLineEL3)).enPoint.ptY - stLineC(a).stPoint.ptY

                                        kx1 = stLineC(UBound(stLineC)).enPoint.ptX - stLineC(a).stPoint.ptX
                                        ky1 = stLineC(UBound(stLineC)).enPoint.ptY - stLineC(a).stPoint.ptY

                                        kx2 = stLineEL3(UBound(stLineEL3)).enPoint.ptX - stLineC(a).stPoint.ptX
                                        ky2 = stLineEL3(UBound(stLineEL3)).enPoint.ptY - stLineC(a).stPoint.ptY

                                    End If


                                    '弓型判定　建物の円弧判定方法と円の中心判定
                                    '1/2辺 ＜かつ両方の建物が平面の場合　弓型を検出する
                                    'この辺が平行に並んでいる場合、、、
                                    '未対応　必ず交差する
                                    'ハ
                                    'イ．重なり時の」加工
                                    'Dsd a.bの辺が一定長内の場合 αｂβabβαの順で検出 かっこ内の判定
                                    'Dsd 弧度が中心点に一周分近づくと範囲外となって作図されないため複数個所作図しない

                                    If bEdgeArc And Not bKanwa1 Then
                                        ' Left-side arcs depend on bKanwa1 instead of bKanwa2. The
                                        ' radius is the plain 3 m distance.
                                        KaiDst = 3000
                                        ' The vertices must be under 6000 apart for arcs of radius
                                        ' 3000 to meet.
                                        If Math.Sqrt(kx1 ^ 2 + ky1 ^ 2) < KaiDst * 2 And (cx1 <> 0 Or cy1 <> 0) Then

                                            ' iY is the fill index for the returned values.
                                            iY = 0
                                            ' The argument order matches the right side. Only the
                                            ' angle ranges below are swapped.
                                            For Each buf In MyCal.ArcIntSec(cx1, cy1, dx1, dy1, x1, y1, x2, y2, KaiDst, KaiDst, kx1, ky1)

                                                TenKariSenLocal(iY) = buf
                                                iY += 1
                                            Next

                                            ' an and bm swap roles compared with the right side.
                                            ' The range runs from this segment's start up to the
                                            ' previous segment's end, with 2π added to an when
                                            ' needed.
                                            an = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                            bm = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                            If an < bm Then
                                                an = an + PI * 2
                                            End If
                                            ' tt and ss swap in the same way around vertex b, so
                                            ' the range runs from the start of b to the end of b −
                                            ' 1.
                                            tt = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                            ss = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                            If tt < ss Then
                                                tt = tt + PI * 2
                                            End If
                                            '結果判定は形態判定の交点同様根によるぶれる可能性あり
                                            '但し、水平の時構成辺について根のぶれが無い限り等号はつけない
                                            ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                            ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                            ' CutNo1 is reset for each b.
                                            CutNo1 = 0
                                            ' Zero-width ranges are skipped, and points with an X
                                            ' or Y of exactly 0 are rejected.
                                            If Not (MyCal.JdgSameAngle(bm, an) Or MyCal.JdgSameAngle(ss, tt)) Then
                                                ' Both angles must fall in their ranges, and the
                                                ' first point needs a nonzero X and Y.
                                                If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And
                                                        ii + PI * 2 <= an) And
                                                    (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And
                                                        ff + PI * 2 <= tt) And
                                                    Not (TenKariSenLocal(0) * TenKariSenLocal(1) = 0) Then

                                                    'イアの弓型にでてる場合はの判定ならいいような、、、
                                                    'そうでなければ現在の開始点
                                                    CutNo1 = b
                                                    'イ切断前の直線の延長線
                                                    stLineEL3(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                    stLineEL3(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                    stLineEL3(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineEL3(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    ' Segments a + 1 to b − 1 collapse onto the span,
                                                    ' which is moved back by the start of centre segment
                                                    ' a.
                                                    For iY = a + 1 To CutNo1 - 1
                                                        If iY <= UBound(stLineEL3) Then
                                                            stLineEL3(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                            stLineEL3(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                            stLineEL3(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                            stLineEL3(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                        Else
                                                            ' Indexes past the end wrap: with UBound 5, index 6
                                                            ' becomes 0.
                                                            stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                            stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                            stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                            stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                        End If
                                                    Next
                                                    'ロ切断開始点
                                                    c = CutNo1

                                                    ' 1 records that the arc-to-arc cut ran.
                                                    iSepY = 1
                                                End If
                                            End If
                                        End If
                                        'ハ切断開始点が終点含め範囲外にある場合
                                        'Dsd a辺開始点 bの辺　各々の判定が必要だと思う
                                        'つまりa辺の開始点0°、水平、90所を取る設定にしたい
                                        If iSepY < 1 And (cx1 <> 0 Or cy1 <> 0) Then
                                            'Dsd a辺開始点と終点とa辺の段数軸の生成角度を取って→bの直線開始終点の角度と比較
                                            iY = 0
                                            ' Arc around vertex a, tested against segment b − 1,
                                            ' only when no earlier cut ran.
                                            For Each buf In MyCal.ArcSegIntSec(cx1, cy1, dx1, dy1, ex1, ey1, x1, y1, KaiDst)
                                                TenKariSenLocal(iY) = buf
                                                iY += 1
                                            Next
                                            ' The range is recomputed with the same swap as in the
                                            ' first test, because that test may have been skipped.
                                            an = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                            bm = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                            If an < bm Then
                                                an = an + PI * 2
                                            End If
                                            ' ii is the angle of the first returned point around
                                            ' vertex a.
                                            ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                            '始点はab含めて0never
                                            CutNo2 = 0
                                            ' The returned point must fall within segment ex1 →
                                            ' x1, using a 0..1 ratio per coordinate.
                                            If Not (TenKariSenLocal(0) = 0 And TenKariSenLocal(1) = 0) Then
                                                ' For example, with ex1 = 200, x1 = 1200 and a
                                                ' returned X of 700, the ratio is 0.5 and passes.
                                                If (x1 - ex1) <> 0 And (y1 - ey1) <> 0 Then

                                                    If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                       (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 _
                                                       And (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And (TenKariSenLocal(3) - ey1) / (y1 - ey1) <= 1 Then

                                                        ' The cut ends on segment b − 1.
                                                        CutNo2 = b - 1
                                                    End If

                                                ElseIf (x1 - ex1) <> 0 And y1 - ey1 < DstKpsn Then

                                                    ' This branch is reached only when one difference is
                                                    ' exactly 0, so the DstKpsn test always holds.
                                                    If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                       (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 Then

                                                        ' Segment b − 1 has a constant Y here.
                                                        CutNo2 = b - 1
                                                    End If

                                                ElseIf x1 - ex1 < DstKpsn And (y1 - ey1) <> 0 Then

                                                    If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                       (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And (TenKariSenLocal(3) - ey1) / (y1 - ey1) <= 1 Then
                                                        ' Segment b − 1 has a constant X here.
                                                        CutNo2 = b - 1
                                                    End If
                                                End If
                                            End If

                                            ' CutNo2 starts at 0 while b − 1 is at least 1, so
                                            ' this is true only when a cut was found.
                                            If CutNo2 = b - 1 Then
                                                'イ切断前の直線の延長線
                                                stLineEL3(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineEL3(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineEL3(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineEL3(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                ' Segment b − 1 now starts at the span's end.
                                                If CutNo2 <= UBound(stLineEL3) Then
                                                    stLineEL3(CutNo2).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineEL3(CutNo2).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                Else
                                                    stLineEL3(CutNo2 - UBound(stLineEL3) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineEL3(CutNo2 - UBound(stLineEL3) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                End If
                                                ' Segments a + 1 to b − 2 collapse onto the span.
                                                For iY = a + 1 To CutNo2 - 1
                                                    If iY <= UBound(stLineEL3) Then
                                                        stLineEL3(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineEL3(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineEL3(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineEL3(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    Else
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    End If
                                                Next
                                                'ロ切断開始点
                                                c = CutNo2
                                                ' 2 records that the arc-to-segment cut around
                                                ' vertex a ran.
                                                iSepY = 2
                                            End If
                                        End If


                                    End If
                                    ' CutNo3 is reset for each b.
                                    CutNo3 = 0
                                    'イa'b'の交点をだす　但し一つでも延長線に乗っていたら処理しない
                                    If MyCal.JdgLineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2) And iSepY < 1 Then
                                        ' Straight cut: segment a ends, and segment b starts, at
                                        ' their crossing.
                                        CutNo3 = b
                                        ' iY is the fill index for the crossing values.
                                        iY = 0
                                        For Each buf In MyCal.LineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next
                                        'イ切断前の直線の延長線
                                        stLineEL3(a).enPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                        stLineEL3(a).enPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                        ' In the closing case CutNo3 wraps to 0, so segment 0's
                                        ' start is moved.
                                        If CutNo3 <= UBound(stLineEL3) Then
                                            stLineEL3(CutNo3).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineEL3(CutNo3).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        Else
                                            stLineEL3(CutNo3 - UBound(stLineEL3) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineEL3(CutNo3 - UBound(stLineEL3) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        End If
                                        ' The segments between a and b collapse.
                                        For iY = a + 1 To CutNo3 - 1
                                            If iY <= UBound(stLineEL3) Then
                                                stLineEL3(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineEL3(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineEL3(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineEL3(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            Else
                                                stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            End If
                                        Next
                                        'ロ切断開始点
                                        c = CutNo3
                                        ' 3 records that the straight cut ran.
                                        iSepY = 3
                                    End If
                                    'イ 弧線が外部にある場合の角度検出
                                    'この二つは同時に発生しない筈　片方0
                                    'この０の処理はbkanwa1,2が複数の場合が適用しない
                                    kx1 = 0

                                    ky1 = 0
                                    ' The frame moves to the centre vertex of b, which is why kx1
                                    ' and ky1 are 0.
                                    If b < UBound(stLineEL3) + 1 Then
                                        ' LinePnt holds centre vertex b, which is used to move the
                                        ' points back.
                                        LinePnt(0) = stLineC(b).stPoint.ptX
                                        LinePnt(1) = stLineC(b).stPoint.ptY
                                        dx1 = stLineEL3(a).stPoint.ptX - stLineC(b).stPoint.ptX
                                        dy1 = stLineEL3(a).stPoint.ptY - stLineC(b).stPoint.ptY
                                        x1 = stLineEL3(b - 1).enPoint.ptX - stLineC(b).stPoint.ptX
                                        y1 = stLineEL3(b - 1).enPoint.ptY - stLineC(b).stPoint.ptY
                                        dx2 = stLineEL3(a).enPoint.ptX - stLineC(b).stPoint.ptX
                                        dy2 = stLineEL3(a).enPoint.ptY - stLineC(b).stPoint.ptY
                                        x2 = stLineEL3(b).stPoint.ptX - stLineC(b).stPoint.ptX
                                        y2 = stLineEL3(b).stPoint.ptY - stLineC(b).stPoint.ptY
                                    ElseIf b = (UBound(stLineEL3) + 1) Then
                                        LinePnt(0) = stLineC(UBound(stLineC)).enPoint.ptX
                                        LinePnt(1) = stLineC(UBound(stLineC)).enPoint.ptY
                                        dx1 = stLineEL3(a).stPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        dy1 = stLineEL3(a).stPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                        x1 = stLineEL3(b - 1).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        y1 = stLineEL3(b - 1).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY

                                        dx2 = stLineEL3(a).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        dy2 = stLineEL3(a).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                        x2 = stLineEL3(UBound(stLineEL3)).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        y2 = stLineEL3(UBound(stLineEL3)).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                    End If
                                    ' The fourth test runs only with arcs on for the left side.
                                    If bEdgeArc And Not bKanwa1 Then
                                        KaiDst = 3000
                                        ' It also needs that no cut has run yet in this b step.
                                        If iSepY < 1 Then
                                            iY = 0
                                            ' Arc around vertex b, tested against segment a.
                                            For Each buf In MyCal.ArcSegIntSec(x1, y1, x2, y2, dx1, dy1, dx2, dy2, KaiDst)
                                                TenKariSenLocal(iY) = buf
                                                iY += 1
                                            Next
                                            ' tt is the end of b − 1 and ss is the start of b, the
                                            ' reverse of the right side.
                                            tt = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                            ss = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                            If tt < ss Then
                                                tt = tt + PI * 2
                                            End If
                                            ' ff is the angle of the second returned point around
                                            ' vertex b.
                                            ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                            '始点はab含めて0never

                                            CutNo4 = 0
                                            ' A second returned point of (0, 0) counts as no
                                            ' result.
                                            If Not (TenKariSenLocal(2) = 0 And TenKariSenLocal(3) = 0) Then
                                                ' The point must lie within segment a, checked per
                                                ' coordinate.
                                                If (dx2 - dx1) <> 0 And (dy2 - dy1) <> 0 Then
                                                    If (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                       (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 _
                                                       And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <= 1 Then

                                                        ' This cut ends at segment b.
                                                        CutNo4 = b
                                                    End If

                                                ElseIf (dx2 - dx1) <> 0 And dy2 - dy1 < DstKpsn Then

                                                    If (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                       (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 Then

                                                        ' Segment a has a constant Y here.
                                                        CutNo4 = b
                                                    End If

                                                ElseIf dx2 - dx1 < DstKpsn And (dy2 - dy1) <> 0 Then

                                                    If (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                       (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <= 1 Then
                                                        ' Segment a has a constant X here.
                                                        CutNo4 = b
                                                    End If
                                                End If
                                            End If
                                            ' Segment a ends on the arc. The segments between a
                                            ' and b collapse, and b keeps its start.
                                            If CutNo4 = b Then
                                                'イ切断前の直線の延長線
                                                stLineEL3(a).enPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                stLineEL3(a).enPoint.ptY = TenKariSenLocal(1) + LinePnt(1)

                                                ' The segments between a and b collapse, moved back
                                                ' by LinePnt, which is vertex b.
                                                For iY = a + 1 To CutNo4 - 1
                                                    If iY <= UBound(stLineEL3) Then
                                                        stLineEL3(iY).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                        stLineEL3(iY).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                        stLineEL3(iY).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                        stLineEL3(iY).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                    Else
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                        stLineEL3(iY - UBound(stLineEL3) - 1).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                    End If
                                                Next
                                                'ロ切断開始点
                                                c = CutNo4
                                                ' 4 records that the arc cut around vertex b ran.
                                                iSepY = 4
                                            End If
                                        End If
                                    End If

                                Next
                            End If
                        Next

                    End If


                End If
                '弧線かつ一定長未満の場合

                If Not bEdgeArc Or bKanwa1 Then
                    ' Corner joins without arcs where the centre segments touch within 0.1. Pairs
                    ' under 10° or over 350° apart are left as they are.
                    For a = 0 To UBound(stLineEL3) - 1
                        ' The centre segments count as touching only within 0.1 in both X and Y.
                        If Math.Abs(stLineC(a).enPoint.ptX - stLineC(a + 1).stPoint.ptX) < 0.1 And
                            Math.Abs(stLineC(a).enPoint.ptY - stLineC(a + 1).stPoint.ptY) < 0.1 Then
                            cx1 = stLineEL3(a).stPoint.ptX
                            cy1 = stLineEL3(a).stPoint.ptY
                            cx2 = stLineEL3(a).enPoint.ptX
                            cy2 = stLineEL3(a).enPoint.ptY

                            x1 = stLineEL3(a + 1).stPoint.ptX
                            y1 = stLineEL3(a + 1).stPoint.ptY
                            x2 = stLineEL3(a + 1).enPoint.ptX
                            y2 = stLineEL3(a + 1).enPoint.ptY
                            ' The angle is between consecutive left 3 m offsets.
                            Gikakud = Math.Abs(MyCal.SegAngle(cx1, cy1, cx2, cy2, x1, y1, x2, y2))
                            If Not (MyCal.RadToDeg(Gikakud) < 10 Or MyCal.RadToDeg(Gikakud) > 350) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' Offset a ends, and offset a + 1 starts, at the returned
                                ' crossing.
                                stLineEL3(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(a).enPoint.ptY = TenKariSenLocal(1)

                                stLineEL3(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                    ' With RinchiFix = 1, the last segment is also joined to segment 0. This
                    ' happens only when the last centre segment ends within 0.1 of where the first
                    ' one starts.
                    If RinchiFix = 1 Then
                        ' The closing join needs both RinchiFix = 1 and a centre chain whose last
                        ' end lies within 0.1 of its first start.
                        If Math.Abs(stLineC(SepY).enPoint.ptX - stLineC(0).stPoint.ptX) < 0.1 And
                            Math.Abs(stLineC(SepY).enPoint.ptY - stLineC(0).stPoint.ptY) < 0.1 Then

                            ' The last segment and segment 0 are read for the closing join.
                            cx1 = stLineEL3(SepY).stPoint.ptX
                            cy1 = stLineEL3(SepY).stPoint.ptY
                            cx2 = stLineEL3(SepY).enPoint.ptX
                            cy2 = stLineEL3(SepY).enPoint.ptY

                            x1 = stLineEL3(0).stPoint.ptX
                            y1 = stLineEL3(0).stPoint.ptY
                            x2 = stLineEL3(0).enPoint.ptX
                            y2 = stLineEL3(0).enPoint.ptY
                            Gikakud = Math.Abs(MyCal.SegAngle(cx1, cy1, cx2, cy2, x1, y1, x2, y2))
                            If Not (MyCal.RadToDeg(Gikakud) < 10 Or MyCal.RadToDeg(Gikakud) > 350) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' The last segment ends, and segment 0 starts, at the crossing.
                                stLineEL3(SepY).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(SepY).enPoint.ptY = TenKariSenLocal(1)
                                stLineEL3(0).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL3(0).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    End If
                End If


            Next


            ' 5 m left side. It follows the same steps as the 3 m left side, using dKanwDst1_5 for
            ' the offset and 5000 as the arc radius.
            SepY = UBound(stLineC)
            ' The ReDim clears stLineEL5 from any earlier call.
            ReDim stLineEL5(SepY)
            For a = 0 To SepY
                ' dKanwDst1_5 is 5000 without correction. With correction, θ = 45 gives 5000 ×
                ' 0.8623 = 4311.5.
                MoveDst = dKanwDst1_5(a)
                cx1 = stLineC(a).stPoint.ptX
                cy1 = stLineC(a).stPoint.ptY
                cx2 = stLineC(a).enPoint.ptX
                cy2 = stLineC(a).enPoint.ptY
                b = 0
                ' The four returned values are the start and end of the moved 5 m segment.
                For Each buf In MyCal.VecParaMoveLeft(cx1, cy1, cx2, cy2, MoveDst)
                    TenKariSenLocal(b) = buf
                    b = b + 1
                Next
                '直線端部の処理
                stLineEL5(a).stPoint.ptX = TenKariSenLocal(0)
                stLineEL5(a).stPoint.ptY = TenKariSenLocal(1)
                stLineEL5(a).enPoint.ptX = TenKariSenLocal(2)
                stLineEL5(a).enPoint.ptY = TenKariSenLocal(3)
            Next


            ' Corners with an inAngle of at least PI are cut to the crossing, as on the 3 m left
            ' line.
            If RoupFlg <> 1 Then
                ' stPolyLine gets one slot per segment again.
                ReDim stPolyLine(SepY)
                If SepY > 0 Then
                    ' The corner angles come from the left 5 m offsets themselves.
                    Call ChckWork.LinetoPolygon(stLineEL5, stPolyLine)
                    For a = 0 To SepY - 1
                        cx1 = stLineEL5(a).stPoint.ptX
                        cy1 = stLineEL5(a).stPoint.ptY
                        cx2 = stLineEL5(a).enPoint.ptX
                        cy2 = stLineEL5(a).enPoint.ptY

                        ' A corner with an inAngle of at least PI is tested, mirroring the right
                        ' side.
                        If stPolyLine(a + 1).inAngle >= PI Then
                            '隣が凹なら交差判定
                            x1 = stLineEL5(a + 1).stPoint.ptX
                            y1 = stLineEL5(a + 1).stPoint.ptY
                            x2 = stLineEL5(a + 1).enPoint.ptX
                            y2 = stLineEL5(a + 1).enPoint.ptY
                            ' The corner is cut only when the two segments cross.
                            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' Segment a ends, and segment a + 1 starts, at the crossing.
                                stLineEL5(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(a).enPoint.ptY = TenKariSenLocal(1)
                                stLineEL5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                    ' The closing join through vertex 0 is made only with RinchiFix = 1.
                    If RinchiFix = 1 Then
                        ' The last segment and segment 0 are read for the closing corner.
                        cx1 = stLineEL5(SepY).stPoint.ptX
                        cy1 = stLineEL5(SepY).stPoint.ptY
                        cx2 = stLineEL5(SepY).enPoint.ptX
                        cy2 = stLineEL5(SepY).enPoint.ptY
                        ' The inAngle of vertex 0 is read as the corner between the last segment
                        ' and the first.
                        If stPolyLine(0).inAngle >= PI Then
                            '隣が凹なら交差判定
                            x1 = stLineEL5(0).stPoint.ptX
                            y1 = stLineEL5(0).stPoint.ptY
                            x2 = stLineEL5(0).enPoint.ptX
                            y2 = stLineEL5(0).enPoint.ptY
                            If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                stLineEL5(SepY).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(SepY).enPoint.ptY = TenKariSenLocal(1)
                                stLineEL5(0).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(0).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    End If
                End If
            End If


            ' The wrap-around steps run only when there are two segments or more (SepY > 0).
            SepY = UBound(stLineEL5)

            '折り返している辺が凹凹の場合の処理（ループ処理は別でやる必要がある）
            For a = 0 To SepY - 2
                ' The fold step tests segment a against a + 2.
                cx1 = stLineEL5(a).stPoint.ptX
                cy1 = stLineEL5(a).stPoint.ptY
                cx2 = stLineEL5(a).enPoint.ptX
                cy2 = stLineEL5(a).enPoint.ptY

                x1 = stLineEL5(a + 2).stPoint.ptX
                y1 = stLineEL5(a + 2).stPoint.ptY
                x2 = stLineEL5(a + 2).enPoint.ptX
                y2 = stLineEL5(a + 2).enPoint.ptY
                iY = 0
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    stLineEL5(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(a + 1).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(a + 1).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(a + 2).stPoint.ptX = TenKariSenLocal(2)
                    stLineEL5(a + 2).stPoint.ptY = TenKariSenLocal(3)
                End If
            Next
            ' With a single segment, the wrap-around steps are skipped.
            If SepY > 0 Then
                ' a is the last-but-one segment, tested against segment 0.
                a = SepY - 1
                cx1 = stLineEL5(a).stPoint.ptX
                cy1 = stLineEL5(a).stPoint.ptY
                cx2 = stLineEL5(a).enPoint.ptX
                cy2 = stLineEL5(a).enPoint.ptY
                x1 = stLineEL5(0).stPoint.ptX
                y1 = stLineEL5(0).stPoint.ptY
                x2 = stLineEL5(0).enPoint.ptX
                y2 = stLineEL5(0).enPoint.ptY
                iY = 0
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    stLineEL5(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(a + 1).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(a + 1).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(0).stPoint.ptX = TenKariSenLocal(2)
                    stLineEL5(0).stPoint.ptY = TenKariSenLocal(3)
                End If

                ' The last segment is tested against segment 1, and segment 0 shrinks to the
                ' crossing.
                a = SepY
                cx1 = stLineEL5(a).stPoint.ptX
                cy1 = stLineEL5(a).stPoint.ptY
                cx2 = stLineEL5(a).enPoint.ptX
                cy2 = stLineEL5(a).enPoint.ptY
                x1 = stLineEL5(1).stPoint.ptX
                y1 = stLineEL5(1).stPoint.ptY
                x2 = stLineEL5(1).enPoint.ptX
                y2 = stLineEL5(1).enPoint.ptY
                iY = 0
                If MyCal.JdgLineIntSecS(cx1, cy1, cx2, cy2, x1, y1, x2, y2) Then
                    n = 0
                    For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                        TenKariSenLocal(n) = buf
                        n = n + 1
                    Next
                    stLineEL5(a).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(a).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(0).stPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(0).stPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(0).enPoint.ptX = TenKariSenLocal(0)
                    stLineEL5(0).enPoint.ptY = TenKariSenLocal(1)
                    stLineEL5(1).stPoint.ptX = TenKariSenLocal(2)
                    stLineEL5(1).stPoint.ptY = TenKariSenLocal(3)
                End If
            End If

            ' The cut pass runs twice, in RinchiMode 0 only.
            For h = 0 To 1

                ' The left cut pass runs only in RinchiMode 0.
                If RinchiMode = 0 Then

                    ' With RoupFlg = 1 it is skipped.
                    If RoupFlg = 0 Then
                        '内側に入り込む場合の処理　スタートのBをbkanwa1にすればよい　ここでは判定しない
                        c = -1
                        ' c, reset just above, lets each run start from a = 0.
                        For a = 0 To SepY
                            ' An a equal to c is tested again as a new start.
                            If a >= c Then
                                For b = a + 2 To UBound(stLineEL5) + 1
                                    ' iSepY is cleared for each b.
                                    iSepY = 0
                                    If a > 0 Then
                                        ' The previous end, relative to the start of centre
                                        ' segment a.
                                        cx1 = stLineEL5(a - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                        cy1 = stLineEL5(a - 1).enPoint.ptY - stLineC(a).stPoint.ptY
                                    Else
                                        cx1 = 0
                                        cy1 = 0
                                    End If

                                    ' The frame is the start of centre segment a.
                                    dx1 = stLineEL5(a).stPoint.ptX - stLineC(a).stPoint.ptX
                                    dy1 = stLineEL5(a).stPoint.ptY - stLineC(a).stPoint.ptY

                                    dx2 = stLineEL5(a).enPoint.ptX - stLineC(a).stPoint.ptX
                                    dy2 = stLineEL5(a).enPoint.ptY - stLineC(a).stPoint.ptY

                                    ' The end and start of segment b − 1.
                                    x1 = stLineEL5(b - 1).enPoint.ptX - stLineC(a).stPoint.ptX
                                    y1 = stLineEL5(b - 1).enPoint.ptY - stLineC(a).stPoint.ptY

                                    ex1 = stLineEL5(b - 1).stPoint.ptX - stLineC(a).stPoint.ptX
                                    ey1 = stLineEL5(b - 1).stPoint.ptY - stLineC(a).stPoint.ptY


                                    ' kx1, ky1 is centre vertex b, and x2 and kx2 are the start
                                    ' and end of offset b.
                                    If b < UBound(stLineEL5) + 1 Then
                                        x2 = stLineEL5(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                        y2 = stLineEL5(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                        kx1 = stLineC(b).stPoint.ptX - stLineC(a).stPoint.ptX
                                        ky1 = stLineC(b).stPoint.ptY - stLineC(a).stPoint.ptY

                                        kx2 = stLineEL5(b).enPoint.ptX - stLineC(a).stPoint.ptX
                                        ky2 = stLineEL5(b).enPoint.ptY - stLineC(a).stPoint.ptY
                                    ElseIf b = (UBound(stLineEL5) + 1) Then
                                        ' Closing case: segment b is the single point at the last
                                        ' offset's end.
                                        x2 = stLineEL5(UBound(stLineEL5)).enPoint.ptX - stLineC(a).stPoint.ptX
                                        y2 = stLineEL5(UBound(stLineEL5)).enPoint.ptY - stLineC(a).stPoint.ptY

                                        kx1 = stLineC(UBound(stLineC)).enPoint.ptX - stLineC(a).stPoint.ptX
                                        ky1 = stLineC(UBound(stLineC)).enPoint.ptY - stLineC(a).stPoint.ptY

                                        kx2 = stLineEL5(UBound(stLineEL5)).enPoint.ptX - stLineC(a).stPoint.ptX
                                        ky2 = stLineEL5(UBound(stLineEL5)).enPoint.ptY - stLineC(a).stPoint.ptY

                                    End If


                                    '弓型判定　建物の円弧判定方法と円の中心判定
                                    '1/2辺 ＜かつ両方の建物が平面の場合　弓型を検出する
                                    'この辺が平行に並んでいる場合、、、
                                    '未対応　必ず交差する
                                    'ハ
                                    'イ．重なり時の」加工
                                    'Dsd a.bの辺が一定長内の場合 αｂβabβαの順で検出 かっこ内の判定
                                    'Dsd 弧度が中心点に一周分近づくと範囲外となって作図されないため複数個所作図しない

                                    If bEdgeArc And Not bKanwa1 Then
                                        ' Arcs are used only with bEdgeArc on and bKanwa1 off,
                                        ' with a radius of 5000.
                                        KaiDst = 5000
                                        ' The vertices must be under 10000 apart for the arcs to
                                        ' meet.
                                        If Math.Sqrt(kx1 ^ 2 + ky1 ^ 2) < KaiDst * 2 And (cx1 <> 0 Or cy1 <> 0) Then
                                            ' iY is the fill index for the returned values.
                                            iY = 0
                                            ' Values 0 and 1 are read around vertex a, and values
                                            ' 2 and 3 around vertex b.
                                            For Each buf In MyCal.ArcIntSec(cx1, cy1, dx1, dy1, x1, y1, x2, y2, KaiDst, KaiDst, kx1, ky1)
                                                TenKariSenLocal(iY) = buf
                                                iY += 1
                                            Next
                                            ' The left-side range runs from the current start to
                                            ' the previous end, with 2π added to an when needed.
                                            an = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                            bm = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                            If an < bm Then
                                                an = an + PI * 2
                                            End If
                                            ' tt and ss are swapped around vertex b, as on the 3 m
                                            ' left line.
                                            tt = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                            ' ss is the start of b, and tt the end of b − 1.
                                            ss = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                            If tt < ss Then
                                                tt = tt + PI * 2
                                            End If
                                            '結果判定は形態判定の交点同様根によるぶれる可能性あり
                                            '但し、水平の時構成辺について根のぶれが無い限り等号はつけない
                                            ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                            ' ff is the angle of the second returned point around
                                            ' vertex b.
                                            ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                            ' CutNo1 is reset for each b.
                                            CutNo1 = 0
                                            If Not (MyCal.JdgSameAngle(bm, an) Or MyCal.JdgSameAngle(ss, tt)) Then
                                                ' Both angles must fall in range, and the first
                                                ' point needs a nonzero X and Y.
                                                If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                    (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                    Not (TenKariSenLocal(0) * TenKariSenLocal(1) = 0) Then
                                                    'イアの弓型にでてる場合はの判定ならいいような、、、
                                                    'そうでなければ現在の開始点
                                                    CutNo1 = b
                                                    'イ切断前の直線の延長線
                                                    stLineEL5(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                    stLineEL5(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                    stLineEL5(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineEL5(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    ' Segments a + 1 to b − 1 collapse onto the span.
                                                    For iY = a + 1 To CutNo1 - 1
                                                        If iY <= UBound(stLineEL5) Then
                                                            stLineEL5(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                            stLineEL5(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                            stLineEL5(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                            stLineEL5(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                        Else
                                                            stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                            stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                            stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                            stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                        End If
                                                    Next
                                                    'ロ切断開始点
                                                    c = CutNo1

                                                    ' 1 records that the arc-to-arc cut ran.
                                                    iSepY = 1
                                                End If
                                            End If
                                        End If
                                        'ハ切断開始点が終点含め範囲外にある場合
                                        'Dsd a辺開始点 bの辺　各々の判定が必要だと思う
                                        'つまりa辺の開始点0°、水平、90所を取る設定にしたい
                                        If iSepY < 1 And (cx1 <> 0 Or cy1 <> 0) Then
                                            'Dsd a辺開始点と終点とa辺の段数軸の生成角度を取って→bの直線開始終点の角度と比較
                                            iY = 0
                                            ' The arc around vertex a is tested against segment b
                                            ' − 1, only when no cut has run in this b step.
                                            For Each buf In MyCal.ArcSegIntSec(cx1, cy1, dx1, dy1, ex1, ey1, x1, y1, KaiDst)
                                                TenKariSenLocal(iY) = buf
                                                iY += 1
                                            Next
                                            ' The range is recomputed in the swapped order.
                                            an = MyCal.SegAngfrmOrgn(0, 0, cx1, cy1)
                                            bm = MyCal.SegAngfrmOrgn(0, 0, dx1, dy1)
                                            If an < bm Then
                                                an = an + PI * 2
                                            End If
                                            ' ii is the angle of the first returned point around
                                            ' vertex a.
                                            ii = MyCal.SegAngfrmOrgn(0, 0, TenKariSenLocal(0), TenKariSenLocal(1))
                                            '始点はab含めて0never
                                            CutNo2 = 0
                                            ' The returned point must not be 0, 0, and it must
                                            ' fall within segment ex1 → x1.
                                            If Not (TenKariSenLocal(0) = 0 And TenKariSenLocal(1) = 0) Then
                                                ' Both coordinates of segment b − 1 change, so both
                                                ' ratios are checked.
                                                If (x1 - ex1) <> 0 And (y1 - ey1) <> 0 Then

                                                    If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                       (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 _
                                                       And (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And (TenKariSenLocal(3) - ey1) / (y1 - ey1) <= 1 Then

                                                        ' The cut ends on segment b − 1.
                                                        CutNo2 = b - 1
                                                    End If

                                                ElseIf (x1 - ex1) <> 0 And y1 - ey1 < DstKpsn Then

                                                    ' Reached only when one difference is exactly 0, so
                                                    ' the DstKpsn test holds.
                                                    If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                       (TenKariSenLocal(2) - ex1) / (x1 - ex1) >= 0 And (TenKariSenLocal(2) - ex1) / (x1 - ex1) <= 1 Then

                                                        ' Segment b − 1 has a constant Y here.
                                                        CutNo2 = b - 1
                                                    End If

                                                ElseIf x1 - ex1 < DstKpsn And (y1 - ey1) <> 0 Then

                                                    If (ii >= bm And ii <= an Or ii + PI * 2 >= bm And ii + PI * 2 <= an) And
                                                       (TenKariSenLocal(3) - ey1) / (y1 - ey1) >= 0 And (TenKariSenLocal(3) - ey1) / (y1 - ey1) <= 1 Then
                                                        ' Segment b − 1 has a constant X here.
                                                        CutNo2 = b - 1
                                                    End If
                                                End If
                                            End If

                                            ' True only when a cut was found, since b − 1 is at
                                            ' least 1.
                                            If CutNo2 = b - 1 Then
                                                'イ切断前の直線の延長線
                                                stLineEL5(a).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineEL5(a).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineEL5(a).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineEL5(a).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                ' Segment b − 1 starts at the span's end.
                                                If CutNo2 <= UBound(stLineEL5) Then
                                                    stLineEL5(CutNo2).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineEL5(CutNo2).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                Else
                                                    stLineEL5(CutNo2 - UBound(stLineEL5) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                    stLineEL5(CutNo2 - UBound(stLineEL5) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                End If
                                                ' Segments a + 1 to b − 2 collapse onto the span.
                                                For iY = a + 1 To CutNo2 - 1
                                                    If iY <= UBound(stLineEL5) Then
                                                        stLineEL5(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineEL5(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineEL5(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineEL5(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    Else
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                                    End If
                                                Next
                                                'ロ切断開始点
                                                c = CutNo2
                                                ' 2 records that the arc-to-segment cut ran.
                                                iSepY = 2
                                            End If
                                        End If


                                    End If
                                    ' CutNo3 is reset for each b.
                                    CutNo3 = 0
                                    'イa'b'の交点をだす　但し一つでも延長線に乗っていたら処理しない
                                    If MyCal.JdgLineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2) And iSepY < 1 Then
                                        ' Straight cut where segment a crosses segment b.
                                        CutNo3 = b
                                        iY = 0
                                        ' Both segments are in the frame of vertex a.
                                        For Each buf In MyCal.LineIntSec(dx1, dy1, dx2, dy2, x2, y2, kx2, ky2)
                                            TenKariSenLocal(iY) = buf
                                            iY += 1
                                        Next
                                        'イ切断前の直線の延長線
                                        stLineEL5(a).enPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                        stLineEL5(a).enPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                        ' In the closing case CutNo3 wraps to 0.
                                        If CutNo3 <= UBound(stLineEL5) Then
                                            stLineEL5(CutNo3).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineEL5(CutNo3).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        Else
                                            stLineEL5(CutNo3 - UBound(stLineEL5) - 1).stPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                            stLineEL5(CutNo3 - UBound(stLineEL5) - 1).stPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                        End If
                                        ' The segments between a and b collapse.
                                        For iY = a + 1 To CutNo3 - 1
                                            If iY <= UBound(stLineEL5) Then
                                                stLineEL5(iY).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineEL5(iY).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineEL5(iY).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineEL5(iY).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            Else
                                                stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptX = TenKariSenLocal(0) + stLineC(a).stPoint.ptX
                                                stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptY = TenKariSenLocal(1) + stLineC(a).stPoint.ptY
                                                stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptX = TenKariSenLocal(2) + stLineC(a).stPoint.ptX
                                                stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptY = TenKariSenLocal(3) + stLineC(a).stPoint.ptY
                                            End If
                                        Next
                                        'ロ切断開始点
                                        c = CutNo3
                                        ' 3 records that the straight cut ran.
                                        iSepY = 3
                                    End If
                                    'イ 弧線が外部にある場合の角度検出
                                    'この二つは同時に発生しない筈　片方0
                                    'この０の処理はbkanwa1,2が複数の場合が適用しない
                                    kx1 = 0

                                    ky1 = 0
                                    ' The frame moves to the centre vertex of b for the fourth
                                    ' test.
                                    If b < UBound(stLineEL5) + 1 Then
                                        ' LinePnt holds centre vertex b.
                                        LinePnt(0) = stLineC(b).stPoint.ptX
                                        LinePnt(1) = stLineC(b).stPoint.ptY
                                        dx1 = stLineEL5(a).stPoint.ptX - stLineC(b).stPoint.ptX
                                        dy1 = stLineEL5(a).stPoint.ptY - stLineC(b).stPoint.ptY
                                        x1 = stLineEL5(b - 1).enPoint.ptX - stLineC(b).stPoint.ptX
                                        y1 = stLineEL5(b - 1).enPoint.ptY - stLineC(b).stPoint.ptY
                                        dx2 = stLineEL5(a).enPoint.ptX - stLineC(b).stPoint.ptX
                                        dy2 = stLineEL5(a).enPoint.ptY - stLineC(b).stPoint.ptY
                                        x2 = stLineEL5(b).stPoint.ptX - stLineC(b).stPoint.ptX
                                        y2 = stLineEL5(b).stPoint.ptY - stLineC(b).stPoint.ptY
                                    ElseIf b = (UBound(stLineEL5) + 1) Then
                                        LinePnt(0) = stLineC(UBound(stLineC)).enPoint.ptX
                                        LinePnt(1) = stLineC(UBound(stLineC)).enPoint.ptY
                                        dx1 = stLineEL5(a).stPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        dy1 = stLineEL5(a).stPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                        x1 = stLineEL5(b - 1).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        y1 = stLineEL5(b - 1).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY

                                        dx2 = stLineEL5(a).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        dy2 = stLineEL5(a).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                        x2 = stLineEL5(UBound(stLineEL5)).enPoint.ptX - stLineC(UBound(stLineC)).enPoint.ptX
                                        y2 = stLineEL5(UBound(stLineEL5)).enPoint.ptY - stLineC(UBound(stLineC)).enPoint.ptY
                                    End If
                                    ' The fourth test runs only with arcs on for the left side,
                                    ' with the 5 m radius.
                                    If bEdgeArc And Not bKanwa1 Then
                                        KaiDst = 5000
                                        ' Arc around vertex b, tested against segment a, only when
                                        ' no earlier cut ran.
                                        If iSepY < 1 Then
                                            ' iY is the fill index for the returned values.
                                            iY = 0
                                            ' The arc around vertex b is tested against segment a.
                                            For Each buf In MyCal.ArcSegIntSec(x1, y1, x2, y2, dx1, dy1, dx2, dy2, KaiDst)
                                                TenKariSenLocal(iY) = buf
                                                iY += 1
                                            Next
                                            ' tt is the end of b − 1 and ss the start of b, as on
                                            ' the 3 m left line.
                                            tt = MyCal.SegAngfrmOrgn(kx1, ky1, x1, y1)
                                            ss = MyCal.SegAngfrmOrgn(kx1, ky1, x2, y2)
                                            If tt < ss Then
                                                tt = tt + PI * 2
                                            End If
                                            ' ff is the angle of the second returned point around
                                            ' vertex b.
                                            ff = MyCal.SegAngfrmOrgn(kx1, ky1, TenKariSenLocal(2), TenKariSenLocal(3))
                                            '始点はab含めて0never

                                            CutNo4 = 0
                                            ' A second returned point of (0, 0) counts as no
                                            ' result.
                                            If Not (TenKariSenLocal(2) = 0 And TenKariSenLocal(3) = 0) Then
                                                ' The point must lie within segment a.
                                                If (dx2 - dx1) <> 0 And (dy2 - dy1) <> 0 Then
                                                    If (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                       (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 _
                                                       And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <= 1 Then

                                                        ' This cut ends at segment b.
                                                        CutNo4 = b
                                                    End If

                                                ElseIf (dx2 - dx1) <> 0 And dy2 - dy1 < DstKpsn Then

                                                    If (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                       (TenKariSenLocal(0) - dx1) / (dx2 - dx1) >= 0 And (TenKariSenLocal(0) - dx1) / (dx2 - dx1) <= 1 Then

                                                        ' Segment a has a constant Y here.
                                                        CutNo4 = b
                                                    End If

                                                ElseIf dx2 - dx1 < DstKpsn And (dy2 - dy1) <> 0 Then

                                                    If (ff >= ss And ff <= tt Or ff + PI * 2 >= ss And ff + PI * 2 <= tt) And
                                                       (TenKariSenLocal(1) - dy1) / (dy2 - dy1) >= 0 And (TenKariSenLocal(1) - dy1) / (dy2 - dy1) <= 1 Then
                                                        ' Segment a has a constant X here.
                                                        CutNo4 = b
                                                    End If
                                                End If
                                            End If
                                            ' Segment a ends on the arc. The segments between a
                                            ' and b collapse.
                                            If CutNo4 = b Then
                                                'イ切断前の直線の延長線
                                                stLineEL5(a).enPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                stLineEL5(a).enPoint.ptY = TenKariSenLocal(1) + LinePnt(1)

                                                ' The segments between a and b collapse, moved back
                                                ' by LinePnt.
                                                For iY = a + 1 To CutNo4 - 1
                                                    If iY <= UBound(stLineEL5) Then
                                                        stLineEL5(iY).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                        stLineEL5(iY).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                        stLineEL5(iY).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                        stLineEL5(iY).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                    Else
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptX = TenKariSenLocal(0) + LinePnt(0)
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).stPoint.ptY = TenKariSenLocal(1) + LinePnt(1)
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptX = TenKariSenLocal(2) + LinePnt(0)
                                                        stLineEL5(iY - UBound(stLineEL5) - 1).enPoint.ptY = TenKariSenLocal(3) + LinePnt(1)
                                                    End If
                                                Next
                                                'ロ切断開始点
                                                c = CutNo4
                                                ' 4 records that the arc cut around vertex b ran.
                                                iSepY = 4
                                            End If
                                        End If
                                    End If

                                Next
                            End If
                        Next

                    End If


                End If
                '弧線かつ一定長未満の場合

                If Not bEdgeArc Or bKanwa1 Then
                    ' Corner joins without arcs, with the 0.1 touch limit and the 10° limit.
                    For a = 0 To UBound(stLineEL5) - 1
                        ' The centre segments count as touching only within 0.1 in both X and Y.
                        If Math.Abs(stLineC(a).enPoint.ptX - stLineC(a + 1).stPoint.ptX) < 0.1 And
                            Math.Abs(stLineC(a).enPoint.ptY - stLineC(a + 1).stPoint.ptY) < 0.1 Then
                            cx1 = stLineEL5(a).stPoint.ptX
                            cy1 = stLineEL5(a).stPoint.ptY
                            cx2 = stLineEL5(a).enPoint.ptX
                            cy2 = stLineEL5(a).enPoint.ptY

                            x1 = stLineEL5(a + 1).stPoint.ptX
                            y1 = stLineEL5(a + 1).stPoint.ptY
                            x2 = stLineEL5(a + 1).enPoint.ptX
                            y2 = stLineEL5(a + 1).enPoint.ptY
                            ' The angle is between consecutive left 5 m offsets.
                            Gikakud = Math.Abs(MyCal.SegAngle(cx1, cy1, cx2, cy2, x1, y1, x2, y2))
                            ' Pairs within 10° of parallel keep their ends.
                            If Not (MyCal.RadToDeg(Gikakud) < 10 Or MyCal.RadToDeg(Gikakud) > 350) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' Offset a ends, and offset a + 1 starts, at the returned
                                ' crossing.
                                stLineEL5(a).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(a).enPoint.ptY = TenKariSenLocal(1)

                                stLineEL5(a + 1).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(a + 1).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    Next
                    ' Closing join from the last segment to segment 0, only with RinchiFix = 1 and
                    ' when the centre line closes within 0.1.
                    If RinchiFix = 1 Then
                        ' This join needs the centre chain to close within 0.1.
                        If Math.Abs(stLineC(SepY).enPoint.ptX - stLineC(0).stPoint.ptX) < 0.1 And
                            Math.Abs(stLineC(SepY).enPoint.ptY - stLineC(0).stPoint.ptY) < 0.1 Then

                            ' The last segment and segment 0 are read for the closing join.
                            cx1 = stLineEL5(SepY).stPoint.ptX
                            cy1 = stLineEL5(SepY).stPoint.ptY
                            cx2 = stLineEL5(SepY).enPoint.ptX
                            cy2 = stLineEL5(SepY).enPoint.ptY

                            x1 = stLineEL5(0).stPoint.ptX
                            y1 = stLineEL5(0).stPoint.ptY
                            x2 = stLineEL5(0).enPoint.ptX
                            y2 = stLineEL5(0).enPoint.ptY
                            ' The angle between the last offset and the first decides whether they
                            ' are joined.
                            Gikakud = Math.Abs(MyCal.SegAngle(cx1, cy1, cx2, cy2, x1, y1, x2, y2))
                            If Not (MyCal.RadToDeg(Gikakud) < 10 Or MyCal.RadToDeg(Gikakud) > 350) Then
                                n = 0
                                For Each buf In MyCal.LineIntSec(cx1, cy1, cx2, cy2, x1, y1, x2, y2)
                                    TenKariSenLocal(n) = buf
                                    n = n + 1
                                Next
                                ' The last segment ends, and segment 0 starts, at the crossing.
                                stLineEL5(SepY).enPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(SepY).enPoint.ptY = TenKariSenLocal(1)
                                stLineEL5(0).stPoint.ptX = TenKariSenLocal(0)
                                stLineEL5(0).stPoint.ptY = TenKariSenLocal(1)
                            End If
                        End If
                    End If
                End If

            Next

        End If

    End Sub


End Class

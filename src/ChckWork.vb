' Plane-geometry helpers for outlines that are held either as arrays of Line segments or as arrays
' of Point vertices. The converters move between the two forms: the variants ending in C treat the
' outline as an open chain, and the others treat it as a closed loop whose last vertex joins back
' to the first. On top of these sit a pairwise segment-crossing test, a shoelace area, an
' offset-shrink test, per-vertex angles and a vertex average, all built on the imported
' JdgLineIntSec, JdgLineIntSec2, LineIntSec, VecParaMoveRight and SegAngfrmOrgn. Most routines
' read only start points, so each segment's end is expected to equal the next segment's start.
Imports Hairetsu
Imports Hairetsu.MyCal

Module ChckWork
    ''' <summary>
    ''' Atan(1) is π/4, so this holds π for the angle arithmetic in LinetoPolygon.
    ''' </summary>
    Dim PI As Double = Math.Atan(1) * 4
    ''' <summary>
    ''' Returns False as soon as any two distinct segments satisfy JdgLineIntSec, and True
    ''' otherwise; an outline with one segment always returns True.
    ''' </summary>
    Function CrosChck(iLine() As Line) As Boolean
        Dim i As Integer, j As Integer

        Dim JdgCount As Integer = 0
        Dim stX, stY, enX, enY, stX2, stY2, enX2, enY2 As Double
        Dim max As Integer = UBound(iLine)
        For i = 0 To max
            stX = iLine(i).stPoint.ptX
            stY = iLine(i).stPoint.ptY
            enX = iLine(i).enPoint.ptX
            enY = iLine(i).enPoint.ptY
            For j = 0 To max
                stX2 = iLine(j).stPoint.ptX
                stY2 = iLine(j).stPoint.ptY
                enX2 = iLine(j).enPoint.ptX
                enY2 = iLine(j).enPoint.ptY
                ' Every ordered pair is tested, so each pair is checked twice, and the loop does
                ' not stop early. Whether adjacent segments that share an endpoint count as
                ' crossing is decided entirely by JdgLineIntSec.
                If i <> j And JdgLineIntSec(stX, stY, enX, enY, stX2, stY2, enX2, enY2) Then
                    JdgCount = 1
                End If
            Next
        Next
        If JdgCount = 1 Then
            CrosChck = False
        Else
            CrosChck = True
        End If
    End Function
    ''' <summary>
    ''' Turns an open chain of n segments into n+1 vertices: the start of every segment, then the
    ''' end of the last one.
    ''' </summary>
    Function LineToPolyC(iLine() As Line) As Point()
        Dim i As Integer
        Dim max As Integer = UBound(iLine)
        Dim stX, stY As Double
        ' VB array bounds are upper indexes, so this holds max+2 points, one more than there are
        ' segments.
        Dim Polyline(max + 1) As Point
        For i = 0 To max
            stX = iLine(i).stPoint.ptX : stY = iLine(i).stPoint.ptY
            Polyline(i).ptX = stX
            Polyline(i).ptY = stY
        Next
        ' Closes off the chain with the last segment's end point; the other end points are never
        ' read, since each should match the next start.
        i = max + 1
        Polyline(i).ptX = iLine(max).enPoint.ptX
        Polyline(i).ptY = iLine(max).enPoint.ptY
        Return Polyline
    End Function
    ''' <summary>
    ''' Closed-loop form: keeps only each segment's start point, giving n vertices for n segments,
    ''' so the closing edge is implied.
    ''' </summary>
    Function LineToPoly(iLine() As Line) As Point()
        Dim max As Integer = UBound(iLine)
        Dim i As Integer, stX, stY As Double
        Dim Polyline(max) As Point
        For i = 0 To max
            stX = iLine(i).stPoint.ptX : stY = iLine(i).stPoint.ptY
            Polyline(i).ptX = stX
            Polyline(i).ptY = stY
        Next
        Return Polyline
    End Function
    ''' <summary>
    ''' Inverse of LineToPolyC: n points give n-1 segments joining consecutive points. A single
    ''' point gives an empty array because iLine(-1) has no elements.
    ''' </summary>
    Function PolyToLineC(PLine() As Point) As Line()
        Dim max As Integer = UBound(PLine)
        Dim i As Integer, stX, stY, enX, enY As Double
        Dim iLine(max - 1) As Line
        For i = 0 To max - 1
            stX = PLine(i).ptX : stY = PLine(i).ptY
            enX = PLine(i + 1).ptX : enY = PLine(i + 1).ptY
            iLine(i).stPoint.ptX = stX : iLine(i).stPoint.ptY = stY
            iLine(i).enPoint.ptX = enX : iLine(i).enPoint.ptY = enY
        Next
        Return iLine
    End Function
    ''' <summary>
    ''' Closed-loop inverse of LineToPoly: n points give n segments, the last running from the final
    ''' point back to point 0. For example, three points give 0→1, 1→2 and 2→0.
    ''' </summary>
    Function PolyToLine(PLine() As Point) As Line()
        Dim i As Integer
        Dim max As Integer = UBound(PLine)
        Dim stX, stY, enX, enY As Double
        Dim iLine(max) As Line
        For i = 0 To max - 1
            stX = PLine(i).ptX : stY = PLine(i).ptY
            enX = PLine(i + 1).ptX : enY = PLine(i + 1).ptY
            iLine(i).stPoint.ptX = stX : iLine(i).stPoint.ptY = stY
            iLine(i).enPoint.ptX = enX : iLine(i).enPoint.ptY = enY
        Next

        ' Writes the closing edge after the loop, which stops one short of max.
        i = max
        stX = PLine(i).ptX : stY = PLine(i).ptY
        enX = PLine(0).ptX : enY = PLine(0).ptY
        iLine(max).stPoint.ptX = stX : iLine(max).stPoint.ptY = stY
        iLine(max).enPoint.ptX = enX : iLine(max).enPoint.ptY = enY

        Return iLine
    End Function
    ''' <summary>
    ''' Returns a new array holding the points in reverse order; the input is left unchanged.
    ''' </summary>
    Function ReversePLine(PLine() As Point) As Point()
        Dim i As Integer, max As Integer = UBound(PLine)
        Dim j As Integer
        Dim stX, stY As Double
        Dim Polyline(max) As Point
        j = 0
        For i = 0 To max
            stX = PLine(max - i).ptX : stY = PLine(max - i).ptY
            Polyline(j).ptX = stX : Polyline(j).ptY = stY
            j = j + 1
        Next
        Return Polyline
    End Function

    ''' <summary>
    ''' Shifts every segment of a closed outline sideways by Interval with VecParaMoveRight and
    ''' rebuilds a loop from the shifted segments. It returns True only when that loop has positive
    ''' area smaller than the original's area.
    ''' </summary>
    Function ChckLine(stChckLine() As Line) As Boolean
        Dim i As Integer, j As Integer, k As Integer
        Dim h As Integer, v As Integer
        Dim vec As Single
        Dim stX, stY, enX, enY As Double
        Dim snX, snY, eszX, eszY As Double
        Dim stX2, stY2, enX2, enY2 As Double
        Dim coord As Double
        Dim StX3 As Double, StY3 As Double, EnX3 As Double, EnY3 As Double
        Dim temp() As Double, temp2() As Double
        ' Offset distance, in the same units as the coordinates.
        Dim Interval As Double = 1000
        Dim Cnt As Integer = UBound(stChckLine) + 1
        Dim AllLine() As Line, OrgLine() As Line, LineKoudenFg() As Integer
        Dim a As Boolean
        Dim End_area1 As Double
        ' Area of the unshifted outline, taken before the loop for the final comparison. Both
        ' areas are divided by the same 1,000,000, so the comparison does not depend on that
        ' scale.
        Dim End_area3 As Double = Math.Abs(AreaCal(stChckLine) / 1000000)
        ' Twice the segment count leaves room for one bridging segment after each corner. v counts
        ' how many have been inserted so far, so later writes land v slots further on.
        ReDim AllLine(Cnt * 2 - 1)  'バッファへの格納用
        ReDim OrgLine(Cnt * 2 - 1)  'オリジナル
        ReDim LineKoudenFg(Cnt - 1) 'ライン交点
        ReDim temp(3)
        ReDim temp2(3)
        For i = 1 To Cnt
            stX = stChckLine(i - 1).stPoint.ptX : stY = stChckLine(i - 1).stPoint.ptY
            enX = stChckLine(i - 1).enPoint.ptX : enY = stChckLine(i - 1).enPoint.ptY
            vec = Interval
            h = 0
            For Each coord In VecParaMoveRight(stX, stY, enX, enY, vec)
                temp(h) = coord : h = h + 1
            Next
            StX3 = temp(0) : StY3 = temp(1) : EnX3 = temp(2) : EnY3 = temp(3)
            ' Each shifted segment is paired with the shifted next segment; the last one pairs
            ' with segment 0, which closes the loop.
            If i <> Cnt Then
                stX2 = stChckLine(i - 1 + 1).stPoint.ptX : stY2 = stChckLine(i - 1 + 1).stPoint.ptY
                enX2 = stChckLine(i - 1 + 1).enPoint.ptX : enY2 = stChckLine(i - 1 + 1).enPoint.ptY
                j = 0
                ReDim temp(3)
                For Each coord In VecParaMoveRight(stX2, stY2, enX2, enY2, vec)
                    temp(j) = coord : j = j + 1
                Next
                snX = temp(0) : snY = temp(1) : eszX = temp(2) : eszY = temp(3)
                k = 0
                ' And binds tighter than Or, so this reads A Or (B And C) Or (D And E); a true
                ' JdgLineIntSec2 result alone is enough to join at the intersection.
                If JdgLineIntSec2(StX3, StY3, EnX3, EnY3, snX, snY, eszX, eszY) Or LineKoudenFg(i - 1) <> 1 And LineKoudenFg(i - 1 + 1) <> 1 Or LineKoudenFg(i - 1) = 1 And LineKoudenFg(i - 1 + 1) = 1 Then
                    For Each coord In LineIntSec(StX3, StY3, EnX3, EnY3, snX, snY, eszX, eszY)
                        temp2(k) = coord : k = k + 1
                    Next
                    ' The intersection of the two shifted lines becomes the shared corner: the end
                    ' of this output segment and the start of the next.
                    AllLine(i - 1 + v).enPoint.ptX = temp2(0) : AllLine(i - 1 + v).enPoint.ptY = temp2(1)
                    AllLine(i - 1 + 1 + v).stPoint.ptX = temp2(0) : AllLine(i - 1 + 1 + v).stPoint.ptY = temp2(1)
                    OrgLine(i - 1 + v).stPoint.ptX = stX : OrgLine(i - 1 + v).stPoint.ptY = stY
                    OrgLine(i - 1 + v).enPoint.ptX = enX : OrgLine(i - 1 + v).enPoint.ptY = enY
                Else
                    ' Otherwise the two shifted segments are left as they are and joined by an
                    ' extra segment from EnX3,EnY3 to snX,snY, which shifts every later index by
                    ' one.
                    AllLine(i - 1 + v).enPoint.ptX = EnX3 : AllLine(i - 1 + v).enPoint.ptY = EnY3
                    AllLine(i - 1 + 1 + v).stPoint.ptX = EnX3 : AllLine(i - 1 + 1 + v).stPoint.ptY = EnY3
                    AllLine(i - 1 + 1 + v).enPoint.ptX = snX : AllLine(i - 1 + 1 + v).enPoint.ptY = snY
                    AllLine(i - 1 + 2 + v).stPoint.ptX = snX : AllLine(i - 1 + 2 + v).stPoint.ptY = snY
                    OrgLine(i - 1 + v).stPoint.ptX = stX : OrgLine(i - 1 + v).stPoint.ptY = stY
                    OrgLine(i - 1 + v).enPoint.ptX = enX : OrgLine(i - 1 + v).enPoint.ptY = enY
                    OrgLine(i - 1 + 1 + v).stPoint.ptX = EnX3 : OrgLine(i - 1 + 1 + v).stPoint.ptY = EnY3
                    OrgLine(i - 1 + 1 + v).enPoint.ptX = snX : OrgLine(i - 1 + 1 + v).enPoint.ptY = snY
                    v = v + 1
                End If
            ElseIf i = Cnt Then
                ' The wrap-around corner writes the start of AllLine(0), the one start point that
                ' no earlier pass set.
                stX2 = stChckLine(0).stPoint.ptX : stY2 = stChckLine(0).stPoint.ptY
                enX2 = stChckLine(0).enPoint.ptX : enY2 = stChckLine(0).enPoint.ptY
                j = 0 : ReDim temp(3)
                For Each coord In VecParaMoveRight(stX2, stY2, enX2, enY2, vec)
                    temp(j) = coord : j = j + 1
                Next
                snX = temp(0) : snY = temp(1) : eszX = temp(2) : eszY = temp(3)
                k = 0
                If JdgLineIntSec2(StX3, StY3, EnX3, EnY3, snX, snY, eszX, eszY) Or LineKoudenFg(i - 1) <> 1 And LineKoudenFg(0) <> 1 Or LineKoudenFg(i - 1) = 1 And LineKoudenFg(0) = 1 Then
                    For Each coord In LineIntSec(StX3, StY3, EnX3, EnY3, snX, snY, eszX, eszY)
                        temp2(k) = coord : k = k + 1
                    Next
                    AllLine(i - 1 + v).enPoint.ptX = temp2(0) : AllLine(i - 1 + v).enPoint.ptY = temp2(1)
                    AllLine(0).stPoint.ptX = temp2(0) : AllLine(0).stPoint.ptY = temp2(1)
                    OrgLine(i - 1 + v).stPoint.ptX = stX : OrgLine(i - 1 + v).stPoint.ptY = stY
                    OrgLine(i - 1 + v).enPoint.ptX = enX : OrgLine(i - 1 + v).enPoint.ptY = enY
                Else
                    AllLine(i - 1 + v).enPoint.ptX = EnX3 : AllLine(i - 1 + v).enPoint.ptY = EnY3
                    AllLine(i - 1 + 1 + v).stPoint.ptX = EnX3 : AllLine(i - 1 + 1 + v).stPoint.ptY = EnY3
                    AllLine(i - 1 + 1 + v).enPoint.ptX = snX : AllLine(i - 1 + 1 + v).enPoint.ptY = snY
                    AllLine(0).stPoint.ptX = snX : AllLine(0).stPoint.ptY = snY
                    OrgLine(i - 1 + v).stPoint.ptX = stX : OrgLine(i - 1 + v).stPoint.ptY = stY
                    OrgLine(i - 1 + v).enPoint.ptX = enX : OrgLine(i - 1 + v).enPoint.ptY = enY
                    OrgLine(i - 1 + 1 + v).stPoint.ptX = EnX3 : OrgLine(i - 1 + 1 + v).stPoint.ptY = EnY3
                    OrgLine(i - 1 + 1 + v).enPoint.ptX = snX : OrgLine(i - 1 + 1 + v).enPoint.ptY = snY
                    v = v + 1
                End If
            End If
        Next
        j = 0
        ' Slots never written keep a start of (0,0) and are counted here, then dropped. For
        ' example, 4 segments with no bridges fill slots 0–3 of 8, so j=4 and ReDim Preserve keeps
        ' indices 0..3.
        Cnt = UBound(AllLine)
        For i = 0 To Cnt
            If AllLine(i).stPoint.ptX = 0 And AllLine(i).stPoint.ptY = 0 Then j = j + 1
        Next

        If Cnt - j > 0 Then
            ReDim Preserve AllLine(Cnt - j)
        Else
            ReDim Preserve AllLine(0)
        End If
        ' AreaCal reads start points only, so the corner points written above are the vertices of
        ' the shifted loop.
        End_area1 = Math.Abs(AreaCal(AllLine)) / 1000000
        If End_area1 > 0 And End_area3 > End_area1 Then
            a = True
        Else
            a = False
        End If
        Return a
    End Function
    ''' <summary>
    ''' Copies each segment into stPoly, which the caller must already size to at least iLine.Count,
    ''' and sets each inAngle from the turn between consecutive segment directions. Results come
    ''' back only through stPoly. At least two lines are needed, since the last vertex reads
    ''' ArcLine(i - 1).
    ''' </summary>
    Function LinetoPolygon(iLine() As Line, ByRef stPoly() As Polygon) As Object
        Dim LineCnt As Integer = iLine.Count - 1
        Dim stX As Double, stY As Double, enX As Double, enY As Double
        Dim ArcLine(LineCnt) As Double, temp As Double, i As Integer

        i = 0
        stX = iLine(i).stPoint.ptX : stY = iLine(i).stPoint.ptY
        enX = iLine(i).enPoint.ptX : enY = iLine(i).enPoint.ptY
        stPoly(0).stPoint.ptX = stX : stPoly(0).stPoint.ptY = stY
        stPoly(0).enPoint.ptX = enX : stPoly(0).enPoint.ptY = enY
        ' Vertex 0 cannot get its angle yet, because it depends on the last segment; it is done at
        ' the end.
        ArcLine(i) = SegAngfrmOrgn(stX, stY, enX, enY)
        For i = 1 To LineCnt - 1
            stX = iLine(i).stPoint.ptX : stY = iLine(i).stPoint.ptY
            enX = iLine(i).enPoint.ptX : enY = iLine(i).enPoint.ptY
            stPoly(i).stPoint.ptX = stX : stPoly(i).stPoint.ptY = stY
            stPoly(i).enPoint.ptX = enX : stPoly(i).enPoint.ptY = enY
            ArcLine(i) = SegAngfrmOrgn(stX, stY, enX, enY)

            ' temp is the reversed direction of the previous segment, its angle plus π, wrapped
            ' back by 2π when it goes past 2π.
            If ArcLine(i - 1) + PI > PI * 2 Then
                temp = ArcLine(i - 1) + PI - PI * 2
            Else
                temp = ArcLine(i - 1) + PI
            End If

            ' The difference is lifted into the positive range. For example, previous angle 0
            ' gives temp=π; with a current angle of π/2 the difference is −π/2, so inAngle becomes
            ' 3π/2.
            If ArcLine(i) - temp > 0 Then
                stPoly(i).inAngle = ArcLine(i) - temp
            ElseIf ArcLine(i) - temp > PI * -2 Then
                stPoly(i).inAngle = ArcLine(i) - temp + PI * 2
            Else
                stPoly(i).inAngle = ArcLine(i) - temp + PI * 4
            End If
        Next
        ' The last segment is handled apart from the loop so that its angle is available to close
        ' vertex 0.
        i = LineCnt
        stX = iLine(i).stPoint.ptX : stY = iLine(i).stPoint.ptY
        enX = iLine(i).enPoint.ptX : enY = iLine(i).enPoint.ptY
        stPoly(i).stPoint.ptX = stX : stPoly(i).stPoint.ptY = stY
        stPoly(i).enPoint.ptX = enX : stPoly(i).enPoint.ptY = enY
        ArcLine(i) = SegAngfrmOrgn(stX, stY, enX, enY)

        If ArcLine(i - 1) + PI > PI * 2 Then
            temp = ArcLine(i - 1) + PI - PI * 2 + PI * 2
        Else
            temp = ArcLine(i - 1) + PI
        End If

        If ArcLine(i) - temp > 0 Then
            stPoly(i).inAngle = ArcLine(i) - temp
        ElseIf ArcLine(i) - temp > PI * -2 Then
            stPoly(i).inAngle = ArcLine(i) - temp + PI * 2
        Else
            stPoly(i).inAngle = ArcLine(i) - temp + PI * 4
        End If

        ' Vertex 0 measures from the reversed last segment to the first, closing the loop of
        ' angles.
        If ArcLine(i) + PI > PI * 2 Then
            temp = ArcLine(i) + PI - PI * 2
        Else
            temp = ArcLine(i) + PI
        End If


        If ArcLine(0) - temp > 0 Then
            stPoly(0).inAngle = ArcLine(0) - temp
        ElseIf ArcLine(0) - temp > PI * -2 Then
            stPoly(0).inAngle = ArcLine(0) - temp + PI * 2
        Else
            stPoly(0).inAngle = ArcLine(0) - temp + PI * 4
        End If
    End Function
    ''' <summary>
    ''' Averages the vertices but skips any point with a zero X or a zero Y, because of the And. For
    ''' example, (2,4),(4,0),(6,8) give (4,6). If every point is skipped, the result stays at the
    ''' default Point.
    ''' </summary>
    Function FocusPnt(stPolyline() As Point) As Point
        Dim N As Integer = UBound(stPolyline), i As Integer, j As Integer, sX As Double = 0, sY As Double = 0
        j = 0
        For i = 0 To N
            If stPolyline(i).ptX <> 0 And stPolyline(i).ptY <> 0 Then
                sX = sX + stPolyline(i).ptX : sY = sY + stPolyline(i).ptY : j = j + 1
            End If
        Next
        If j > 0 Then
            FocusPnt.ptX = sX / j : FocusPnt.ptY = sY / j
        End If
    End Function
    ''' <summary>
    ''' 面積の計算
    ''' </summary>
    Function AreaCal(stLine() As Line) As Double
        Dim sum As Double = 0, stX As Double, stY As Double, enY As Double
        Dim i As Integer
        Dim max As Integer = UBound(stLine)
        ' At least three segments are needed; with fewer the result is 0.
        If max < 2 Then
            Return 0
        End If
        ' Shoelace form Σ x_i·(y_{i+1} − y_{i−1}) / 2 over start points, with wrap-around at both
        ' ends. For the unit square (0,0),(1,0),(1,1),(0,1) the terms are 0, 1, 1 and 0, giving
        ' area 1.
        For i = 0 To max
            If i = 0 Then
                stX = stLine(i).stPoint.ptX : stY = stLine(max).stPoint.ptY : enY = stLine(i + 1).stPoint.ptY
            ElseIf i < max Then
                stX = stLine(i).stPoint.ptX : stY = stLine(i - 1).stPoint.ptY : enY = stLine(i + 1).stPoint.ptY
            Else
                stX = stLine(max).stPoint.ptX : stY = stLine(max - 1).stPoint.ptY : enY = stLine(0).stPoint.ptY
            End If
            sum = sum + stX * (enY - stY)
        Next
        Return Math.Abs(sum / 2)
    End Function
    ''' <summary>
    ''' Same shoelace sum over vertices, without the three-vertex guard. At least two points are
    ''' needed, since index 0 reads PolyLine(1); two points give 0.
    ''' </summary>
    Function AreaCal2(PolyLine() As Point) As Double
        Dim sum As Double = 0, stX As Double, stY As Double, enY As Double
        Dim i As Integer
        Dim max As Integer = UBound(PolyLine)
        For i = 0 To max
            If i = 0 Then
                stX = PolyLine(i).ptX : stY = PolyLine(max).ptY : enY = PolyLine(i + 1).ptY
            ElseIf i < max Then
                stX = PolyLine(i).ptX : stY = PolyLine(i - 1).ptY : enY = PolyLine(i + 1).ptY
            Else
                stX = PolyLine(max).ptX : stY = PolyLine(max - 1).ptY : enY = PolyLine(0).ptY
            End If
            sum = sum + stX * (enY - stY)
        Next
        AreaCal2 = Math.Abs(sum / 2)
    End Function
    ''' <summary>
    ''' Days from compareDate to today's midnight, including any fraction: a date yesterday at 12:00
    ''' gives 0.5, and a future date gives a negative value.
    ''' </summary>
    Function LimitChck(compareDate As Date) As Single
        Return (Date.Today - compareDate).TotalDays
    End Function
End Module

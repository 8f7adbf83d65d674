Option Explicit On

Imports System.Math

Imports ClassLibraryThings

Partial Public Class TextWork


    '=========================================================================================
    '　処理名：外壁間中心線延焼ライン表示
    '
    '　処理概要：外壁間中心線延焼ライン表示を行う
    '
    '　戻り値：なし
    '
    '　備考：
    '
    '=========================================================================================
    Public Sub AcadOut()

        ' Draws the fire-spread check into the active drawing of the running AutoCAD instance,
        ' using only module-level data. It draws the centre lines, the offset dimensions with
        ' their formula notes, the minimum-distance lines, the construction lines with their
        ' angle arcs, and the first-floor and upper-floor spread lines. RinchiMode 0 draws
        ' everything. RinchiMode 1 draws only the set built from dKanwDst1_3, dKanwDst1_5,
        ' stLineEL3, stLineEL5 and stKanwaHojo1. Any other value adds no entities and only
        ' switches linetypes. Every entity goes straight into ModelSpace as it is computed, so
        ' an error part way leaves the entities already added in the drawing.
        Dim MyCon As AutoCAD.AcadApplication = Nothing
        Dim vntAry1(0) As Object
        Dim vntAry2(0) As Object

        '指示座標
        Dim ptPoint(2) As Double
        ' ptCenter, ptFrom and ptTo, like ptPoint above, hold three Doubles (indices 0 to 2) for
        ' X, Y and Z, the point layout the ModelSpace Add methods take. Every use below writes 0
        ' to the Z slot, so all entities lie in the XY plane.
        Dim ptCenter(2) As Double
        Dim ptFrom(2) As Double
        Dim ptTo(2) As Double
        Dim dPnt(3) As Double

        Dim strTblName(9) As String '防火設備記号テーブル
        Dim dVal(9) As String
        Dim bCNT(9) As Integer

        ' i and j are shared by every loop in the method. For the two-dimensional arrays, i is the
        ' row and j the column.
        Dim i As Integer 'カウンタ
        Dim j As Integer 'カウンタ
        ' sArcR is the corner-arc radius, set to 3000 for the first-floor lines and 5000 for the
        ' upper-floor lines before each arc loop.
        Dim sArcR As Single
        ' iMax and jMax are reloaded from GetLength before each two-dimensional array is walked,
        ' so they always hold the last index of the array in hand.
        Dim iMax As Integer
        Dim jMax As Integer

        ' cx, cy is the pivot of the current step: the corner for the edge arcs, the start of a
        ' construction line for the stHojoLine0 angle arcs, and the pnt field for the stKanwaHojo
        ' arrays.
        Dim cx As Double
        Dim cy As Double
        ' fromX, fromY, toX and toY hold the two ends of the line currently being drawn, and each
        ' block loads them afresh from its own array.
        Dim fromX As Double
        Dim fromY As Double
        Dim toX As Double
        Dim toY As Double
        ' bx, by has several roles: the centre-line midpoint the dimensions start from, the
        ' insertion point of along-line labels, and the marker point on a construction line.
        Dim bx As Double
        Dim by As Double
        Dim x4 As Double
        Dim y4 As Double
        ' dx, dy is the far end of the first dimension of a pair. In the angle blocks it is an arc
        ' end or marker point.
        Dim dx As Double
        Dim dy As Double
        ' ox, oy is the insertion point for the first dimension value and the formula notes. In
        ' the stHojoLine0 angle block it is an arc end.
        Dim ox As Double
        Dim oy As Double
        Dim x5 As Double
        Dim y5 As Double
        Dim x6 As Double
        Dim y6 As Double
        ' dPosX, dPosY is the start of the second dimension of a pair, and later the label point
        ' on an angle arc.
        Dim dPosX As Double
        Dim dPosY As Double
        ' dx2, dy2 is the far end of the second dimension of a pair.
        Dim dx2 As Double
        Dim dy2 As Double
        ' ox2, oy2 is the insertion point for the second dimension value.
        Dim ox2 As Double
        Dim oy2 As Double
        ' ex1 to ey4 are the ends of the two tick lines drawn across each dimension, one at each
        ' end.
        Dim ex1 As Double
        Dim ey1 As Double
        Dim ex2 As Double
        Dim ey2 As Double
        Dim ex3 As Double
        Dim ey3 As Double
        Dim ex4 As Double
        Dim ey4 As Double
        ' dDist is the distance currently being drawn, in drawing units. The notes divide it by
        ' 1000.
        Dim dDist As Double
        Dim dAng As Double
        ' dRadFrom and dRadTo are the distances from a corner to the two points an edge arc must
        ' join.
        Dim dRadFrom As Double
        Dim dRadTo As Double

        ' keta and keta2 are Single, so their CSng values are rounded to single precision before
        ' use as radii.
        Dim keta As Single
        Dim keta2 As Single

        ' dCnt counts the arcs added and is reset to 0 before each arc loop.
        Dim dCnt As Double
        ' dSiz is the length of the line currently being labelled. The label rules compare it with
        ' estimated text widths.
        Dim dSiz As Double
        ' x2, y2 is the direction vector whose angle becomes the text rotation. The flip blocks
        ' may negate it first.
        Dim x2 As Double
        Dim y2 As Double
        ' keta4 is a quarter of one estimated character width and nudges angle labels off their
        ' arc.
        Dim keta4 As Double

        ' OutStrTmpr is the text being placed. OutStrTmpr2 holds a formatted distance before any
        ' prefix is added.
        Dim OutStrTmpr As String
        Dim OutStrTmpr2 As String

        ' ll4, nn4 is the unit direction used to position a label, and ar4, v4 is its left normal,
        ' both from MyCal.
        Dim ll4 As Double
        Dim nn4 As Double
        Dim ar4 As Double
        Dim v4 As Double
        ' bv and bv1 are the start and end angles, in radians, passed to AddArc.
        Dim bv As Double
        Dim bv1 As Double
        ' bAng1 and bAng2 are the directions of the two construction lines of an angle, in
        ' radians.
        Dim bAng1 As Double
        Dim bAng2 As Double
        ' ar1, v1 is the right normal used to move an angle label half a text height sideways.
        Dim ar1 As Double
        Dim v1 As Double
        ' dHalfAng is the angle from dMidAng that the arc spans on each side of a construction
        ' line.
        Dim dHalfAng As Double
        ' d divides a line's extent to place its label: 2 gives the midpoint and 3 gives the point
        ' one third from the start.
        Dim d As Double

        ' PointAngle and PointAngle2 are Point values used only to hold unit direction vectors.
        Dim PointAngle As Hairetsu.Point
        Dim PointAngle2 As Hairetsu.Point

        ' vntOldLinetype keeps the linetype object that was active on entry, so every temporary
        ' switch can be undone.
        Dim vntOldLinetype As Object
        ' Despite its name, SngAngle is a Double in radians. It is the angle passed to Rotate.
        Dim SngAngle As Double
        ' dHeight holds the result of the height formula for the note being written.
        Dim dHeight As Double

        ' Atan(1) × 4 is π, about 3.14159. All angles in this method are in radians, which
        ' AddArc and Rotate expect.
        Dim PI1 As Double = Atan(1) * 4

        ' iScale is fixed at 1, so every division by iScale below leaves sizes in drawing
        ' units, and all text-related sizes follow sTextH alone. siTxtTypeW is the estimated
        ' width of one character. Example: sTextH 200 gives 260.
        iScale = 1
        ' siTxtTypeH and siTxtTypeW are not declared in this method, so these values stay set
        ' after it returns.
        siTxtTypeH = sTextH
        siTxtTypeW = sTextH * 1.3

        '---------------------------------------------------------------------------------------------------
        '　AutoCAD起動
        '---------------------------------------------------------------------------------------------------
        MyCon = GetObject(, "AutoCAD.Application")        '起動中のAutoCADのオブジェクトを取得
        ' GetObject with an empty path attaches to an AutoCAD session that is already running and
        ' raises an error when there is none. Nothing here traps that error, so no drawing happens
        ' in that case. The window of the attached session is then shown.
        MyCon.Visible = True                                    '起動

        With MyCon
            ' The linetype is read before either linetype is tried, so the one in use on entry can
            ' be put back later.
            vntOldLinetype = .ActiveDocument.ActiveLinetype

            ' Both linetypes are selected once inside error trapping, so that a missing one is
            ' loaded from acad.lin before any later code needs it. Later Linetypes.Item calls
            ' run without trapping and would raise if the linetype were absent. Only the
            ' load-and-retry path clears Err, and On Error GoTo 0 restores normal error
            ' raising for the rest of the method.
            On Error Resume Next
            '▼20250221
            .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")
            If Err.Number <> 0 Then
                ' Load reads the definition from acad.lin, which AutoCAD finds on its support
                ' path. The Item call is then repeated to make the linetype active.
                .ActiveDocument.Linetypes.Load("HIDDEN", "acad.lin")
                .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")
                Err.Clear()
            End If
            On Error GoTo 0

            On Error Resume Next
            ' CENTER is handled the same way as HIDDEN. After both blocks, CENTER stays active
            ' until the restore below.
            .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("CENTER")
            If Err.Number <> 0 Then
                .ActiveDocument.Linetypes.Load("CENTER", "acad.lin")
                .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("CENTER")
                Err.Clear()
            End If
            On Error GoTo 0

            ' The linetype that was active on entry is put back. After this, each drawing step
            ' sets CENTER or HIDDEN only around its own lines and then restores vntOldLinetype.
            .ActiveDocument.ActiveLinetype = vntOldLinetype
        End With

        '---------------------------------------------------------------------------------------------------

        '外壁間中心線
        iMax = stCenterLine.GetLength(0) - 1
        ' GetLength raises an error if stCenterLine has not been allocated, because no Nothing
        ' test runs before it.
        jMax = stCenterLine.GetLength(1) - 1
        For i = 0 To iMax Step 1
            ' j, not i, indexes dKanwDst2_3, dKanwDst2_5, dKanwDst1_3, dKanwDst1_5, MinAng1,
            ' MinAng2, MinAngPnt1, MinAngPnt2 and stMinLng below, so each of those needs at least
            ' GetLength(1) entries. i only selects the row compared with Dsd_i.
            For j = 0 To jMax Step 1
                ' A start X of exactly 0 marks an unused slot and is skipped, so a real line
                ' starting on the Y axis would also be skipped.
                If stCenterLine(i, j).stPoint.ptX = 0 Then
                    Continue For
                End If

                ' Only the start X is used for the empty-slot rule. The other three coordinates
                ' are read as they are.
                fromX = stCenterLine(i, j).stPoint.ptX
                fromY = stCenterLine(i, j).stPoint.ptY
                toX = stCenterLine(i, j).enPoint.ptX      '終点X座標
                toY = stCenterLine(i, j).enPoint.ptY      '終点Y座標

                ' New entities take the document's active linetype, so CENTER is set just
                ' before the centre line and vntOldLinetype is restored straight after it. The
                ' dimensions below are drawn in the original linetype.
                MyCon.ActiveDocument.ActiveLinetype = MyCon.ActiveDocument.Linetypes.Item("CENTER")

                ' In RinchiMode 1 the linetype is still switched and restored around this block,
                ' but no centre line is added.
                If RinchiMode = 0 Then
                    ptFrom(0) = fromX
                    ptFrom(1) = fromY
                    ptFrom(2) = 0

                    ptTo(0) = toX
                    ptTo(1) = toY
                    ptTo(2) = 0

                    ' AddLine takes the two three-element point arrays. ptFrom and ptTo are
                    ' refilled before each later call.
                    MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)
                End If

                MyCon.ActiveDocument.ActiveLinetype = vntOldLinetype
                ' dSiz is the centre line's length. It gates the dimensions (over 500) and the
                ' centre-line label further down.
                dSiz = Sqrt((fromX - toX) ^ 2 + (fromY - toY) ^ 2)

                If RinchiMode = 0 Then

                    ' The second-side pair uses dKanwDst2_3(j) here and dKanwDst2_5(j) below, both
                    ' with the same j as the centre line.
                    dDist = dKanwDst2_3(j)

                    ' The dimension starts at the midpoint of the centre line and runs
                    ' perpendicular to it for dDist.
                    bx = (fromX + toX) / 2
                    by = (fromY + toY) / 2

                    ' The offset runs along the right normal of the centre line. Example: a line
                    ' (0, 0)-(10000, 0) with dDist 3000 has midpoint (5000, 0) and right normal
                    ' (0, −1), so the far end is (5000, −3000).
                    dx = bx + MyCal.NormalVectorRC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX * dDist
                    dy = by + MyCal.NormalVectorRC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY * dDist

                    ' Dimensions are drawn only for the row Dsd_i of stCenterLine and only on
                    ' lines longer than 500. Other rows get no dimension, but they still get
                    ' the formula notes below when those are enabled.
                    If (bRikakDstWrite = True) And (dSiz > 500) And (i = Dsd_i) Then

                        '寸法線書く
                        ptFrom(0) = bx
                        ' The dimension line runs from the midpoint on the centre line to the
                        ' offset point.
                        ptFrom(1) = by
                        ptFrom(2) = 0

                        ptTo(0) = dx
                        ptTo(1) = dy
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ' The tick at each end extends 500 times the AxisToUnitC vector on
                        ' either side. That is 1000 in total when the vector has length 1, and
                        ' it runs parallel to the centre line.
                        ex1 = dx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey1 = dy + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex2 = dx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey2 = dy + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ex3 = bx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey3 = by + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex4 = bx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey4 = by + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ' The first tick crosses the far end of the dimension, and the second
                        ' crosses its start on the centre line.
                        ptFrom(0) = ex1
                        ptFrom(1) = ey1
                        ptFrom(2) = 0

                        ptTo(0) = ex2
                        ptTo(1) = ey2
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ptFrom(0) = ex3
                        ptFrom(1) = ey3
                        ptFrom(2) = 0

                        ptTo(0) = ex4
                        ptTo(1) = ey4
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        '寸法値書く
                        OutStrTmpr2 = Format(dDist, "#,###")
                        ' With bKanwa2 on, the value is prefixed "d" and a 1-based index so it
                        ' can be matched to the formula note of the same number. Example:
                        ' "d1:2,500".
                        If bKanwa2 = True Then
                            OutStrTmpr = "d" & (j + 1).ToString & ":" & OutStrTmpr2
                        Else
                            OutStrTmpr = OutStrTmpr2
                        End If

                        ' (x2, y2) is the direction of the dimension line itself, from
                        ' midpoint to offset point. It decides the text angle, and the text
                        ' sits beside the dimension rather than along the centre line.
                        x2 = dx - bx
                        y2 = dy - by

                        ' The label starts at the middle of the dimension line. The flip block
                        ' below then shifts it along and across.
                        ox = (bx + dx) / 2
                        oy = (by + dy) / 2

                        ' ll4 and nn4 are the AxisToUnitC vector of the dimension line. ar4
                        ' and v4 are its NormalVectorLC, used for the small sideways shift of
                        ' the text.
                        ll4 = MyCal.AxisToUnitC(bx, by, dx, dy).amtX
                        nn4 = MyCal.AxisToUnitC(bx, by, dx, dy).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(bx, by, dx, dy)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(bx, by, dx, dy)).amtY

                        ' The direction is negated whenever it would make the label read
                        ' downward or backward. After this block and the angle block below,
                        ' every label angle lies between -45° and just under 135°. Because of
                        ' the 1.0001 margin, both 45° diagonals end at -45°: (+1, -1) keeps
                        ' its sign and (-1, +1) is negated. When the direction is negated, the
                        ' insertion point moves forward by a quarter of the estimated text
                        ' width and shifts across by minus 0.2 × sTextH. Otherwise it moves
                        ' back and shifts across by plus 0.2 × sTextH, so the text covers the
                        ' same stretch of the dimension either way. The width estimate is Len
                        ' × siTxtTypeW. For "d1:2,500" (8 characters) with sTextH 200 that is
                        ' 8 × 260 = 2080, so the shift along the line is 520.
                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                            oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2

                        ElseIf x2 > 0 And y2 < 0 Then
                            ' x2 is positive in this branch, so the ratio cannot divide by zero.
                            ' Example: (1, −2) has ratio 2 and is turned round to (−1, 2), about
                            ' 117°. (2, −1) has ratio 0.5 and is kept, about −27°.
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            ' x2 is negative in this branch, so the ratio is defined. Example:
                            ' (−2, 1) has ratio 0.5 and is flipped to (2, −1), about −27°. (−1, 2)
                            ' has ratio 2 and is kept, about 117°.
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            ' This Else covers every direction with x2 ≥ 0 and y2 ≥ 0, including
                            ' the zero vector. These keep their sign and take the unflipped shift.
                            ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                            oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        ' This is a quadrant-aware arctangent of (x2, y2) in radians. A
                        ' zero-length vector gives 0. Both axes are tested first, so Atan
                        ' never divides by zero. Example: (3, 4) gives Atan(4 / 3), about 53°;
                        ' (-3, 4) falls in the y2 > 0, x2 < 0 branch and gets PI1 added, about
                        ' 127°.
                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ' ptPoint(2) is never assigned in this method, so it keeps the 0 it got at
                        ' declaration.
                        ptPoint(0) = ox
                        ptPoint(1) = oy
                        ' AddText creates the text unrotated at ptPoint, and Rotate then turns
                        ' it about that same point. The insertion point therefore has to be
                        ' final before this call, because the rotation pivots on it.
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                        '寸法起点、終点に丸を描く
                        ptCenter(0) = bx
                        ptCenter(1) = by
                        ptCenter(2) = 0

                        ' Small circles of radius sTextH / 3 mark both ends of the dimension
                        ' (about 66.7 with sTextH 200).
                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = dx
                        ptCenter(1) = dy
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)
                    End If

                    ' Formula notes are written for every row i whenever MinAngPnt2(j) has a
                    ' non-zero X, regardless of Dsd_i. A row with several entries therefore
                    ' writes the same note more than once at the same point.
                    If bCalcul = True And bKanwa2 = True Then

                        ' A zero X in MinAngPnt2(j) marks an index with no note position, the same
                        ' empty-slot rule used for the line arrays.
                        If MinAngPnt2(j).ptX <> 0 Then

                            ' MinAng2(j) is printed inside the note with at most one decimal.
                            dAng = MinAng2(j)
                            ' The value after "=" is dDist (dKanwDst2_3(j)) converted to
                            ' metres: 2500 prints as "2.5" under "#.###". The max{…} part is
                            ' text only, and nothing here evaluates it against dAng.
                            OutStrTmpr = "d" & CStr(j + 1) & ":max{2.5,3*(1-0.000068*" & Format(dAng, "##0.#") & "\u+00b2)}=" & Format(dDist / 1000, "#.###")
                            ' The note starts one character width to the right of MinAngPnt2(j).
                            ox = MinAngPnt2(j).ptX + siTxtTypeW / iScale
                            ' The three notes for one index stack below MinAngPnt2(j) at 5/4,
                            ' 10/4 and 15/4 text heights. With sTextH 200 and iScale 1 that is
                            ' 250, 500 and 750 below, and they start one character width to
                            ' the right.
                            oy = MinAngPnt2(j).ptY - siTxtTypeH / iScale * (5 / 4)

                            ptPoint(0) = ox
                            ptPoint(1) = oy

                            ' Notes are added without Rotate, so they are always horizontal.
                            MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH)

                        End If
                    End If

                    ' The second distance is drawn like the first, but it starts 2.5 text
                    ' heights back along the centre line so the two dimensions do not overlap.
                    ' With sTextH 200 the shift is 500.
                    dDist = dKanwDst2_5(j)

                    ' The shift runs against the AxisToUnitC vector of the centre line,
                    ' measured from the midpoint bx, by set above.
                    dPosX = bx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * -1 * siTxtTypeH / iScale * (10 / 4)
                    dPosY = by + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * -1 * siTxtTypeH / iScale * (10 / 4)

                    ' The second offset runs along the same right normal as the first, but from
                    ' the shifted start.
                    dx2 = dPosX + MyCal.NormalVectorRC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX * dDist
                    dy2 = dPosY + MyCal.NormalVectorRC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY * dDist

                    ' The conditions match the first dimension, so either both dimensions of a
                    ' pair are drawn or neither is.
                    If (bRikakDstWrite = True) And (dSiz > 500) And (i = Dsd_i) Then

                        '寸法線書く
                        ptFrom(0) = dPosX
                        ptFrom(1) = dPosY
                        ptFrom(2) = 0

                        ptTo(0) = dx2
                        ptTo(1) = dy2
                        ptTo(2) = 0

                        ' The second dimension line runs from the shifted start to its far end,
                        ' parallel to the first.
                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ' The ticks of the second dimension cross its far end (dx2, dy2) and its
                        ' start (dPosX, dPosY), reaching 500 each way along the centre-line
                        ' direction.
                        ex1 = dx2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey1 = dy2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex2 = dx2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey2 = dy2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ex3 = dPosX + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey3 = dPosY + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex4 = dPosX + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey4 = dPosY + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ptFrom(0) = ex1
                        ptFrom(1) = ey1
                        ptFrom(2) = 0

                        ptTo(0) = ex2
                        ptTo(1) = ey2
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ptFrom(0) = ex3
                        ptFrom(1) = ey3
                        ptFrom(2) = 0

                        ptTo(0) = ex4
                        ptTo(1) = ey4
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        '寸法値書く
                        OutStrTmpr2 = Format(dDist, "#,###")
                        ' The prefix follows bKanwa2, as it does for the first dimension of this
                        ' pair.
                        If bKanwa2 = True Then
                            OutStrTmpr = "d" & (j + 1).ToString & ":" & OutStrTmpr2
                        Else
                            OutStrTmpr = OutStrTmpr2
                        End If

                        ' The text direction is taken from this second dimension line itself,
                        ' with the same flip and angle rules as the first.
                        x2 = dx2 - dPosX
                        y2 = dy2 - dPosY

                        ' As before, the label starts at the middle of the dimension line before
                        ' the flip shift.
                        ox2 = (dPosX + dx2) / 2
                        oy2 = (dPosY + dy2) / 2

                        ll4 = MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2).amtX
                        nn4 = MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2)).amtY

                        ' When dKanwDst2_3(j) and dKanwDst2_5(j) have the same sign, both
                        ' dimension lines point the same way. They then take the same branch here,
                        ' and their labels share one rotation.
                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                            oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                            oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ' The label goes to ox2, oy2, while ox, oy still holds the first label's
                        ' point.
                        ptPoint(0) = ox2
                        ptPoint(1) = oy2
                        ' The value is rotated about ox2, oy2, in the same way as the first value.
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                        '寸法起点、終点に丸を描く
                        ptCenter(0) = dPosX
                        ptCenter(1) = dPosY
                        ptCenter(2) = 0

                        ' Circles again mark both ends, here at the shifted start and at the far
                        ' end.
                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = dx2
                        ptCenter(1) = dy2
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)
                    End If

                    ' This note also needs MinAngPnt2(j) and goes one row below the first note.
                    If bCalcul = True And bKanwa2 = True Then

                        If MinAngPnt2(j).ptX <> 0 Then

                            dAng = MinAng2(j)
                            ' This note shows dKanwDst2_5(j) in metres. The max{ 4 , 5 …} form
                            ' is text only, as with the note above.
                            OutStrTmpr = "d" & CStr(j + 1) & ":max{ 4 ,5*(1-0.000068*" & Format(dAng, "##0.#") & "\u+00b2)}=" & Format(dDist / 1000, "#.###")
                            ' It has the same left edge as the first note and sits 10/4 text
                            ' heights below the point (500 with sTextH 200).
                            ox = MinAngPnt2(j).ptX + siTxtTypeW / iScale
                            oy = MinAngPnt2(j).ptY - siTxtTypeH / iScale * (10 / 4)

                            ptPoint(0) = ox
                            ptPoint(1) = oy

                            MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH)

                        End If

                    End If

                    ' The height note is written only when iKnwBldng is 2, and it is set one
                    ' line below the two distance notes.
                    If bCalcul = True And bKanwa2 = True And iKnwBldng = 2 Then

                        ' dDist still holds dKanwDst2_5(j) from above, so the height formula uses
                        ' that distance.
                        If MinAngPnt2(j).ptX <> 0 Then

                            ' A low building height under 5 uses the +5 form of the note and
                            ' the calculation; 5 or more uses the +10 form. The text and the
                            ' value of dHeight must change together in each branch.
                            If sLowBldH < 5 Then

                                ' The ratio test runs on the unrounded values and comes before
                                ' the zero test. A ratio above 1 would make the square root
                                ' negative, so that case prints N/A instead of evaluating the
                                ' formula. When stMinLng(j) is 0 the ratio is 0, the first
                                ' test fails, and the second branch prints N/A with a blank
                                ' numerator.
                                If ((stMinLng(j) / 1000) / (dDist / 1000)) ^ 2 > 1 Then
                                    ' The N/A branches clear dHeight but do not print it. Example:
                                    ' stMinLng 5000 and dDist 4000 give a ratio of 1.25, which
                                    ' squares to 1.5625, so this N/A text is written.
                                    dHeight = 0
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+5+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                ElseIf stMinLng(j) = 0 Then
                                    ' Double division does not raise on zero. With dDist 0, a
                                    ' nonzero stMinLng gives an infinite ratio and the N/A above.
                                    ' When both are 0 the ratio is NaN, which fails the > 1 test
                                    ' and reaches this branch.
                                    dHeight = 0
                                    ' The numerator is left blank in this text.
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+5+5√{1-(  /" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                Else
                                    ' The metre values are rounded to three decimals by Format
                                    ' and read back with Val, so the result uses the same
                                    ' figures printed in the note. The extra / 1000 on both
                                    ' sides cancels in the ratio. Example: sLowBldH 3,
                                    ' stMinLng 2000 and dDist 4000 give a ratio of 0.5. That
                                    ' yields 3 + 5 + 5 × √0.75 = 12.330, shown as "12.33" by
                                    ' "##0.0##".
                                    dHeight = sLowBldH + 5 + 5 * Sqrt(1 - ((Val(Format((stMinLng(j) / 1000), "##0.###")) / 1000) / (Val(Format((dDist / 1000), "##0.###")) / 1000)) ^ 2)
                                    ' The result is printed with "##0.0##", so it shows at least
                                    ' one and at most three decimals.
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+5+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=" & Format(dHeight, "##0.0##")
                                End If
                            Else

                                If ((stMinLng(j) / 1000) / (dDist / 1000)) ^ 2 > 1 Then
                                    dHeight = 0
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+10+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                ElseIf stMinLng(j) = 0 Then
                                    dHeight = 0
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+10+5√{1-(  /" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                Else
                                    ' Example of the +10 form: sLowBldH 6, stMinLng 3000 and dDist
                                    ' 5000 give a ratio of 0.6 and √0.64 = 0.8, so the result is 6
                                    ' + 10 + 4 = 20, printed as "20.0".
                                    dHeight = sLowBldH + 10 + 5 * Sqrt(1 - ((Val(Format((stMinLng(j) / 1000), "##0.###")) / 1000) / (Val(Format((dDist / 1000), "##0.###")) / 1000)) ^ 2)
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+10+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=" & Format(dHeight, "##0.0##")
                                End If
                            End If

                            ' The height note sits 15/4 text heights below MinAngPnt2(j), under
                            ' the two distance notes.
                            ox = MinAngPnt2(j).ptX + siTxtTypeW / iScale
                            oy = MinAngPnt2(j).ptY - siTxtTypeH / iScale * (15 / 4)

                            ptPoint(0) = ox
                            ptPoint(1) = oy

                            ' Like the other notes, it is added in the current linetype without
                            ' rotation.
                            MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH)

                        End If
                    End If
                End If

                ' The first-side set is drawn in RinchiMode 0 and 1. In RinchiMode 1 the
                ' centre line itself and the second-side set above are not drawn.
                If RinchiMode = 0 Or RinchiMode = 1 Then
                    '懐切寸法
                    dDist = dKanwDst1_3(j)

                    ' The midpoint is recomputed here because in RinchiMode 1 the block above
                    ' did not run. In mode 0 it gives the same midpoint again.
                    bx = (fromX + toX) / 2
                    by = (fromY + toY) / 2

                    ' This side uses NormalVectorLC, where the second set used NormalVectorRC,
                    ' so the two sets of dimensions are drawn on opposite sides of the centre
                    ' line.
                    dx = bx + MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX * dDist
                    dy = by + MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY * dDist

                    ' This gate does not test RinchiMode, so in RinchiMode 1 the first-side
                    ' dimensions are drawn even though the centre line is not.
                    If (bRikakDstWrite = True) And (dSiz > 500) And (i = Dsd_i) Then

                        '寸法線書く
                        ptFrom(0) = bx
                        ptFrom(1) = by
                        ptFrom(2) = 0

                        ptTo(0) = dx
                        ptTo(1) = dy
                        ptTo(2) = 0

                        ' The dimension runs from the midpoint to the left-hand point. Example:
                        ' (0, 0)-(10000, 0) with dDist 3000 ends at (5000, 3000).
                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ex1 = dx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey1 = dy + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex2 = dx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey2 = dy + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ex3 = bx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey3 = by + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex4 = bx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey4 = by + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ptFrom(0) = ex1
                        ptFrom(1) = ey1
                        ptFrom(2) = 0

                        ptTo(0) = ex2
                        ptTo(1) = ey2
                        ptTo(2) = 0

                        ' This tick crosses the far end of the first-side dimension, 1000 long in
                        ' total when the direction vector has length 1.
                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ptFrom(0) = ex3
                        ptFrom(1) = ey3
                        ptFrom(2) = 0

                        ptTo(0) = ex4
                        ptTo(1) = ey4
                        ptTo(2) = 0

                        ' This tick crosses the start of the dimension, on the centre line.
                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        '寸法値書く
                        OutStrTmpr2 = Format(dDist, "#,###")
                        ' The prefix here follows bKanwa1, and the second set's prefix
                        ' followed bKanwa2.
                        If bKanwa1 = True Then
                            OutStrTmpr = "d" & (j + 1).ToString & ":" & OutStrTmpr2
                        Else
                            OutStrTmpr = OutStrTmpr2
                        End If

                        ' The label direction is the first-side dimension itself, which points to
                        ' the left of the centre line.
                        x2 = dx - bx
                        y2 = dy - by

                        ox = (bx + dx) / 2
                        oy = (by + dy) / 2

                        ll4 = MyCal.AxisToUnitC(bx, by, dx, dy).amtX
                        nn4 = MyCal.AxisToUnitC(bx, by, dx, dy).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(bx, by, dx, dy)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(bx, by, dx, dy)).amtY

                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                            oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            ' The threshold is the same 1.0001 used elsewhere. Example: a
                            ' dimension along (1, −3) has ratio 3 and is turned round to (−1, 3),
                            ' about 108°.
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                            oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = ox
                        ptPoint(1) = oy
                        ' Like the other dimension values, this text is rotated about its own
                        ' insertion point.
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                        '寸法起点、終点に丸を描く
                        ptCenter(0) = bx
                        ptCenter(1) = by
                        ptCenter(2) = 0

                        ' This circle marks the dimension start, which lies on the centre line.
                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = dx
                        ptCenter(1) = dy
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)
                    End If

                    ' This note block depends on bKanwa1, not on RinchiMode, so it also runs in
                    ' RinchiMode 1.
                    If bCalcul = True And bKanwa1 = True Then

                        ' A zero X in MinAngPnt1(j) skips the note, as MinAngPnt2 does on the
                        ' other side.
                        If MinAngPnt1(j).ptX <> 0 Then

                            dAng = MinAng1(j)
                            ' This note shows dKanwDst1_3(j) in metres at MinAngPnt1(j); the
                            ' formula part is text only.
                            OutStrTmpr = "d" & CStr(j + 1) & ":max{2.5,3*(1-0.000068*" & Format(dAng, "##0.#") & "\u+00b2)}=" & Format(dDist / 1000, "#.###")
                            ' The positions match the second-side notes but are anchored at
                            ' MinAngPnt1(j).
                            ox = MinAngPnt1(j).ptX + siTxtTypeW / iScale
                            oy = MinAngPnt1(j).ptY - siTxtTypeH / iScale * (5 / 4)

                            ptPoint(0) = ox
                            ptPoint(1) = oy

                            MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH)

                        End If
                    End If

                    ' As with the second set, this dimension starts 2.5 text heights back
                    ' along the centre line.
                    dDist = dKanwDst1_5(j)

                    dPosX = bx + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * -1 * siTxtTypeH / iScale * (10 / 4)
                    dPosY = by + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * -1 * siTxtTypeH / iScale * (10 / 4)

                    ' The second first-side dimension also runs along the left normal, from the
                    ' point shifted back along the centre line.
                    dx2 = dPosX + MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX * dDist
                    dy2 = dPosY + MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY * dDist

                    ' The gate is the same as for the first dimension of this side, so the two are
                    ' drawn together or not at all.
                    If (bRikakDstWrite = True) And (dSiz > 500) And (i = Dsd_i) Then

                        '寸法線書く
                        ptFrom(0) = dPosX
                        ptFrom(1) = dPosY
                        ptFrom(2) = 0

                        ptTo(0) = dx2
                        ptTo(1) = dy2
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ex1 = dx2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey1 = dy2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex2 = dx2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey2 = dy2 + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ex3 = dPosX + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500
                        ey3 = dPosY + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500

                        ex4 = dPosX + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX * 500 * -1
                        ey4 = dPosY + MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY * 500 * -1

                        ptFrom(0) = ex1
                        ptFrom(1) = ey1
                        ptFrom(2) = 0

                        ptTo(0) = ex2
                        ptTo(1) = ey2
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ptFrom(0) = ex3
                        ptFrom(1) = ey3
                        ptFrom(2) = 0

                        ptTo(0) = ex4
                        ptTo(1) = ey4
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        '寸法値書く
                        OutStrTmpr2 = Format(dDist, "#,###")
                        ' The prefix follows bKanwa1 for this dimension as well.
                        If bKanwa1 = True Then
                            OutStrTmpr = "d" & (j + 1).ToString & ":" & OutStrTmpr2
                        Else
                            OutStrTmpr = OutStrTmpr2
                        End If

                        x2 = dx2 - dPosX
                        y2 = dy2 - dPosY

                        ' This is the midpoint of the second first-side dimension line, before the
                        ' flip shift.
                        ox2 = (dPosX + dx2) / 2
                        oy2 = (dPosY + dy2) / 2

                        ll4 = MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2).amtX
                        nn4 = MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(dPosX, dPosY, dx2, dy2)).amtY

                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                            oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf x2 < 0 And y2 >= 0 Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            ox2 = ox2 + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                            oy2 = oy2 + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = ox2
                        ptPoint(1) = oy2
                        ' The second first-side value is placed at ox2, oy2.
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                        '寸法起点、終点に丸を描く
                        ptCenter(0) = dPosX
                        ptCenter(1) = dPosY
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = dx2
                        ptCenter(1) = dy2
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)
                    End If

                    ' This second first-side note depends on the same bKanwa1 and bCalcul flags.
                    If bCalcul = True And bKanwa1 = True Then

                        If MinAngPnt1(j).ptX <> 0 Then

                            dAng = MinAng1(j)
                            ' This note shows dKanwDst1_5(j) in metres; the formula part is
                            ' text only.
                            OutStrTmpr = "d" & CStr(j + 1) & ":max{ 4 ,5*(1-0.000068*" & Format(dAng, "##0.#") & "\u+00b2)}=" & Format(dDist / 1000, "#.###")
                            ox = MinAngPnt1(j).ptX + siTxtTypeW / iScale
                            ' The note is 10/4 text heights below MinAngPnt1(j), one row under the
                            ' first note.
                            oy = MinAngPnt1(j).ptY - siTxtTypeH / iScale * (10 / 4)

                            ptPoint(0) = ox
                            ptPoint(1) = oy

                            MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH)

                        End If
                    End If

                    ' The first-side height note is written only when iKnwBldng is 1, so at
                    ' most one side carries a height note.
                    If bCalcul = True And bKanwa1 = True And iKnwBldng = 1 Then

                        ' dDist now holds dKanwDst1_5(j), so the first-side height uses that
                        ' distance.
                        If MinAngPnt1(j).ptX <> 0 Then

                            If sLowBldH < 5 Then

                                ' Example: stMinLng 4500 with dDist 4000 gives a ratio of 1.125,
                                ' which squares to about 1.27, so the note shows N/A.
                                If ((stMinLng(j) / 1000) / (dDist / 1000)) ^ 2 > 1 Then
                                    dHeight = 0
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+5+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                ElseIf stMinLng(j) = 0 Then
                                    dHeight = 0
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+5+5√{1-(  /" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                Else
                                    ' Example of the +5 form: sLowBldH 4, stMinLng 3000 and dDist
                                    ' 5000 give 4 + 5 + 5 × 0.8 = 13, printed as "13.0".
                                    dHeight = sLowBldH + 5 + 5 * Sqrt(1 - ((Val(Format((stMinLng(j) / 1000), "##0.###")) / 1000) / (Val(Format((dDist / 1000), "##0.###")) / 1000)) ^ 2)
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+5+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=" & Format(dHeight, "##0.0##")
                                End If
                            Else

                                ' With sLowBldH at 5 or more, the +10 text and formula are used,
                                ' as on the other side.
                                If ((stMinLng(j) / 1000) / (dDist / 1000)) ^ 2 > 1 Then
                                    dHeight = 0
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+10+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                ElseIf stMinLng(j) = 0 Then
                                    dHeight = 0
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+10+5√{1-(  /" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=N/A（延焼範囲外）"
                                Else
                                    ' Rounding by Format and Val happens before the division.
                                    ' Example: stMinLng 1234.4 is used as 1.234.
                                    dHeight = sLowBldH + 10 + 5 * Sqrt(1 - ((Val(Format((stMinLng(j) / 1000), "##0.###")) / 1000) / (Val(Format((dDist / 1000), "##0.###")) / 1000)) ^ 2)
                                    OutStrTmpr = "h" & CStr(j + 1) & ":" & Format(sLowBldH, "##0.###") & "+10+5√{1-(" & Format((stMinLng(j) / 1000), "##0.###") & "/" & Format((dDist / 1000), "##0.###") & ")\u+00b2}=" & Format(dHeight, "##0.0##")
                                End If
                            End If

                            ox = MinAngPnt1(j).ptX + siTxtTypeW / iScale

                            ' The note is 15/4 text heights below MinAngPnt1(j), one row under the
                            ' second note.
                            oy = MinAngPnt1(j).ptY - siTxtTypeH / iScale * (15 / 4)

                            ptPoint(0) = ox
                            ptPoint(1) = oy

                            MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH)

                        End If
                    End If
                End If

                ' The centre-line label is drawn only in RinchiMode 0, after both dimension
                ' sets, and it reuses bx and by as its own insertion point.
                If RinchiMode = 0 Then
                    '中心線距離
                    OutStrTmpr = "外壁間中心線 " & CStr(j + 1)

                    ' The label is drawn only if the line is at least 5/4 of the estimated
                    ' label width. With dimensions on, the line must also exceed 18 character
                    ' widths. Example: "外壁間中心線 1" is 8 characters, so with sTextH 200 it needs
                    ' more than 8 × 260 × 5/4 = 2600, and more than 4680 when dimensions are
                    ' on.
                    If dSiz > (Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale * (5 / 4) And ((bRikakDstWrite = False) Or (dSiz > (6 * siTxtTypeW / iScale * 3))) Then

                        If bRikakDstWrite = True Then
                            ' With dimensions on, the label sits at one third of the line
                            ' instead of the midpoint, which keeps it away from the dimensions
                            ' drawn at the midpoint.
                            d = 3 '20250402
                        Else
                            ' Without dimensions, the label is centred on the line.
                            d = 2 '20250402
                        End If

                        ' The label direction is the centre line itself, so the text runs along
                        ' it.
                        x2 = toX - fromX
                        y2 = toY - fromY

                        ' Example: (0, 0)-(9000, 0) gives (4500, 0) with d 2 and (3000, 0) with d
                        ' 3.
                        bx = fromX + (toX - fromX) / d
                        by = fromY + (toY - fromY) / d

                        ' ll4, nn4 and the left normal ar4, v4 come from the centre line and drive
                        ' the flip shifts below.
                        ll4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        nn4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY

                        ' Example: (9000, 0)-(0, 0) has x2 −9000 and y2 0. It falls into the third
                        ' branch with ratio 0, is flipped to point right, and gets angle 0.
                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            ' Labels along a line shift by half the estimated text width,
                            ' where dimension values shift by a quarter. Example: 8 characters
                            ' × 260 gives 2080, so the shift is 1040.
                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            ' A line pointing up and to the right keeps its direction and is
                            ' shifted back by half the label width.
                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ' The label is placed at the shifted bx, by.
                        ptPoint(0) = bx
                        ptPoint(1) = by
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)
                    End If
                End If
            Next
        Next

        ' The minimum-distance lines, construction lines and centre angle arcs are drawn only
        ' in RinchiMode 0.
        If RinchiMode = 0 Then

            '延焼のおそれのある部分
            If iKnwBldng <> -1 Then
                ' UBound is called on stMinLine directly, so the array must be allocated whenever
                ' iKnwBldng is not −1.
                For i = 0 To UBound(stMinLine, 1) Step 1
                    ' Not applies to the whole comparison, so this reads as a non-zero start X
                    ' together with bCalcul on.
                    If Not stMinLine(i).stPoint.ptX = 0 And bCalcul = True Then

                        ' stMinLng(i) below uses the same i, so stMinLng needs an entry for each
                        ' stMinLine row used here.
                        fromX = stMinLine(i).stPoint.ptX
                        fromY = stMinLine(i).stPoint.ptY
                        toX = stMinLine(i).enPoint.ptX
                        toY = stMinLine(i).enPoint.ptY

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        ' The minimum-distance line is drawn in the linetype that was active on
                        ' entry.
                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ptCenter(0) = fromX
                        ptCenter(1) = fromY
                        ptCenter(2) = 0

                        ' Circles mark both ends of the minimum-distance line.
                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = toX
                        ptCenter(1) = toY
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ' The label shows stMinLng(i) with thousands separators and a 1-based
                        ' index, for example "S1:3,200".
                        dDist = stMinLng(i)
                        OutStrTmpr = "S" & CStr(i + 1) & ":" & Format(dDist, "#,###")

                        ' The label direction is the minimum-distance line itself. The label gets
                        ' the quarter-width shift used for dimension values.
                        x2 = toX - fromX
                        y2 = toY - fromY

                        ox = (fromX + toX) / 2
                        oy = (fromY + toY) / 2

                        ll4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        nn4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY

                        ' Example: a line from (0, 3000) to (0, 0) has x2 0 and y2 −3000, so it
                        ' takes this branch and is flipped to point up. The label then reads
                        ' bottom to top at π/2.
                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                            oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 - v4 * sTextH * 0.2
                            Else
                                ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                                oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            ox = ox + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + ar4 * sTextH * 0.2
                            oy = oy + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = ox
                        ptPoint(1) = oy
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)
                    End If
                Next i
            End If

            ' All three construction-line arrays are drawn in HIDDEN, which is set once here
            ' and restored after the third array.
            If bHojoSenWrite = True Then

                With MyCon
                    ' This relies on the trapped selection at the top having found or loaded
                    ' HIDDEN.
                    .ActiveDocument.ActiveLinetype = .ActiveDocument.Linetypes.Item("HIDDEN")
                End With

                '補助線
                iMax = stHojoLine0.GetLength(0) - 1
                ' Like stCenterLine, stHojoLine0 must be allocated, because GetLength is called
                ' directly.
                jMax = stHojoLine0.GetLength(1) - 1
                For i = 0 To iMax Step 1
                    For j = 0 To jMax Step 1
                        ' As with the centre lines, a zero start X marks an empty slot.
                        If stHojoLine0(i, j).stPoint.ptX = 0 Then
                            Continue For
                        End If

                        fromX = stHojoLine0(i, j).stPoint.ptX
                        fromY = stHojoLine0(i, j).stPoint.ptY
                        toX = stHojoLine0(i, j).enPoint.ptX
                        toY = stHojoLine0(i, j).enPoint.ptY

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        ' This is a plain construction line, with no label or marker added in this
                        ' loop.
                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    Next
                Next

                ' stHojoLine1 uses the same empty-slot rule and is drawn the same way.
                iMax = stHojoLine1.GetLength(0) - 1
                jMax = stHojoLine1.GetLength(1) - 1
                For i = 0 To iMax Step 1
                    For j = 0 To jMax Step 1
                        If stHojoLine1(i, j).stPoint.ptX = 0 Then
                            Continue For
                        End If

                        fromX = stHojoLine1(i, j).stPoint.ptX
                        fromY = stHojoLine1(i, j).stPoint.ptY
                        toX = stHojoLine1(i, j).enPoint.ptX
                        toY = stHojoLine1(i, j).enPoint.ptY

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    Next
                Next

                ' stHojoLine2 follows the same pattern as the two arrays above.
                iMax = stHojoLine2.GetLength(0) - 1
                jMax = stHojoLine2.GetLength(1) - 1
                For i = 0 To iMax Step 1
                    For j = 0 To jMax Step 1
                        If stHojoLine2(i, j).stPoint.ptX = 0 Then
                            Continue For
                        End If

                        fromX = stHojoLine2(i, j).stPoint.ptX
                        fromY = stHojoLine2(i, j).stPoint.ptY
                        toX = stHojoLine2(i, j).enPoint.ptX
                        toY = stHojoLine2(i, j).enPoint.ptY

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    Next
                Next

                With MyCon
                    ' All three arrays are drawn before the linetype goes back, so the restore
                    ' runs once.
                    .ActiveDocument.ActiveLinetype = vntOldLinetype
                End With
            End If

            '中心線補助線のなす角
            If bCntrAnglWrite = True Then

                ' These are the arc radius and the inner end of the tick marks. Example:
                ' sTextH 200 gives keta 3 + 500 = 503 and keta2 3 + 300 = 303, so each tick
                ' runs 200 long.
                keta = CSng((3 + siTxtTypeH * 0.5 * 5) / iScale)
                ' keta2 is the inner end of each tick, and only keta is used as the arc radius.
                keta2 = CSng((3 + siTxtTypeH * 0.5 * 3) / iScale)
                ' Only stHojoLine0 gets angle arcs; stHojoLine1 and stHojoLine2 get none.
                iMax = stHojoLine0.GetLength(0) - 1
                jMax = stHojoLine0.GetLength(1) - 1
                For i = 0 To iMax Step 1
                    For j = 0 To jMax Step 1
                        ' This loop skips a slot only when both X and Y of the start are 0,
                        ' which is a narrower test than the one used when the same array was
                        ' drawn above.
                        If stHojoLine0(i, j).stPoint.ptX = 0 And stHojoLine0(i, j).stPoint.ptY = 0 Then
                            Continue For
                        End If
                        fromX = stHojoLine0(i, j).stPoint.ptX
                        fromY = stHojoLine0(i, j).stPoint.ptY
                        toX = stHojoLine0(i, j).enPoint.ptX
                        toY = stHojoLine0(i, j).enPoint.ptY
                        ' cx, cy is the start of the construction line, so the arc, the ticks and
                        ' the labels share one centre.
                        cx = stHojoLine0(i, j).stPoint.ptX
                        cy = stHojoLine0(i, j).stPoint.ptY

                        ' dMidAng(i, j) is in radians. The arc spans it on each side of the
                        ' construction line, so the swept angle is twice this value.
                        dHalfAng = dMidAng(i, j)

                        ' PointAngle is the unit direction of the construction line, from start to
                        ' end.
                        PointAngle.ptX = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        PointAngle.ptY = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        ' MyCal.Vector is shared state that the VctRotation calls read, so it
                        ' is set to this line's vector before any of them run.
                        MyCal.Vector.amtX = PointAngle.ptX
                        MyCal.Vector.amtY = PointAngle.ptY

                        ' The half lines give the arc ends, and the quarter lines, rotated by
                        ' half of dHalfAng, give the two label positions.
                        stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, dHalfAng).amtX
                        stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, dHalfAng).amtY

                        ' Turned clockwise, the direction gives stHrfLine1, and turned
                        ' counterclockwise it gives stHrfLine2; these are the two arc ends.
                        ' MyCal.Vector is not changed across the eight rotation calls.
                        stHrfLine2.vctX = MyCal.VctRotationC(MyCal.Vector, dHalfAng).amtX
                        stHrfLine2.vctY = MyCal.VctRotationC(MyCal.Vector, dHalfAng).amtY

                        ' The quarter lines are turned by dHalfAng / 2. Example: dHalfAng π/6
                        ' (30°) puts them 15° each side of the line.
                        stQtrLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, dHalfAng / 2).amtX
                        stQtrLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, dHalfAng / 2).amtY

                        stQtrLine2.vctX = MyCal.VctRotationC(MyCal.Vector, dHalfAng / 2).amtX
                        stQtrLine2.vctY = MyCal.VctRotationC(MyCal.Vector, dHalfAng / 2).amtY

                        ' bx, by lies on the construction line at radius keta and x4, y4 at radius
                        ' keta2; they are the outer and inner ends of the middle tick.
                        bx = cx + keta * PointAngle.ptX
                        by = cy + keta * PointAngle.ptY
                        x4 = cx + keta2 * PointAngle.ptX
                        y4 = cy + keta2 * PointAngle.ptY

                        ' A vertical line is taken as π/2 up and 3π/2 down.
                        If toX - fromX = 0 Then
                            ' For a vertical line, the direction is taken from the sign of the Y
                            ' change: π/2 or 3π/2.
                            If toY < fromY Then
                                bAng1 = PI1 / 2 + PI1
                            Else
                                bAng1 = PI1 / 2
                            End If
                        ElseIf toX - fromX > 0 Then
                            ' For a rightward line, Atan already gives the direction, between −π/2
                            ' and π/2.
                            bAng1 = Atan((toY - fromY) / (toX - fromX))
                        Else
                            ' For a leftward line, π is added. Example: direction (−1, 1) gives
                            ' Atan(−1) = −π/4, and adding π gives 3π/4.
                            bAng1 = Atan((toY - fromY) / (toX - fromX)) + PI1
                        End If

                        ' dx, dy is the clockwise arc end at radius keta, and x5, y5 is the inner
                        ' end of its tick.
                        dx = cx + keta * stHrfLine1.vctX
                        dy = cy + keta * stHrfLine1.vctY

                        x5 = cx + keta2 * stHrfLine1.vctX
                        y5 = cy + keta2 * stHrfLine1.vctY

                        ' ox, oy is the counterclockwise arc end, and x6, y6 is the inner end of
                        ' its tick.
                        ox = cx + keta * stHrfLine2.vctX
                        oy = cy + keta * stHrfLine2.vctY

                        x6 = cx + keta2 * stHrfLine2.vctX
                        y6 = cy + keta2 * stHrfLine2.vctY

                        ptCenter(0) = bx
                        ptCenter(1) = by
                        ptCenter(2) = 0

                        ' Circles of radius sTextH / 3 mark the middle of the arc and both its
                        ' ends.
                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = dx
                        ptCenter(1) = dy
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = ox
                        ptCenter(1) = oy
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ' The arc runs counterclockwise from bAng1 − dHalfAng to bAng1 +
                        ' dHalfAng. Example: bAng1 0 and dHalfAng 30° give an arc from -30° to
                        ' 30°.
                        bv1 = bAng1 - dHalfAng
                        bv = bAng1 + dHalfAng

                        ptCenter(0) = fromX
                        ptCenter(1) = fromY
                        ptCenter(2) = 0

                        ' fromX, fromY equals cx, cy here, so the arc passes through bx, by at its
                        ' middle, starts at dx, dy and ends at ox, oy.
                        MyCon.ActiveDocument.ModelSpace.AddArc(ptCenter, keta, bv1, bv)

                        ' The first label goes to the clockwise quarter point on the arc.
                        dPosX = cx + keta * stQtrLine1.vctX
                        dPosY = cy + keta * stQtrLine1.vctY

                        ' x2, y2 is the radial direction from the centre to the label point, and
                        ' it sets the text angle.
                        x2 = dPosX - cx
                        y2 = dPosY - cy

                        ll4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtX
                        nn4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtY

                        ' Both halves of the arc carry the same label, dHalfAng in degrees with
                        ' one decimal.
                        OutStrTmpr = Format(MyCal.RadToDeg(dHalfAng), "###.#") & "°"

                        ' keta4 is a quarter of one character width (65 with sTextH 200). It
                        ' nudges the label outward along the quarter line before it is moved
                        ' half a text height sideways.
                        keta4 = siTxtTypeW / 2 / iScale / 2

                        ' Moving keta4 outward along the radius puts the label just outside the
                        ' arc. Example: sTextH 200 gives keta4 65, which moves the point from
                        ' radius 503 to 568.
                        dPosX = dPosX + ll4 * keta4
                        dPosY = dPosY + nn4 * keta4
                        ' MyCal.Vector is reused for the radial direction. The rotations that
                        ' needed the construction-line direction have already run.
                        MyCal.Vector.amtX = ll4
                        MyCal.Vector.amtY = nn4
                        ar1 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                        v1 = MyCal.NormalVectorRC(MyCal.Vector).amtY

                        ' The point moves half a text height (100 with sTextH 200) to the right of
                        ' the radius.
                        dPosX = dPosX + ar1 * siTxtTypeH / 2 / iScale
                        dPosY = dPosY + v1 * siTxtTypeH / 2 / iScale

                        ' No flip runs before this angle block, so the text angle is the full
                        ' radial direction. Example: a radius pointing to (−1, 0) rotates the
                        ' label by π.
                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = dPosX
                        ptPoint(1) = dPosY
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                        ' The second label goes to the counterclockwise quarter point and is
                        ' placed the same way.
                        dPosX = cx + keta * stQtrLine2.vctX
                        dPosY = cy + keta * stQtrLine2.vctY

                        x2 = dPosX - cx
                        y2 = dPosY - cy

                        ll4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtX
                        nn4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtY

                        ' Both labels carry the same text, because each half of the arc spans
                        ' dHalfAng.
                        OutStrTmpr = Format(MyCal.RadToDeg(dHalfAng), "###.#") & "°"

                        keta4 = siTxtTypeW / 2 / iScale / 2

                        dPosX = dPosX + ll4 * keta4
                        dPosY = dPosY + nn4 * keta4
                        MyCal.Vector.amtX = ll4
                        MyCal.Vector.amtY = nn4
                        ar1 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                        v1 = MyCal.NormalVectorRC(MyCal.Vector).amtY

                        dPosX = dPosX + ar1 * siTxtTypeH / 2 / iScale
                        dPosY = dPosY + v1 * siTxtTypeH / 2 / iScale

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = dPosX
                        ptPoint(1) = dPosY
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                        ' These are the three tick lines from radius keta2 out to keta, along
                        ' the construction line and along both arc ends.
                        ptFrom(0) = bx
                        ' This tick runs along the construction line from radius keta in to keta2.
                        ptFrom(1) = by
                        ptFrom(2) = 0

                        ptTo(0) = x4
                        ptTo(1) = y4
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ' This tick runs along the clockwise arc end.
                        ptFrom(0) = dx
                        ptFrom(1) = dy
                        ptFrom(2) = 0

                        ptTo(0) = x5
                        ptTo(1) = y5
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ' This tick runs along the counterclockwise arc end.
                        ptFrom(0) = ox
                        ptFrom(1) = oy
                        ptFrom(2) = 0

                        ptTo(0) = x6
                        ptTo(1) = y6
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    Next
                Next

            End If
        End If

        ' The stLineER3 and stLineER5 spread lines, with their corner arcs, are drawn only in
        ' RinchiMode 0.
        If RinchiMode = 0 Then

            ' An unallocated array skips the whole first-floor block, including its corner
            ' arcs.
            If stLineER3 Is Nothing Then
            Else

                ' Every stLineER3 entry is drawn; this loop has no empty-slot test.
                For i = 0 To UBound(stLineER3, 1) Step 1

                    fromX = stLineER3(i).stPoint.ptX
                    fromY = stLineER3(i).stPoint.ptY
                    toX = stLineER3(i).enPoint.ptX
                    toY = stLineER3(i).enPoint.ptY

                    ptFrom(0) = fromX
                    ptFrom(1) = fromY
                    ptFrom(2) = 0

                    ptTo(0) = toX
                    ptTo(1) = toY
                    ptTo(2) = 0

                    ' Spread lines are added in the linetype active on entry.
                    MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    ' The label has 8 characters, so the same length rule as the centre-line
                    ' label applies: with sTextH 200 the line must exceed 2600, or 4680 with
                    ' dimensions on.
                    OutStrTmpr = "1階の延焼ライン"

                    ' dSiz is recomputed for each spread-line segment and replaces the centre-line
                    ' value.
                    dSiz = Sqrt((fromX - toX) ^ 2 + (fromY - toY) ^ 2)

                    ' Example: with sTextH 200 and dimensions off, a 3000 segment passes the 2600
                    ' limit and is labelled, and a 2000 segment is not.
                    If dSiz > (Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale * (5 / 4) And ((bRikakDstWrite = False) Or (dSiz > (6 * siTxtTypeW / iScale * 3))) Then

                        If bRikakDstWrite = True Then
                            d = 3
                        Else
                            d = 2
                        End If

                        x2 = toX - fromX
                        y2 = toY - fromY

                        ' Example: (0, 0)-(6000, 6000) with d 2 gives (3000, 3000) before the
                        ' shift.
                        bx = fromX + (toX - fromX) / d
                        by = fromY + (toY - fromY) / d

                        ll4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        nn4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY

                        ' Example: a segment with direction (−4000, −4000) is flipped to (4000,
                        ' 4000), so its label reads at 45°.
                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = bx
                        ptPoint(1) = by
                        ' The label text is the same for every segment, so its width and the
                        ' length limit stay the same throughout the loop.
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                    End If

                Next i

                '外壁間中心線の角に円弧を描く
                If (bEdgeArc = True) And (RoupFlg = 0) And (bKanwa2 = False) Then

                    ' sArcR is the radius passed to AddArc. The distances from the corner to the
                    ' two end points are only compared with each other below and do not set the
                    ' radius.
                    sArcR = 3000
                    ' dCnt restarts at 0 for this loop.
                    dCnt = 0
                    ' The loop stops one short of the last segment because each corner pairs
                    ' segment i with segment i + 1. A single segment draws no arc. stLineC
                    ' must have an entry for every i used here, because its end point is the
                    ' arc centre.
                    For i = 0 To UBound(stLineER3, 1) - 1 Step 1

                        bv = 0
                        bv1 = 0

                        ' The arc is centred on the end point of stLineC(i).
                        cx = stLineC(i).enPoint.ptX
                        cy = stLineC(i).enPoint.ptY

                        ' The arc starts at the end of spread-line segment i.
                        fromX = stLineER3(i).enPoint.ptX
                        fromY = stLineER3(i).enPoint.ptY

                        ' The arc ends at the start of segment i + 1.
                        toX = stLineER3(i + 1).stPoint.ptX
                        toY = stLineER3(i + 1).stPoint.ptY

                        ' The two radii must agree within 1 for the arc to be drawn. Example: a
                        ' corner at (0, 0) with ends (3000, 0) and (0, 3000) gives 3000 for both,
                        ' so the corner passes.
                        dRadFrom = Sqrt((cx - fromX) ^ 2 + (cy - fromY) ^ 2)
                        dRadTo = Sqrt((cx - toX) ^ 2 + (cy - toY) ^ 2)

                        ' And binds tighter than Or, so the first two tests together mean the
                        ' two ends coincide within 0.1. Any one of the following also skips
                        ' the arc: either end at the origin (treated as an unset point), or
                        ' the two ends lying at distances from the corner that differ by more
                        ' than 1, so they are not on one circle round cx, cy.
                        If (Abs(fromX - toX) < 0.1) And (Abs(fromY - toY) < 0.1) Or (fromX = 0 And fromY = 0) Or (toX = 0 And toY = 0) Or Abs(dRadFrom - dRadTo) > 1 Then

                        Else

                            ' Directions within 0.1 of vertical or horizontal are taken
                            ' straight from the sign. This keeps Atan away from a division by
                            ' a near-zero difference. If the point sits exactly level with the
                            ' corner in this case, bv stays 0.
                            If Abs(fromX - cx) < 0.1 Then

                                If fromY > cy Then
                                    bv = PI1 * 0.5
                                ElseIf fromY < cy Then
                                    bv = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(fromY - cy) < 0.1 Then

                                If fromX > cx Then
                                    ' A point level with the corner and to its right is at angle
                                    ' 0.
                                    bv = 0
                                ElseIf fromX < cx Then
                                    bv = PI1
                                End If
                            Else

                                ' The absolute arctangent is mapped into 0 to 2π by quadrant.
                                ' Example: a point 1 left and 1 above the corner gives π/4,
                                ' then π − π/4 = 3π/4 (135°). A point 1 right and 1 below
                                ' gives 2π − π/4 = 7π/4 (315°).
                                bv = Abs(Atan((fromY - cy) / (fromX - cx)))

                                If fromX - cx < 0 And fromY - cy >= 0 Then
                                    bv = PI1 - bv
                                ElseIf fromX - cx >= 0 And fromY - cy < 0 Then
                                    bv = PI1 * 2 - bv
                                ElseIf fromX - cx < 0 And fromY - cy < 0 Then
                                    bv = bv + PI1
                                End If
                            End If

                            ' bv1, the end angle, is found the same way from the start of segment
                            ' i + 1.
                            If Abs(toX - cx) < 0.1 Then

                                If toY > cy Then
                                    bv1 = PI1 * 0.5
                                ElseIf toY < cy Then
                                    bv1 = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(toY - cy) < 0.1 Then

                                If toX > cx Then
                                    bv1 = 0
                                ElseIf toX < cx Then
                                    bv1 = PI1
                                End If
                            Else

                                ' Example: a point 3000 right of and 3000 above the corner gives
                                ' π/4, which already lies in the first quadrant and is kept.
                                bv1 = Abs(Atan((toY - cy) / (toX - cx)))

                                If toX - cx < 0 And toY - cy >= 0 Then
                                    bv1 = PI1 - bv1
                                ElseIf toX - cx >= 0 And toY - cy < 0 Then
                                    bv1 = PI1 * 2 - bv1
                                ElseIf toX - cx < 0 And toY - cy < 0 Then
                                    bv1 = bv1 + PI1
                                End If
                            End If

                            ' If both angles came out as exactly 0, no arc is added. bv and
                            ' bv1 are cleared at the top of each pass, so this compares only
                            ' this corner's values.
                            If bv = 0 And bv1 = 0 Then

                            Else

                                ' Example: corner (0, 0), start (3000, 0) and end (0, 3000) give
                                ' bv 0 and bv1 π/2, a quarter arc counterclockwise from the first
                                ' point to the second.
                                ptCenter(0) = cx
                                ptCenter(1) = cy
                                ptCenter(2) = 0

                                ' AddArc sweeps counterclockwise from the start angle to the
                                ' end angle in radians. Here the sweep runs from the end of
                                ' line i round to the start of line i + 1.
                                MyCon.ActiveDocument.ModelSpace.AddArc(ptCenter, sArcR, bv, bv1)

                                dCnt = dCnt + 1
                            End If

                        End If
                    Next i

                End If
            End If

            '外壁後退線離隔距離
            If stLineER5 Is Nothing Then

            Else

                ' As with stLineER3, an unallocated array skips the upper-floor block and its
                ' arcs.
                For i = 0 To UBound(stLineER5, 1) Step 1

                    ' stLineER5 segments are drawn and labelled like stLineER3; only the label
                    ' text and the corner radius differ.
                    fromX = stLineER5(i).stPoint.ptX
                    fromY = stLineER5(i).stPoint.ptY
                    toX = stLineER5(i).enPoint.ptX
                    toY = stLineER5(i).enPoint.ptY

                    ptFrom(0) = fromX
                    ptFrom(1) = fromY
                    ptFrom(2) = 0

                    ptTo(0) = toX
                    ptTo(1) = toY
                    ptTo(2) = 0

                    MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    ' The label has 10 characters, so with sTextH 200 the line must exceed 10
                    ' × 260 × 5/4 = 3250 for it to be drawn.
                    OutStrTmpr = "2階以上の延焼ライン"

                    dSiz = Sqrt((fromX - toX) ^ 2 + (fromY - toY) ^ 2)

                    ' Example: with sTextH 200 and dimensions on, the 10-character label needs a
                    ' segment longer than both 3250 and 4680, so more than 4680.
                    If dSiz > (Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale * (5 / 4) And ((bRikakDstWrite = False) Or (dSiz > (6 * siTxtTypeW / iScale * 3))) Then

                        If bRikakDstWrite = True Then
                            d = 3
                        Else
                            d = 2
                        End If

                        x2 = toX - fromX
                        y2 = toY - fromY

                        bx = fromX + (toX - fromX) / d
                        by = fromY + (toY - fromY) / d

                        ll4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        nn4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY

                        ' Example: (0, 5000)-(0, 0) points straight down, takes this branch and is
                        ' flipped, so the label reads upward along the segment.
                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = bx
                        ptPoint(1) = by
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                    End If
                Next i

                '外壁間中心線の角に円弧を描く
                If (bEdgeArc = True) And (RoupFlg = 0) And (bKanwa2 = False) Then

                    ' The upper-floor corner arcs use radius 5000 and the same stLineC centres.
                    sArcR = 5000
                    dCnt = 0
                    ' stLineC is indexed by the stLineER5 segment number, so it needs an entry for
                    ' every i from 0 to UBound(stLineER5) − 1.
                    For i = 0 To UBound(stLineER5, 1) - 1 Step 1
                        bv = 0
                        bv1 = 0

                        cx = stLineC(i).enPoint.ptX
                        cy = stLineC(i).enPoint.ptY

                        fromX = stLineER5(i).enPoint.ptX
                        fromY = stLineER5(i).enPoint.ptY

                        toX = stLineER5(i + 1).stPoint.ptX
                        toY = stLineER5(i + 1).stPoint.ptY

                        dRadFrom = Sqrt((cx - fromX) ^ 2 + (cy - fromY) ^ 2)
                        dRadTo = Sqrt((cx - toX) ^ 2 + (cy - toY) ^ 2)

                        If (Abs(fromX - toX) < 0.1) And (Abs(fromY - toY) < 0.1) Or (fromX = 0 And fromY = 0) Or (toX = 0 And toY = 0) Or Abs(dRadFrom - dRadTo) > 1 Then

                        Else

                            If Abs(fromX - cx) < 0.1 Then

                                If fromY > cy Then
                                    bv = (PI1 * 0.5)
                                ElseIf fromY < cy Then
                                    bv = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(fromY - cy) < 0.1 Then

                                If fromX > cx Then
                                    bv = 0
                                ElseIf fromX < cx Then
                                    bv = PI1
                                End If
                            Else

                                bv = Abs(Atan((fromY - cy) / (fromX - cx)))

                                If fromX - cx < 0 And fromY - cy >= 0 Then
                                    bv = PI1 - bv
                                ElseIf fromX - cx >= 0 And fromY - cy < 0 Then
                                    bv = PI1 * 2 - bv
                                ElseIf fromX - cx < 0 And fromY - cy < 0 Then
                                    bv = bv + PI1
                                End If
                            End If

                            If Abs(toX - cx) < 0.1 Then
                                If toY > cy Then
                                    bv1 = PI1 * 0.5
                                ElseIf toY < cy Then
                                    bv1 = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(toY - cy) < 0.1 Then

                                If toX > cx Then
                                    bv1 = 0
                                ElseIf toX < cx Then
                                    bv1 = PI1
                                End If
                            Else

                                bv1 = Abs(Atan((toY - cy) / (toX - cx)))

                                If toX - cx < 0 And toY - cy >= 0 Then
                                    bv1 = PI1 - bv1
                                ElseIf toX - cx >= 0 And toY - cy < 0 Then
                                    bv1 = PI1 * 2 - bv1
                                ElseIf toX - cx < 0 And toY - cy < 0 Then
                                    bv1 = bv1 + PI1
                                End If
                            End If

                            ' As in the first-floor loop, a pair of zero angles adds nothing, and
                            ' dCnt stays as it was.
                            If bv = 0 And bv1 = 0 Then

                            Else
                                ptCenter(0) = cx
                                ptCenter(1) = cy
                                ptCenter(2) = 0

                                ' The arc runs counterclockwise from the end of segment i to the
                                ' start of segment i + 1, as the first-floor arcs do.
                                MyCon.ActiveDocument.ModelSpace.AddArc(ptCenter, sArcR, bv, bv1)

                                dCnt = dCnt + 1
                            End If

                        End If
                    Next i

                End If

            End If
        End If

        ' The first-side spread lines are drawn in RinchiMode 0 and 1, mirroring the stLineER3
        ' and stLineER5 blocks.
        If RinchiMode = 0 Or RinchiMode = 1 Then

            '外壁後退線離隔不足距離
            If stLineEL3 Is Nothing Then

            Else
                ' stLineEL3 segments are drawn and labelled exactly like stLineER3.
                For i = 0 To UBound(stLineEL3, 1) Step 1

                    fromX = stLineEL3(i).stPoint.ptX
                    fromY = stLineEL3(i).stPoint.ptY
                    toX = stLineEL3(i).enPoint.ptX
                    toY = stLineEL3(i).enPoint.ptY

                    ptFrom(0) = fromX
                    ptFrom(1) = fromY
                    ptFrom(2) = 0

                    ptTo(0) = toX
                    ptTo(1) = toY
                    ptTo(2) = 0

                    MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    OutStrTmpr = "1階の延焼ライン"

                    dSiz = Sqrt((fromX - toX) ^ 2 + (fromY - toY) ^ 2)

                    ' Example: sTextH 150 makes siTxtTypeW 195, so the 8-character label needs a
                    ' segment longer than 1950, or longer than 3510 with dimensions on.
                    If dSiz > (Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale * (5 / 4) And ((bRikakDstWrite = False) Or (dSiz > (6 * siTxtTypeW / iScale * 3))) Then

                        If bRikakDstWrite = True Then
                            d = 3
                        Else
                            d = 2
                        End If

                        x2 = toX - fromX
                        y2 = toY - fromY

                        bx = fromX + (toX - fromX) / d
                        by = fromY + (toY - fromY) / d

                        ll4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        nn4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY

                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = bx
                        ptPoint(1) = by
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                    End If

                Next i

                '外壁間中心線の角に円弧を描く
                If (bEdgeArc = True) And (RoupFlg = 0) And (bKanwa1 = False) Then

                    ' The EL3 corner arcs also use radius 3000 but are gated on bKanwa1 instead of
                    ' bKanwa2.
                    sArcR = 3000
                    dCnt = 0
                    ' As above, each arc pairs segment i with i + 1, and stLineC supplies the
                    ' centre.
                    For i = 0 To UBound(stLineEL3, 1) - 1 Step 1

                        ' The centres come from the same stLineC entries as the ER3 arcs.
                        cx = stLineC(i).enPoint.ptX
                        cy = stLineC(i).enPoint.ptY

                        fromX = stLineEL3(i).enPoint.ptX
                        fromY = stLineEL3(i).enPoint.ptY

                        toX = stLineEL3(i + 1).stPoint.ptX
                        toY = stLineEL3(i + 1).stPoint.ptY

                        dRadFrom = Sqrt((cx - fromX) ^ 2 + (cy - fromY) ^ 2)
                        dRadTo = Sqrt((cx - toX) ^ 2 + (cy - toY) ^ 2)

                        If (Abs(fromX - toX) < 0.1) And (Abs(fromY - toY) < 0.1) Or (fromX = 0 And fromY = 0) Or (toX = 0 And toY = 0) Or Abs(dRadFrom - dRadTo) > 1 Then

                        Else

                            ' bv is the angle of the end of segment i about the corner, found as
                            ' in the ER3 loop.
                            If Abs(fromX - cx) < 0.1 Then

                                If fromY > cy Then
                                    bv = PI1 * 0.5
                                ElseIf fromY < cy Then
                                    bv = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(fromY - cy) < 0.1 Then

                                If fromX > cx Then
                                    bv = 0
                                ElseIf fromX < cx Then
                                    bv = PI1
                                End If
                            Else

                                bv = Abs(Atan((fromY - cy) / (fromX - cx)))

                                If fromX - cx < 0 And fromY - cy >= 0 Then
                                    bv = PI1 - bv
                                ElseIf fromX - cx >= 0 And fromY - cy < 0 Then
                                    bv = PI1 * 2 - bv
                                ElseIf fromX - cx < 0 And fromY - cy < 0 Then
                                    bv = bv + PI1
                                End If
                            End If

                            If Abs(toX - cx) < 0.1 Then

                                If toY > cy Then
                                    bv1 = PI1 * 0.5
                                ElseIf toY < cy Then
                                    bv1 = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(toY - cy) < 0.1 Then

                                If toX > cx Then
                                    bv1 = 0
                                ElseIf toX < cx Then
                                    bv1 = PI1
                                End If
                            Else

                                bv1 = Abs(Atan((toY - cy) / (toX - cx)))

                                If toX - cx < 0 And toY - cy >= 0 Then
                                    bv1 = PI1 - bv1
                                ElseIf toX - cx >= 0 And toY - cy < 0 Then
                                    bv1 = PI1 * 2 - bv1
                                ElseIf toX - cx < 0 And toY - cy < 0 Then
                                    bv1 = bv1 + PI1
                                End If
                            End If

                            ' No test for both angles being 0 runs here, so every corner that
                            ' passes the skip test gets an arc. Example: bv 0 and bv1 π/2 give an
                            ' arc from π/2 counterclockwise round to 0, three quarters of a
                            ' circle, where the ER3 loop draws the quarter from 0 to π/2.
                            ptCenter(0) = cx
                            ptCenter(1) = cy
                            ptCenter(2) = 0

                            ' The start and end angles are swapped compared with the stLineER3
                            ' and stLineER5 arcs. AutoCAD sweeps counterclockwise from the
                            ' first angle, so the order decides which of the two arcs between
                            ' the same points is drawn.
                            MyCon.ActiveDocument.ModelSpace.AddArc(ptCenter, sArcR, bv1, bv)

                            dCnt = dCnt + 1
                        End If
                    Next i

                End If

            End If

            If stLineEL5 Is Nothing Then

            Else

                ' stLineEL5 is handled like stLineER5.
                For i = 0 To UBound(stLineEL5, 1) Step 1

                    fromX = stLineEL5(i).stPoint.ptX
                    fromY = stLineEL5(i).stPoint.ptY
                    toX = stLineEL5(i).enPoint.ptX
                    toY = stLineEL5(i).enPoint.ptY

                    ptFrom(0) = fromX
                    ptFrom(1) = fromY
                    ptFrom(2) = 0

                    ptTo(0) = toX
                    ptTo(1) = toY
                    ptTo(2) = 0

                    MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                    OutStrTmpr = "2階以上の延焼ライン"

                    dSiz = Sqrt((fromX - toX) ^ 2 + (fromY - toY) ^ 2)

                    If dSiz > (Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale * (5 / 4) And ((bRikakDstWrite = False) Or (dSiz > (6 * siTxtTypeW / iScale * 3))) Then

                        If bRikakDstWrite = True Then
                            d = 3
                        Else
                            d = 2
                        End If

                        x2 = toX - fromX
                        y2 = toY - fromY

                        bx = fromX + (toX - fromX) / d
                        by = fromY + (toY - fromY) / d

                        ll4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        nn4 = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(fromX, fromY, toX, toY)).amtY

                        If x2 <= 0 And y2 < 0 Then

                            x2 = x2 * -1
                            y2 = y2 * -1

                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                        ElseIf x2 > 0 And y2 < 0 Then
                            If Abs(y2 / x2) > 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        ElseIf (x2 < 0 And y2 >= 0) Then
                            If Abs(y2 / x2) < 1.0001 Then

                                x2 = x2 * -1
                                y2 = y2 * -1

                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 - v4 * sTextH * 0.2
                            Else
                                bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                                by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                            End If
                        Else
                            bx = bx + ll4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + ar4 * sTextH * 0.2
                            by = by + nn4 * ((Len(OutStrTmpr.ToString) * siTxtTypeW) / iScale) / 2 * -1 + v4 * sTextH * 0.2
                        End If

                        ' Here the insertion point is set before the angle is computed. The order
                        ' does not matter, because the angle block does not touch ptPoint.
                        ptPoint(0) = bx
                        ptPoint(1) = by

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)

                    End If

                Next i

                '外壁間中心線の角に円弧を描く
                If (bEdgeArc = True) And (RoupFlg = 0) And (bKanwa1 = False) Then

                    sArcR = 5000
                    dCnt = 0
                    ' This mirrors the stLineEL3 corner arcs with radius 5000 and the same
                    ' swapped start and end order.
                    For i = 0 To UBound(stLineEL5, 1) - 1 Step 1

                        cx = stLineC(i).enPoint.ptX
                        cy = stLineC(i).enPoint.ptY

                        ' These are the ends of segments i and i + 1, with the same skip rule and
                        ' angle steps as the EL3 loop.
                        fromX = stLineEL5(i).enPoint.ptX
                        fromY = stLineEL5(i).enPoint.ptY

                        toX = stLineEL5(i + 1).stPoint.ptX
                        toY = stLineEL5(i + 1).stPoint.ptY

                        dRadFrom = Sqrt((cx - fromX) ^ 2 + (cy - fromY) ^ 2)
                        dRadTo = Sqrt((cx - toX) ^ 2 + (cy - toY) ^ 2)

                        If (Abs(fromX - toX) < 0.1) And (Abs(fromY - toY) < 0.1) Or (fromX = 0 And fromY = 0) Or (toX = 0 And toY = 0) Or Abs(dRadFrom - dRadTo) > 1 Then

                        Else

                            If Abs(fromX - cx) < 0.1 Then

                                If fromY > cy Then
                                    bv = PI1 * 0.5
                                ElseIf fromY < cy Then
                                    bv = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(fromY - cy) < 0.1 Then

                                If fromX > cx Then
                                    bv = 0
                                ElseIf fromX < cx Then
                                    bv = PI1
                                End If
                            Else

                                bv = Abs(Atan((fromY - cy) / (fromX - cx)))

                                If fromX - cx < 0 And fromY - cy >= 0 Then
                                    bv = PI1 - bv
                                ElseIf fromX - cx >= 0 And fromY - cy < 0 Then
                                    bv = PI1 * 2 - bv
                                ElseIf fromX - cx < 0 And fromY - cy < 0 Then
                                    bv = bv + PI1
                                End If
                            End If

                            If Abs(toX - cx) < 0.1 Then

                                If toY > cy Then
                                    bv1 = PI1 * 0.5
                                ElseIf toY < cy Then
                                    bv1 = PI1 * 0.5 + PI1
                                End If
                            ElseIf Abs(toY - cy) < 0.1 Then

                                If toX > cx Then
                                    bv1 = 0
                                ElseIf toX < cx Then
                                    bv1 = PI1
                                End If
                            Else

                                bv1 = Abs(Atan((toY - cy) / (toX - cx)))

                                If toX - cx < 0 And toY - cy >= 0 Then
                                    bv1 = PI1 - bv1
                                ElseIf toX - cx >= 0 And toY - cy < 0 Then
                                    bv1 = PI1 * 2 - bv1
                                ElseIf toX - cx < 0 And toY - cy < 0 Then
                                    bv1 = bv1 + PI1
                                End If

                            End If

                            ptCenter(0) = cx
                            ptCenter(1) = cy
                            ptCenter(2) = 0

                            ' Example: bv 3π/2 and bv1 π give an arc counterclockwise from π to
                            ' 3π/2, a quarter circle.
                            MyCon.ActiveDocument.ModelSpace.AddArc(ptCenter, sArcR, bv1, bv)

                            dCnt = dCnt + 1

                        End If
                    Next i

                End If

            End If
        End If

        If RinchiMode = 0 Or RinchiMode = 1 Then
            ' The angle construction for the first side needs both bKanwa1 and bCalcul. Like
            ' the other two-dimensional arrays, stKanwaHojo1 must be allocated because
            ' GetLength is called on it directly.
            If bKanwa1 And bCalcul Then

                ' keta, the arc radius and marker distance, is recomputed here, so this block does
                ' not depend on the bCntrAnglWrite block having run. With sTextH 200 it is 503.
                keta = CSng((3 + siTxtTypeH * 0.5 * 5) / iScale)
                ' The empty-slot test below reads HojoLineC, not pnt.
                iMax = stKanwaHojo1.GetLength(0) - 1
                jMax = stKanwaHojo1.GetLength(1) - 1
                For i = 0 To iMax Step 1
                    For j = 0 To jMax Step 1
                        ' A slot is empty when the HojoLineC start is at the origin.
                        If stKanwaHojo1(i, j).HojoLineC.stPoint.ptX = 0 And stKanwaHojo1(i, j).HojoLineC.stPoint.ptY = 0 Then
                            Continue For
                        End If

                        ' cx, cy is pnt, the point that the markers and the label are measured
                        ' from.
                        cx = stKanwaHojo1(i, j).pnt.ptX
                        cy = stKanwaHojo1(i, j).pnt.ptY

                        ' HojoLineC is read first; its direction gives bAng1 and the first marker.
                        fromX = stKanwaHojo1(i, j).HojoLineC.stPoint.ptX
                        fromY = stKanwaHojo1(i, j).HojoLineC.stPoint.ptY
                        toX = stKanwaHojo1(i, j).HojoLineC.enPoint.ptX
                        toY = stKanwaHojo1(i, j).HojoLineC.enPoint.ptY

                        ' Both construction lines are drawn in HIDDEN, and the original
                        ' linetype comes back before the circles, arc and label.
                        MyCon.ActiveDocument.ActiveLinetype = MyCon.ActiveDocument.Linetypes.Item("HIDDEN")

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        ' HojoLineC is drawn in HIDDEN.
                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ' This is the unit direction of HojoLineC, from start to end.
                        PointAngle.ptX = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        PointAngle.ptY = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        MyCal.Vector.amtX = PointAngle.ptX
                        MyCal.Vector.amtY = PointAngle.ptY

                        ' Marker points sit keta from pnt along each line; the circles drawn
                        ' below mark where the arc meets them.
                        bx = cx + keta * PointAngle.ptX
                        by = cy + keta * PointAngle.ptY

                        ' The direction of HojoLineC is brought into the range 0 to 2π so the
                        ' two angles can be compared by subtraction. Example: a direction of
                        ' (1, -1) gives Atan(-1) + 2π = 7π/4.
                        If toX - fromX = 0 Then
                            If toY > fromY Then
                                bAng1 = PI1 / 2
                            Else
                                bAng1 = PI1 / 2 + PI1
                            End If
                        ElseIf toX - fromX > 0 Then
                            ' A rightward line that rises or is level keeps Atan as it is, between
                            ' 0 and π/2.
                            If toY >= fromY Then
                                bAng1 = Atan((toY - fromY) / (toX - fromX))
                            Else
                                bAng1 = Atan((toY - fromY) / (toX - fromX)) + PI1 * 2
                            End If
                        Else
                            ' A leftward line gets π added, giving a value between π/2 and 3π/2.
                            ' Example: (−1, −1) gives π/4 + π = 5π/4.
                            bAng1 = Atan((toY - fromY) / (toX - fromX)) + PI1
                        End If

                        ' From here on, fromX and the other three describe HojoLineT, whose start
                        ' later becomes the arc centre.
                        fromX = stKanwaHojo1(i, j).HojoLineT.stPoint.ptX
                        fromY = stKanwaHojo1(i, j).HojoLineT.stPoint.ptY
                        toX = stKanwaHojo1(i, j).HojoLineT.enPoint.ptX
                        toY = stKanwaHojo1(i, j).HojoLineT.enPoint.ptY

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        ' The restore comes after HojoLineT, so the circles, the arc and the label
                        ' use the linetype active on entry.
                        MyCon.ActiveDocument.ActiveLinetype = vntOldLinetype

                        ' This is the unit direction of HojoLineT, which becomes the vector that
                        ' the half-angle rotation turns.
                        PointAngle2.ptX = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        PointAngle2.ptY = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        MyCal.Vector.amtX = PointAngle2.ptX
                        MyCal.Vector.amtY = PointAngle2.ptY

                        ' dx, dy is the second marker, keta from pnt along HojoLineT.
                        dx = cx + keta * PointAngle2.ptX
                        dy = cy + keta * PointAngle2.ptY

                        ' bAng2 is brought into 0 to 2π in the same way as bAng1.
                        If toX - fromX = 0 Then
                            If toY > fromY Then
                                bAng2 = PI1 / 2
                            Else
                                bAng2 = PI1 / 2 + PI1
                            End If
                        ElseIf toX - fromX > 0 Then
                            If toY >= fromY Then
                                bAng2 = Atan((toY - fromY) / (toX - fromX))
                            Else
                                bAng2 = Atan((toY - fromY) / (toX - fromX)) + PI1 * 2
                            End If
                        Else
                            bAng2 = Atan((toY - fromY) / (toX - fromX)) + PI1
                        End If

                        ptCenter(0) = bx
                        ptCenter(1) = by
                        ptCenter(2) = 0

                        ' Circles mark the two marker points on the lines.
                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = dx
                        ptCenter(1) = dy
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ' The arc between the two lines always takes the side no wider than π.
                        ' If the gap between the angles is over π, the arc starts from the
                        ' larger angle and wraps through 0. Example: bAng1 350° and bAng2 10°
                        ' give a gap of 340°, so the arc runs counterclockwise from 350° to
                        ' 10° and spans 20°. Equal angles match neither branch.
                        If bAng1 - bAng2 > 0 Then
                            ' Example: bAng1 350° and bAng2 10° take this branch. Rotating
                            ' clockwise by (10° − 350°) / 2 − 180° = −350° turns the 10° HojoLineT
                            ' direction to 0°, the middle of the arc from 350° to 10°.
                            If bAng1 - bAng2 > PI1 Then
                                bv = bAng1
                                bv1 = bAng2
                                ' At this point MyCal.Vector holds the HojoLineT direction set
                                ' a few lines above. stHrfLine1 is that vector passed through
                                ' VctRotationWC or VctRotationC with half of bv1 − bv. The
                                ' angle label is placed keta along the result, so the
                                ' MyCal.Vector assignment must stay ahead of this block.
                                stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtX
                                stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtY
                            Else
                                ' Example: bAng1 50° and bAng2 10° give a 40° gap. The arc runs
                                ' from 10° to 50°, and HojoLineT turned counterclockwise by 20°
                                ' points to 30°, its middle.
                                bv = bAng2
                                bv1 = bAng1
                                stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2).amtX
                                stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2).amtY
                            End If
                        ElseIf bAng2 - bAng1 > 0 Then
                            ' This mirrors the wrap case above. Example: bAng1 10° and bAng2 350°
                            ' give an arc from 350° to 10°, and VctRotationC by −350° turns the
                            ' 350° direction to 0°.
                            If bAng2 - bAng1 > PI1 Then
                                bv = bAng2
                                bv1 = bAng1
                                stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtX
                                stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtY
                            Else
                                ' Example: bAng1 10° and bAng2 50° give an arc from 10° to 50°,
                                ' and HojoLineT turned clockwise by 20° points to 30°.
                                bv = bAng1
                                bv1 = bAng2
                                stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2).amtX
                                stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2).amtY
                            End If
                        End If

                        ptCenter(0) = fromX
                        ptCenter(1) = fromY
                        ptCenter(2) = 0

                        ' The arc is centred on the start of HojoLineT. The tick circles and
                        ' the label use pnt (cx, cy), so they line up with the arc only where
                        ' pnt is that start point.
                        MyCon.ActiveDocument.ModelSpace.AddArc(ptCenter, keta, bv, bv1)

                        ' The label point is keta from pnt along the bisector found above.
                        dPosX = cx + keta * stHrfLine1.vctX
                        dPosY = cy + keta * stHrfLine1.vctY

                        ' This is the radial direction of the label point, used for the outward
                        ' nudge and for the text angle.
                        x2 = dPosX - cx
                        y2 = dPosY - cy

                        ll4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtX
                        nn4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtY

                        ' With ang2 at 0 the label shows ang alone. Otherwise it shows ang2
                        ' followed by its supplement in brackets, for example ang2 60 gives
                        ' "60°( 120°)".
                        If stKanwaHojo1(i, j).ang2 = 0 Then
                            ' When ang2 is 0, ang is printed as is, with at most one decimal.
                            OutStrTmpr = Format(stKanwaHojo1(i, j).ang, "###.#") & "°"
                        Else
                            OutStrTmpr = Format(stKanwaHojo1(i, j).ang2, "###.#") & "°( " & Format(180 - stKanwaHojo1(i, j).ang2, "###.#") & "°)"
                        End If

                        keta4 = siTxtTypeW / 2 / iScale / 2

                        ' The label moves keta4 outward along the bisector, then half a text
                        ' height to its right, as on the stHojoLine0 arcs.
                        dPosX = dPosX + ll4 * keta4
                        dPosY = dPosY + nn4 * keta4
                        ' MyCal.Vector is overwritten here for the NormalVectorRC call. Any
                        ' further rotation that needs the HojoLineT direction has to run
                        ' before this line.
                        MyCal.Vector.amtX = ll4
                        MyCal.Vector.amtY = nn4
                        ar1 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                        v1 = MyCal.NormalVectorRC(MyCal.Vector).amtY

                        dPosX = dPosX + ar1 * siTxtTypeH / 2 / iScale
                        dPosY = dPosY + v1 * siTxtTypeH / 2 / iScale

                        ' As on the other angle arcs, no flip runs, so the text angle is the full
                        ' bisector direction.
                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = dPosX
                        ptPoint(1) = dPosY
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)
                    Next
                Next
            End If
        End If

        ' The second-side angle construction is drawn only in RinchiMode 0, with the same
        ' steps as the stKanwaHojo1 block.
        If RinchiMode = 0 Then
            ' The second-side angle construction depends on bKanwa2 and bCalcul.
            If bKanwa2 And bCalcul Then

                keta = CSng((3 + siTxtTypeH * 0.5 * 5) / iScale)
                ' stKanwaHojo2 must be allocated, because GetLength is called on it directly.
                iMax = stKanwaHojo2.GetLength(0) - 1
                jMax = stKanwaHojo2.GetLength(1) - 1
                For i = 0 To iMax Step 1
                    For j = 0 To jMax Step 1
                        If stKanwaHojo2(i, j).HojoLineC.stPoint.ptX = 0 And stKanwaHojo2(i, j).HojoLineC.stPoint.ptY = 0 Then
                            Continue For
                        End If

                        ' pnt again anchors the markers and the label.
                        cx = stKanwaHojo2(i, j).pnt.ptX
                        cy = stKanwaHojo2(i, j).pnt.ptY

                        fromX = stKanwaHojo2(i, j).HojoLineC.stPoint.ptX
                        fromY = stKanwaHojo2(i, j).HojoLineC.stPoint.ptY
                        toX = stKanwaHojo2(i, j).HojoLineC.enPoint.ptX
                        toY = stKanwaHojo2(i, j).HojoLineC.enPoint.ptY

                        ' HojoLineC and HojoLineT are both drawn in HIDDEN, and the entry linetype
                        ' comes back after both.
                        MyCon.ActiveDocument.ActiveLinetype = MyCon.ActiveDocument.Linetypes.Item("HIDDEN")

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        PointAngle.ptX = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        PointAngle.ptY = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        MyCal.Vector.amtX = PointAngle.ptX
                        MyCal.Vector.amtY = PointAngle.ptY

                        ' The first marker is keta from pnt along HojoLineC.
                        bx = cx + keta * PointAngle.ptX
                        by = cy + keta * PointAngle.ptY

                        ' bAng1 is the HojoLineC direction in 0 to 2π, as in the first-side block.
                        If toX - fromX = 0 Then
                            If toY > fromY Then
                                bAng1 = PI1 / 2
                            Else
                                bAng1 = PI1 / 2 + PI1
                            End If
                        ElseIf toX - fromX > 0 Then
                            If toY >= fromY Then
                                bAng1 = Atan((toY - fromY) / (toX - fromX))
                            Else
                                bAng1 = Atan((toY - fromY) / (toX - fromX)) + PI1 * 2
                            End If
                        Else
                            bAng1 = Atan((toY - fromY) / (toX - fromX)) + PI1
                        End If

                        ' The HojoLineT start becomes the arc centre below.
                        fromX = stKanwaHojo2(i, j).HojoLineT.stPoint.ptX
                        fromY = stKanwaHojo2(i, j).HojoLineT.stPoint.ptY
                        toX = stKanwaHojo2(i, j).HojoLineT.enPoint.ptX
                        toY = stKanwaHojo2(i, j).HojoLineT.enPoint.ptY

                        ptFrom(0) = fromX
                        ptFrom(1) = fromY
                        ptFrom(2) = 0

                        ptTo(0) = toX
                        ptTo(1) = toY
                        ptTo(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddLine(ptFrom, ptTo)

                        MyCon.ActiveDocument.ActiveLinetype = vntOldLinetype

                        ' PointAngle is reused for HojoLineT. MyCal.Vector therefore again
                        ' holds the HojoLineT direction when the half-angle rotation below
                        ' runs.
                        PointAngle.ptX = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtX
                        PointAngle.ptY = MyCal.AxisToUnitC(fromX, fromY, toX, toY).amtY

                        MyCal.Vector.amtX = PointAngle.ptX
                        MyCal.Vector.amtY = PointAngle.ptY

                        ' The second marker is keta from pnt along HojoLineT.
                        dx = cx + keta * PointAngle.ptX
                        dy = cy + keta * PointAngle.ptY

                        If toX - fromX = 0 Then
                            If toY > fromY Then
                                bAng2 = PI1 / 2
                            Else
                                bAng2 = PI1 / 2 + PI1
                            End If
                        ElseIf toX - fromX > 0 Then
                            If toY >= fromY Then
                                bAng2 = Atan((toY - fromY) / (toX - fromX))
                            Else
                                bAng2 = Atan((toY - fromY) / (toX - fromX)) + PI1 * 2
                            End If
                        Else
                            bAng2 = Atan((toY - fromY) / (toX - fromX)) + PI1
                        End If

                        ptCenter(0) = bx
                        ptCenter(1) = by
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ptCenter(0) = dx
                        ptCenter(1) = dy
                        ptCenter(2) = 0

                        MyCon.ActiveDocument.ModelSpace.AddCircle(ptCenter, sTextH / 3)

                        ' These are the same four cases as in the first-side block. The arc always
                        ' spans the side no wider than π, and the rotation aims stHrfLine1 at its
                        ' middle.
                        If bAng1 - bAng2 > 0 Then
                            If bAng1 - bAng2 > PI1 Then
                                bv = bAng1
                                bv1 = bAng2
                                stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtX
                                stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtY
                            Else
                                bv = bAng2
                                bv1 = bAng1
                                stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2).amtX
                                stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2).amtY
                            End If
                        ElseIf bAng2 - bAng1 > 0 Then
                            If bAng2 - bAng1 > PI1 Then
                                bv = bAng2
                                bv1 = bAng1
                                stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtX
                                stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, (bv1 - bv) / 2 - PI1).amtY
                            Else
                                bv = bAng1
                                bv1 = bAng2
                                stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2).amtX
                                stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, (bv1 - bv) / 2).amtY
                            End If
                        End If

                        ptCenter(0) = fromX
                        ptCenter(1) = fromY
                        ptCenter(2) = 0

                        ' The arc is centred on the HojoLineT start with radius keta and runs
                        ' counterclockwise from bv to bv1.
                        MyCon.ActiveDocument.ModelSpace.AddArc(ptCenter, keta, bv, bv1)

                        ' The label point is keta from pnt along the bisector.
                        dPosX = cx + keta * stHrfLine1.vctX
                        dPosY = cy + keta * stHrfLine1.vctY

                        x2 = dPosX - cx
                        y2 = dPosY - cy

                        ll4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtX
                        nn4 = MyCal.AxisToUnitC(cx, cy, dPosX, dPosY).amtY

                        ar4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtX
                        v4 = MyCal.NormalVectorLC(MyCal.AxisToUnitC(cx, cy, dPosX, dPosY)).amtY

                        ' Example: ang2 45 gives "45°( 135°)".
                        If stKanwaHojo2(i, j).ang2 = 0 Then
                            OutStrTmpr = Format(stKanwaHojo2(i, j).ang, "###.#") & "°"
                        Else
                            OutStrTmpr = Format(stKanwaHojo2(i, j).ang2, "###.#") & "°( " & Format(180 - stKanwaHojo2(i, j).ang2, "###.#") & "°)"
                        End If

                        keta4 = siTxtTypeW / 2 / iScale / 2

                        ' The label gets an outward nudge of keta4 along the bisector before the
                        ' sideways half-height move.
                        dPosX = dPosX + ll4 * keta4
                        dPosY = dPosY + nn4 * keta4
                        MyCal.Vector.amtX = ll4
                        MyCal.Vector.amtY = nn4
                        ar1 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                        v1 = MyCal.NormalVectorRC(MyCal.Vector).amtY

                        dPosX = dPosX + ar1 * siTxtTypeH / 2 / iScale
                        dPosY = dPosY + v1 * siTxtTypeH / 2 / iScale

                        If x2 = 0 And y2 = 0 Then
                            SngAngle = 0
                        ElseIf x2 = 0 And y2 > 0 Then
                            SngAngle = PI1 / 2
                        ElseIf x2 = 0 And y2 < 0 Then
                            SngAngle = PI1 / 2 * -1
                        ElseIf y2 = 0 And x2 > 0 Then
                            SngAngle = 0
                        ElseIf y2 = 0 And x2 < 0 Then
                            SngAngle = PI1
                        Else
                            If (y2 < 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 < 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            ElseIf (y2 > 0 And x2 > 0) Then
                                SngAngle = Atan(y2 / x2)
                            ElseIf (y2 > 0 And x2 < 0) Then
                                SngAngle = Atan(y2 / x2) + PI1
                            Else
                                SngAngle = Atan(y2 / x2) + PI1
                            End If
                        End If

                        ptPoint(0) = dPosX
                        ptPoint(1) = dPosY
                        ' The label is rotated about its insertion point to the bisector angle.
                        MyCon.ActiveDocument.ModelSpace.AddText(OutStrTmpr, ptPoint, sTextH).Rotate(ptPoint, SngAngle)
                    Next
                Next
            End If
        End If

    End Sub

End Class

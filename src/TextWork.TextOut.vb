Imports System.IO
Imports System.Text
Imports System.Math


Partial Public Class TextWork

#Region "JW_CADテキストファイル出力機能"
    '*** テキストファイル出力機能 ***********************************************************************
    Public Sub TextOut()

#Region "テキストファイル出力機能_定数宣言"

        ' i and j are shared by every loop in this method. In the centre-line loop i is the row
        ' and j the wall index. The stMinLine and boundary-line loops use i alone, and the
        ' auxiliary and angle-mark loops use both as indexes into 2-D arrays. Each loop sets them
        ' again at its start, so no value carries from one block to the next.
        Dim i, j As Integer         'ループカウンタ用変数

        Dim bArray() As Double         'jwcadファイルに書き込み用変数
        ReDim bArray(3)

        'ベルトラインテキスト
        Dim KanwLengthTxt1() As String '    ベルトライン上部テキストの内容格納
        ReDim KanwLengthTxt1(9)
        Dim KanwLengthTxt2() As String '    ベルトライン下部テキストの内容格納
        ReDim KanwLengthTxt2(9)
        'テキスト角度
        Dim TextRotePnt2() As Integer
        ReDim TextRotePnt2(9)

        Dim Pi As Double            '   円周率
        ' Atan(1) × 4 is π. Visual Basic names are case-insensitive, so PI further down is this
        ' local, not Math.PI.
        Pi = Atan(1) * 4

        ' Re-read before every write because the array grows by one after each record.
        Dim UboundCnt As Integer    '   格納された行数を取得

        ' These hold the start and end of whichever line is being written, reloaded from each
        ' block's own source array. In the corner-arc loops they are reused: iStLineX/Y hold the
        ' arc centre taken from stLineC, and iEnLineX/Y hold the end of the current boundary
        ' segment.
        Dim iStLineX, iStLineY, iEnLineX, iEnLineY As Double            '線の始点・終点座標
        ' Vertex of an angle mark. It is a reference line's start in the angle marks, and first
        ' the C line's start and then the T line's start in the auxiliary marks. In the auxiliary
        ' marks its last value, T's start, is the arc centre.
        Dim iTextColectX, iTextColectY As Double                        '基準点座標
        ' These first hold the wall midpoint, which is the inner end of the _3 dimensions. In the
        ' label blocks they are overwritten with the half or third point and then shifted, and the
        ' shifted value is the ch anchor that gets written.
        Dim iStLine2b, iStLine2n As Double                              '中心座標
        ' Outer end of a _3 dimension, bDst away from the wall midpoint along NormalVectorRC on
        ' the second side or NormalVectorLC on the first side.
        Dim iStCircleX, iStCircleY As Double                            '中心線の垂直方向の点
        Dim iTextSizeX, iTextSizeY As Double                            'テキスト座標
        Dim iUpTextSizeX, iUpTextSizeY As Double                        'テキスト座標（上部）
        ' Inner end of a _5 dimension: the midpoint moved two text heights against the wall
        ' direction, so the _5 line sits beside the _3 line and not on top of it.
        Dim iUpKanwTxtX, iUpKanwTxtY As Double                          '寸法線の始点
        ' Outer end of a _5 dimension, bDst from iUpKanwTxtX/Y along the same normal the side
        ' uses. Dots are drawn here and at the inner end.
        Dim iCircleX, iCircleY As Double                                '寸法線の終点
        ' Ends of the cross line through the outer end of a dimension, 500 each way along the
        ' wall, so every cross line is 1000 long.
        Dim iSky1X, iSky1Y, iSky2X, iSky2Y As Double                    '天寸法用
        ' Ends of the cross line through the inner end of a dimension, also 500 each way along the
        ' wall direction.
        Dim iLine1Stx, iLine1Sty, iLine2Stx, iLine2Sty As Double        '線寸法用
        ' Start of the next boundary segment. In the corner-arc loops the arc is meant to end
        ' here, and it must be the same distance from the centre as the current segment's end.
        Dim iNextStLineX, iNextStLineY As Double                        '次の線の始点
        ' Length of the line being handled. For centre lines it gates the dimensions (over 500)
        ' and the label fit rule. The boundary-line loops recompute it per segment, so it never
        ' carries a centre-line length into those blocks.
        Dim dCenterLineDst As Double                                    '中心線の長さ
        ' bDst is reused for several values. It holds the _3 distance, then the _5 distance, then
        ' stMinLng(i) in the S-label loop. A formula, height row or dimension reads whichever
        ' value was assigned last, so the order of assignments matters.
        Dim bDst As Double                                              '寸法
        ' Angle printed inside the formula rows, read from MinAng1 or MinAng2 at the wall index
        ' and formatted with at most one decimal.
        Dim bCenterAng As Double                                        '角度
        ' Height printed at the end of an h row. The N/A branches set it to 0 but do not print it,
        ' so only the computed branches show its value.
        Dim bHeight As Double                                           '延焼の高さ
        ' Direction vector written into a ch record after the anchor. It is written as computed,
        ' not scaled to unit length, and the flip blocks may reverse its sign before it is
        ' written.
        Dim iTextSx, iTextSy As Double                                  'テキスト方向
        ' Direction from AxisToUnitC used to shift a text anchor. It is captured before any flip,
        ' so adding it moves the anchor along the original direction and subtracting it moves the
        ' anchor back.
        Dim dx, dy As Double                                            '単位ベクトル
        Dim dtp As Double                                               'テキスト移動量
        ' Divisor 2 or 3 that places a label at the half point or the third point of a line,
        ' measured from its start.
        Dim iType As Double                                             'テキスト位置の分割数
        Dim sKanwaTxt, sKanwaLng As String                              '印字テキスト
        ' Radius of the corner arcs: 3000 for the first-floor boundaries and 5000 for the
        ' upper-floor ones, set again before each corner loop.
        Dim dArcSize As Single                                          '弧の半径
        Dim dStartLng, dEndLng As Double                                '弧の始点・終点までの長さ
        ' Radius of the angle arcs and the inner radius of their ticks, both divided by iScale so
        ' they keep the same printed size at any scale.
        Dim dArcLngAngl, dTickLngAngl As Single                         '角度表示の半径
        ' Angle in radians taken from dMidAng for the reference-line angle marks. The arc covers
        ' dARC on each side of the line.
        Dim dARC As Double                                              '結節角
        ' Directions of the C and T lines in the auxiliary marks, kept in [0, 2π). The
        ' reference-line marks use only dLnPos1, where it lies in [−π/2, 3π/2).
        Dim dLnPos1, dLnPos2 As Double                                  '線の角度
        ' Arc start and end angles. The corner loops fill them in radians and convert them to
        ' degrees before writing. The angle-mark blocks set them in degrees directly, because
        ' every ci record takes degrees.
        Dim dAngMin, dAngMax As Double                                  '弧の角度
        ' Scratch coordinates that each angle block reuses in its own way. In the reference-line
        ' marks 01–12 are dot and tick end points and 13–18 are the label points and their normal.
        ' In the auxiliary marks they hold the dots, the label anchor and the normal.
        Dim dAgl01, dAgl02, dAgl03, dAgl04, dAgl05, dAgl06 As Double    '角度表示用座標
        Dim dAgl07, dAgl08, dAgl09, dAgl10, dAgl11, dAgl12 As Double    '角度表示用座標
        Dim dAgl13, dAgl14, dAgl15, dAgl16, dAgl17, dAgl18 As Double    '角度表示用座標
        ' PGpnt holds the current line's direction in the angle marks, so it survives later
        ' changes to MyCal.Vector. PGpnt2 holds the T line's direction on the first side.
        Dim PGpnt, PGpnt2 As Hairetsu.Point                             '単位ベクトル

#End Region

        ' Rebuilds the JW_CAD text buffer in place. sArrayJ must already hold the file's lines,
        ' and UBound throws if it is Nothing. The shift below moves every line up by one and drops
        ' element 0, so the first buffered line is never written back. With a single line the
        ' array becomes empty.
        UboundCnt = UBound(sArrayJ)                     '格納された行数を取得
        'ヘッダー部*****************************************************************************************************************************
        For i = 0 To UboundCnt - 1                      'ファイル書き込み配列の１動かす
            ' Each line moves one place toward the front, overwriting element 0.
            sArrayJ(i) = sArrayJ(i + 1)                 'ファイル書き込み配列の１動かす
        Next                                            'ファイル書き込み配列の１動かす
        ' After the loop the old last line sits at both UboundCnt − 1 and UboundCnt. Shrinking by
        ' one drops the duplicate and keeps every other line exactly once.
        ReDim Preserve sArrayJ(UboundCnt - 1)           'ヘッダー空白上書き
        'テキスト部*****************************************************************************************************************************
        Dim iTextEndNumber As Integer = 0               'テキストファイルの終了位置格納
        ' Cuts the buffer at the first line starting with "#" and keeps that line as the last
        ' element. If no line starts with "#", iTextEndNumber stays 0 and only the first line
        ' survives.
        UboundCnt = UBound(sArrayJ)                     '格納された行数を取得
        For i = 0 To UboundCnt                          '最終行まで移動
            ' Only the first character is tested, so a "#" later in a line does not end the kept
            ' part.
            If Strings.Left(sArrayJ(i), 1) = "#" Then   '#を見つけ終了
                iTextEndNumber = i                      '  終了位置を記録
                Exit For                                ' for文を終了
            End If                                      'もし#なら
        Next                                            'for文終了


        ' Everything after the first "#" line is dropped here. Any drawing records already in the
        ' file are therefore replaced by the ones written below, not appended to.
        ReDim Preserve sArrayJ(iTextEndNumber)          'データの最終行まで作成
        UboundCnt = UBound(sArrayJ)                     '格納された行数を取得
        ' Index of the cn line, kept as a Double. When used as an array index it is converted to
        ' an integer, which is exact because it only ever holds whole loop values.
        Dim dCnLineNumber As Double = 0                 'テキストファイルの数字格納場所記録
        ' There is no Exit For, so the last "cn" line before the "#" wins. With no "cn" line,
        ' dCnLineNumber stays 0 and element 0 is overwritten with the new cn line.
        For i = 0 To UboundCnt                          '                                          nullまで移動
            If Strings.Left(sArrayJ(i), 2) = "cn" Then  '                                          cnを見つける
                ' Only the index is recorded here. The line itself is replaced after the loop
                ' ends.
                dCnLineNumber = i                       '                                          cnを見つける
            End If                                      'もし####なら
        Next                                            'for文#を最終行とする

        ' The text type is replaced in place; only lines up to the "#" were searched.
        sArrayJ(dCnLineNumber) = "cn" & iCngTxtType     'カレントテキストタイプを変更

        ' The "#" line is overwritten by the layer-group line. A new "#" is written only at the
        ' very end, after all drawing records.
        UboundCnt = UBound(sArrayJ)                     '#を最終行とする
        ' When there was no "#", or "#" was the first line, the array has a single element here.
        ' In that case the cn line just written at index 0 is replaced by this lg line.
        sArrayJ(UboundCnt) = "lg" & sCngLayerG          'レイヤグループを変更

        ' From here on the last element of sArrayJ is always an empty pending slot. Each write
        ' fills UBound and then grows the array by one. Some writes grow the array first and then
        ' fill the old UBound; ReDim Preserve keeps that index, so both orders give the same
        ' result. The closing "#" goes into that slot, so the file gets no trailing blank line.
        ReDim Preserve sArrayJ(UboundCnt + 1)
        ' The ly and lc header records each fill the pending slot, and the array then grows by one
        ' for the next record.
        UboundCnt = UBound(sArrayJ)                     '#を最終行とする
        sArrayJ(UboundCnt) = "ly" & sCngLayerY          'レイヤを変更

        ReDim Preserve sArrayJ(UboundCnt + 1)
        UboundCnt = UBound(sArrayJ)                     '#を最終行とする
        sArrayJ(UboundCnt) = "lc" & iCngLnType          '線色を変更

        ' This grow leaves the empty pending slot that the first drawing record will fill.
        ReDim Preserve sArrayJ(UboundCnt + 1)

        ' The second index j is the wall index. dKanwDst1_3, 1_5, 2_3, 2_5, MinAng1/2,
        ' MinAngPnt1/2 and stMinLng are all read at j, so each needs at least GetLength(1)
        ' entries. Labels number walls as j + 1.
        Dim UboundCnt_i = stCenterLine.GetLength(0) - 1
        ' Both bounds come from GetLength, so every slot of the 2-D array is visited, empty ones
        ' included. The start-X test below is what skips the empty ones.
        Dim UboundCnt_j = stCenterLine.GetLength(1) - 1

        ' Centre lines and their labels are written for every row. The dimension lines are written
        ' only for row Dsd_i, so the dimensions appear once per wall and are not repeated for each
        ' row.
        For i = 0 To UboundCnt_i 'ファイル書き込み配列の１動かす
            For j = 0 To UboundCnt_j
                ' A start X of exactly 0 marks an empty slot. A real line starting on x = 0 is
                ' skipped along with all of its dimensions and labels.
                If stCenterLine(i, j).stPoint.ptX <> 0 Then
                    ' The coordinates are copied into locals so that every calculation for this
                    ' line reads the same values.
                    iStLineX = stCenterLine(i, j).stPoint.ptX
                    iStLineY = stCenterLine(i, j).stPoint.ptY
                    iEnLineX = stCenterLine(i, j).enPoint.ptX
                    iEnLineY = stCenterLine(i, j).enPoint.ptY

                    '中心線の座標書き込み
                    If RinchiMode = 0 Then
                        ' Only RinchiMode 0 writes the centre line itself. In mode 1 only the
                        ' first-side block and its formula rows run for this line.
                        UboundCnt = UBound(sArrayJ)                     '#を最終行とする
                        ' Each centre line is written with line type 6; its dimensions switch to 1.
                        sArrayJ(UboundCnt) = "lt" & 6                   '線種を変更
                        ReDim Preserve sArrayJ(UboundCnt + 1)
                        UboundCnt = UBound(sArrayJ)                     '                                             スペースを１つ大きくする
                        ' A record of four bare numbers (start x and y, then end x and y) is how
                        ' every line in this method is written. ch and ci records carry a keyword
                        ' in front.
                        sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY             '次の行に追加
                        ReDim Preserve sArrayJ(UboundCnt + 1)
                    End If

                    '中心線の長さを求める
                    dCenterLineDst = sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)

                    '間口寸法テキスト外壁印字***********************************************************************************************************************************************
                    If RinchiMode = 0 Then
                        ' Here bDst is the wall's _3 distance. It sets both where the dimension
                        ' ends and the number printed on it.
                        bDst = dKanwDst2_3(j)                       'ベルトライン幅
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        ' The dimension lines and dots switch to line type 1, replacing the type 6
                        ' used for the centre line just written.
                        sArrayJ(UboundCnt) = "lt" & 1
                        ReDim Preserve sArrayJ(UboundCnt + 1)       '                                               スペースを１つ大きくする
                        ' The wall midpoint is the inner end of the _3 dimension. Both sides
                        ' compute it the same way from the same end points.
                        iStLine2b = (iStLineX + iEnLineX) / 2       '                                               中心座標を求める
                        iStLine2n = (iStLineY + iEnLineY) / 2       '                                               中心座標を求める
                        ' Second-side points lie along NormalVectorRC from the wall midpoint, at
                        ' distance bDst. The first-side block uses NormalVectorLC with the
                        ' dKanwDst1 distances.
                        iStCircleX = iStLine2b + MyCal.NormalVectorRC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtX * bDst  '               中心線の垂直方向の点をを求める
                        iStCircleY = iStLine2n + MyCal.NormalVectorRC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtY * bDst  '              中心線の垂直方向の点をを求める
                        ' Dimensions are drawn only when enabled, only for row i = Dsd_i, and only
                        ' for centre lines longer than 500. Shorter lines get no dimension at all.
                        If bRikakDstWrite = True And dCenterLineDst > 500 And i = Dsd_i Then    '理隔の場合 かつ距離が500ｍｍ以上
                            ' The dimension itself runs from the wall midpoint out to the offset
                            ' point iStCircleX/Y.
                            UboundCnt = UBound(sArrayJ)                                         '                                                   スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iStLine2b & " " & iStLine2n & " " & iStCircleX & " " & iStCircleY       '                           次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)                                                                                   'スペースを１つ大きくする
                            ' The outer cross line passes through iStCircleX/Y and runs parallel
                            ' to the wall, from +500 to −500 along its direction.
                            iSky1X = iStCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 '                        中心点より500左の点を出す（天寸法用）
                            iSky1Y = iStCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 '                        中心点より500左の点を出す（天寸法用）
                            iSky2X = iStCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1 '                     中心点より500右の点を出す（天寸法用）
                            iSky2Y = iStCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1 '                     中心点より500右の点を出す（天寸法用）
                            ' The inner cross line passes through the midpoint, so the dimension
                            ' runs between two parallel 1000-long cross lines.
                            iLine1Stx = iStLine2b + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 '                     中心点より500左の点を出す（線寸法用）
                            iLine1Sty = iStLine2n + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 '                     中心点より500左の点を出す（線寸法用）
                            iLine2Stx = iStLine2b + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1 '                 中心点より500右の点を出す（線寸法用）
                            iLine2Sty = iStLine2n + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1 '                 中心点より500右の点を出す（線寸法用）
                            UboundCnt = UBound(sArrayJ)                         '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iSky1X & " " & iSky1Y & " " & iSky2X & " " & iSky2Y        '                                   次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)               '                                                               スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                         '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iLine1Stx & " " & iLine1Sty & " " & iLine2Stx & " " & iLine2Sty '                               次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)               '                                                               スペースを１つ大きくする
                            ' Thousands-grouped: 3000 becomes "3,000", shown as "d1:3,000" when
                            ' bKanwa2 numbers the walls.
                            sKanwaLng = Format(bDst, "#,###")

                            '間口テキストに番号を振る
                            If bKanwa2 = True Then
                                                                                                                                sKanwaTxt = "d" & (j + 1).ToString & ":" & sKanwaLng '                   ラインに書き込むテキスト作成
                            Else
                                ' Without numbering only the grouped value is printed. A distance
                                ' of 0 formats to an empty string under "#,###", so the text has
                                ' no characters and the length shift below is 0.
                                sKanwaTxt = sKanwaLng                                                                '                   ラインに書き込むテキスト作成
                            End If
                            ' The text runs along the dimension line itself, from the wall
                            ' midpoint outward, anchored at its middle.
                            iTextSx = iStCircleX - iStLine2b                                                '                                   テキスト方向を作る
                            iTextSy = iStCircleY - iStLine2n                                                '                                   テキスト方向を作る
                            iTextSizeX = (iStLine2b + iStCircleX) / 2                                   '                                           テキスト座標
                            iTextSizeY = (iStLine2n + iStCircleY) / 2                                   '                                           テキスト座標
                            ' dx and dy come from the unflipped direction. Every branch below
                            ' therefore moves the anchor back, against the final reading
                            ' direction, by a quarter of Len × siTxtTypeW / iScale. For example, 8
                            ' characters at width 3 and iScale 1 shift it by 6.
                            dx = MyCal.AxisToUnitC(iStLine2b, iStLine2n, iStCircleX, iStCircleY).amtX
                            dy = MyCal.AxisToUnitC(iStLine2b, iStLine2n, iStCircleX, iStCircleY).amtY
                            ' Keeps text readable. A direction pointing into the lower-left half
                            ' is flipped, so the final direction lies between -45° and 135°.
                            ' Third-quadrant directions always flip. In the fourth quadrant only
                            ' those steeper than 45° flip, and in the second quadrant only those
                            ' shallower than 45°. The 1.0001 margin sends an exact diagonal to
                            ' -45° from both sides: (1,-1) stays and (-1,1) becomes (1,-1).
                            If iTextSx <= 0 And iTextSy < 0 Then                                            '                                   左に90°文字が向いてるのを90°表示にする
                                ' Straight down lands here and is flipped to straight up. Straight
                                ' left has y equal to 0 and is handled by the third branch
                                ' instead.
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ElseIf iTextSx > 0 And iTextSy < 0 Then
                                ' Fourth quadrant. For example (1, −2) gives a ratio of 2, so it
                                ' flips to (−1, 2). (2, −1) gives 0.5, so it keeps its direction
                                ' and the anchor moves back instead.
                                If Abs(iTextSy / iTextSx) > 1.0001 Then                                     '                                   左に90°文字が向いてるのを90°表示にする
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else                                                                        '                                   左に90°文字が向いてるのを90°表示にする
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If                                                                      '                                   左に90°文字が向いてるのを90°表示にする
                            ElseIf iTextSx < 0 And iTextSy >= 0 Then
                                ' Second quadrant and straight left. (−2, 1) gives a ratio of 0.5
                                ' and becomes (2, −1), and straight left has a ratio of 0 and
                                ' becomes straight right. (−1, 2) gives 2 and keeps its direction.
                                If Abs(iTextSy / iTextSx) < 1.0001 Then                                     '                                   左に90°文字が向いてるのを90°表示にする
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else                                                                        '                                   左に90°文字が向いてるのを90°表示にする
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If                                                                      '                                   左に90°文字が向いてるのを90°表示にする
                            Else                                                                            '
                                ' First-quadrant directions, straight up, straight right and a
                                ' zero vector all reach this branch and keep their direction
                                ' unchanged.
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            End If                                                                          '
                            UboundCnt = UBound(sArrayJ)                     '                                                       スペースを１つ大きくする
                            ' Here the array grows first and the ch record goes into the old
                            ' pending slot. The result is the same as filling first and then
                            ' growing.
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                       スペース増
                            ' ch record: anchor point, direction vector, then the string after a
                            ' double quote.
                            sArrayJ(UboundCnt) = "ch " &          iTextSizeX & " " & iTextSizeY &                       " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                            ' UboundCnt now points at the new pending slot created just above, so
                            ' the first dot fills it.
                            UboundCnt = UBound(sArrayJ)                     'スペースを１つ大きくする
                            ' A full 0–360 arc of radius 2 × siTxtTypeH / 10 / iScale marks each
                            ' end of the dimension. Text height 5 at iScale 1 gives radius 1.
                            sArrayJ(UboundCnt) = "ci " & iStLine2b & " " & iStLine2n & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)           'スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                     'スペースを１つ大きくする
                            ' The second dot marks the outer end of the dimension. Both dots use
                            ' the same radius rule.
                            sArrayJ(UboundCnt) = "ci " & iStCircleX & " " & iStCircleY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)           'スペースを１つ大きくする
                        End If                                              '理隔の場合

                        ' The formula rows need bCalcul and bKanwa2. They do not check
                        ' bRikakDstWrite, the 500 length or Dsd_i, so they are written even where
                        ' the dimension line is not.
                        If bCalcul = True And bKanwa2 = True Then
                            ' A MinAngPnt2(j).ptX of 0 means there is no start point for this
                            ' wall, and no formula row is written.
                            If MinAngPnt2(j).ptX <> 0 Then
                                'A値表示*******************************************************************************************************************************************************
                                bCenterAng = MinAng2(j)
                                ' Only the number after "=" comes from data. It is bDst in metres
                                ' and is not evaluated from the angle. "#.###" drops trailing
                                ' zeros and the leading zero, so 2850 prints "2.85" and 500 prints
                                ' ".5".
                                sKanwaTxt = "d" & (j + 1).ToString & ":max{2.5,3*(1-0.000068*" & Format(bCenterAng, "##0.#") & "^u2)}=" & Format(bDst / 1000, "#.###")
                                ' The formula rows hang off MinAngPnt2(j), one character width to
                                ' the right.
                                iTextSizeX = MinAngPnt2(j).ptX + siTxtTypeW / iScale                           'cb4i = 文字列書き込み場所
                                ' The ch direction written for formula rows is (0, 0). The
                                ' dimension labels instead pass the vector of the line they
                                ' follow.
                                iTextSizeY = MinAngPnt2(j).ptY - siTxtTypeH / iScale * 1.25
                                UboundCnt = UBound(sArrayJ)         'スペースを１つ大きくする
                                ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                                ' As with the other formula rows, the array grows first and the
                                ' text fills the old pending slot.
                                sArrayJ(UboundCnt) = "ch " & iTextSizeX & " " & iTextSizeY & " " & 0 & " " & 0 & " " & Chr(34) & sKanwaTxt

                            End If
                        End If

                        ' From here on bDst holds the _5 distance. The upper-floor formula and the
                        ' height row below both print and use this value, so moving this
                        ' assignment changes them.
                        bDst = dKanwDst2_5(j)                                   '000097 垂直方向の寸法を求める
                        'テキスト座標を求める
                        iUpKanwTxtX = iStLine2b + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * -1 * siTxtTypeH / iScale * 2
                        ' With text height 5 at iScale 1 the start of the _5 dimension sits 10
                        ' against the wall direction from the midpoint.
                        iUpKanwTxtY = iStLine2n + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * -1 * siTxtTypeH / iScale * 2
                        '029005寸法線の終点を求める
                        iCircleX = iUpKanwTxtX + MyCal.NormalVectorRC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtX * bDst
                        ' The _5 dimension therefore runs parallel to the _3 one, offset along the
                        ' wall, and its length is the _5 distance.
                        iCircleY = iUpKanwTxtY + MyCal.NormalVectorRC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtY * bDst
                        ' Same gate as the _3 dimension: enabled, row Dsd_i, and a centre line
                        ' over 500.
                        If bRikakDstWrite = True And dCenterLineDst > 500 And i = Dsd_i Then    '理隔の場合 かつ距離が500ｍｍ以上
                            UboundCnt = UBound(sArrayJ)                                         '                                                   スペースを１つ大きくする
                            ' The _5 dimension line runs from the offset inner point to
                            ' iCircleX/Y.
                            sArrayJ(UboundCnt) = iUpKanwTxtX & " " & iUpKanwTxtY & " " & iCircleX & " " & iCircleY       '                           次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)                                                                                   'スペースを１つ大きくする
                            ' Cross lines through the outer end and through the offset start
                            ' point, as for the _3 dimension.
                            iSky1X = iCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500    '                           中心点より500左の点を出す（天寸法用）
                            iSky1Y = iCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500    '                           中心点より500左の点を出す（天寸法用）
                            iSky2X = iCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1    '                           中心点より500右の点を出す（天寸法用）
                            iSky2Y = iCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1    '                           中心点より500右の点を出す（天寸法用）
                            iLine1Stx = iUpKanwTxtX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500    '                           中心点より500左の点を出す（線寸法用）
                            iLine1Sty = iUpKanwTxtY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500    '                           中心点より500左の点を出す（線寸法用）
                            iLine2Stx = iUpKanwTxtX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1    '                           中心点より500右の点を出す（線寸法用）
                            iLine2Sty = iUpKanwTxtY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1    '                           中心点より500右の点を出す（線寸法用）
                            UboundCnt = UBound(sArrayJ)                             '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iSky1X & " " & iSky1Y & " " & iSky2X & " " & iSky2Y            '                                   次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)                   '                                                               スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                             '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iLine1Stx & " " & iLine1Sty & " " & iLine2Stx & " " & iLine2Sty '                               次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)                   '                                                               スペースを１つ大きくする
                            '１千メートル以下となおい場合
                            sKanwaLng = Format(bDst, "#,###")                   '000198 テキストに使用する関数
                            ' Wall numbering follows bKanwa2 here, as on the _3 label of the same
                            ' side.
                            If bKanwa2 = True Then
                                                                                                                                sKanwaTxt = "d" & (j + 1).ToString & ":" & sKanwaLng '                       ラインに書き込むテキスト作成
                            Else
                                sKanwaTxt = sKanwaLng                                                                '                       ラインに書き込むテキスト作成
                            End If
                            ' Because iCircle is iUpKanwTxt plus the normal times bDst, this
                            ' direction is that normal scaled by bDst. A negative bDst reverses it
                            ' before the flip rules run.
                            iTextSx = iCircleX - iUpKanwTxtX                    '                                                               テキスト方向を作る
                            iTextSy = iCircleY - iUpKanwTxtY                    '                                                               テキスト方向を作る
                            'テキストを書く座標を求める
                            iUpTextSizeX = (iUpKanwTxtX + iCircleX) / 2  '                                                                          テキスト座標
                            iUpTextSizeY = (iUpKanwTxtY + iCircleY) / 2  '                                                                          テキスト座標
                            ' The anchor starts at the middle of the _5 dimension line. The shift
                            ' below uses the direction of that line, not of the wall.
                            dx = MyCal.AxisToUnitC(iUpKanwTxtX, iUpKanwTxtY, iCircleX, iCircleY).amtX
                            dy = MyCal.AxisToUnitC(iUpKanwTxtX, iUpKanwTxtY, iCircleX, iCircleY).amtY
                            ' The flip rules and quarter-length shift are the same as for the _3
                            ' label.
                            If iTextSx <= 0 And iTextSy < 0 Then            '                                                               左に90°文字が向いてるのを90°表示にする
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ElseIf iTextSx > 0 And iTextSy < 0 Then
                                If Abs(iTextSy / iTextSx) > 1.0001 Then     '                                                               左に90°文字が向いてるのを90°表示にする
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else                                        '                                                               左に90°文字が向いてるのを90°表示にする
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If                                      '                                                               左に90°文字が向いてるのを90°表示にする
                            ElseIf iTextSx < 0 And iTextSy >= 0 Then
                                If Abs(iTextSy / iTextSx) < 1.0001 Then     '                                                               左に90°文字が向いてるのを90°表示にする
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else                                        '                                                               左に90°文字が向いてるのを90°表示にする
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If                                      '                                                               左に90°文字が向いてるのを90°表示にする
                            Else                                            '
                                iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            End If                                          '
                            UboundCnt = UBound(sArrayJ)                     '                                                               スペースを１つ大きくする
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                               スペース増
                            ' Text record for the second-side _5 dimension, after the flip and
                            ' shift.
                            sArrayJ(UboundCnt) = "ch " &          iUpTextSizeX & " " & iUpTextSizeY &                       " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                            UboundCnt = UBound(sArrayJ)                     '                                                               スペースを１つ大きくする
                            ' One dot at each end of the _5 dimension, the same size as the _3
                            ' dots.
                            sArrayJ(UboundCnt) = "ci " & iUpKanwTxtX & " " & iUpKanwTxtY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                               スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                     '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = "ci " & iCircleX & " " & iCircleY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                               スペースを１つ大きくする
                        End If



                        ' The second formula row uses the _5 distance, because bDst was reassigned
                        ' above. The gate is the same as for the first row.
                        If bCalcul = True And bKanwa2 = True Then
                            If MinAngPnt2(j).ptX <> 0 Then
                                'A値表示*******************************************************************************************************************************************************
                                bCenterAng = MinAng2(j)
                                '                                           024022
                                sKanwaTxt = "d" & (j + 1).ToString & ":max{ 4 ,5*(1-0.000068*" & Format(bCenterAng, "##0.#") & "^u2)}=" & Format(bDst / 1000, "#.###")
                                '                                           024022
                                iTextSizeX = MinAngPnt2(j).ptX + siTxtTypeW / iScale                           'cb4i = 文字列書き込み場所
                                ' Second row, 2.5 text heights down.
                                iTextSizeY = MinAngPnt2(j).ptY - siTxtTypeH / iScale * 2.5
                                UboundCnt = UBound(sArrayJ)         'スペースを１つ大きくする
                                ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                                ' Text fills the old pending slot after the grow, as in the first
                                ' row.
                                sArrayJ(UboundCnt) = "ch " & iTextSizeX & " " & iTextSizeY & " " & 0 & " " & 0 & " " & Chr(34) & sKanwaTxt
                            End If
                        End If

                        ' The second-side height row needs iKnwBldng = 2; the first side uses 1.
                        If bCalcul = True And bKanwa2 = True And iKnwBldng = 2 Then '間口１あり間口２あり 建物寸法ありの場合 間口側
                            ' The height row reuses the MinAngPnt2(j) anchor of the two formula
                            ' rows, so all three move together.
                            If MinAngPnt2(j).ptX <> 0 Then                          '延焼幅の始まりの座標がある場合
                                ' sLowBldH below 5 adds 5 before the root term; anything else adds
                                ' 10. The printed "+5+5" or "+10+5" must stay in step with the
                                ' value in each branch.
                                If sLowBldH < 5 Then                                '                                                                       軒先の高さが低い建物が優先の場合
                                    ' The out-of-range test runs before the square root. Rounding
                                    ' keeps the order of the two lengths, so a ratio that passes
                                    ' stays at most 1 and Sqrt never gets a negative argument. A
                                    ' bDst of 0 makes the ratio infinite, which fails here, or NaN
                                    ' when stMinLng is also 0, which the next branch catches.
                                    ' Either way the row ends as N/A.
                                    If ((stMinLng(j) / 1000) / (bDst / 1000)) ^ 2 > 1 Then        '２分の１を超えているか                                       ２分の１を超えた場合は０を表示
                                        ' bHeight is reset to 0, but only the N/A text is printed.
                                        bHeight = 0                                     'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        ' The text still shows the full formula, with both lengths
                                        ' converted to metres, followed by N/A in place of a
                                        ' value.
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+5+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    ElseIf stMinLng(j) = 0 Then                                   '０の場合はとりあえす０を表示
                                        bHeight = 0                                         'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        ' The numerator is left blank in the printed formula, and
                                        ' the denominator still shows bDst in metres.
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+5+5" & "" & "√{1-(  /" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    Else
                                        ' Both lengths are rounded to three decimals in metres
                                        ' before the ratio, so the value matches the printed
                                        ' formula. The extra /1000 on each side cancels. Example:
                                        ' stMinLng 2000, bDst 4000 and sLowBldH 3 give 3 + 5 + 5 ×
                                        ' √(1 − 0.25) = 12.330, printed as "12.33".
                                        bHeight = sLowBldH + 5 + ((5) * Sqrt(1 - (Val(Format(stMinLng(j) / 1000, "##0.###")) / 1000 / (Val(Format(bDst / 1000, "##0.###")) / 1000)) ^ 2))
                                        ' "##0.0##" keeps at least one and at most three decimals.
                                        ' A result of 12.330 prints "12.33" and a result of 12
                                        ' prints "12.0".
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+5+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & Format(bHeight, "##0.0##")
                                    End If
                                Else                                                        '延焼の建物高さを１０ｍと比べる
                                    ' Same rounding and N/A rules as the low-building branch, with
                                    ' 10 in place of 5 before the root term.
                                    If ((stMinLng(j) / 1000) / (bDst / 1000)) ^ 2 > 1 Then      '２分の１を超えているか                                       ２分の１を超えた場合は０を表示
                                        bHeight = 0                                         'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+10+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    ElseIf stMinLng(j) = 0 Then                                 '０の場合はとりあえす０を表示
                                        bHeight = 0                                         'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+10+5" & "" & "√{1-(  /" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    Else                                                        '延焼幅から求まる高さと１０メートルの高さを比べて
                                        ' Example: stMinLng 3000, bDst 5000 and sLowBldH 6 give 6
                                        ' + 10 + 5 × √(1 − 0.36) = 20, printed "20.0".
                                        bHeight = sLowBldH + 10 + ((5) * Sqrt(1 - (Val(Format(stMinLng(j) / 1000, "##0.###")) / 1000 / (Val(Format(bDst / 1000, "##0.###")) / 1000)) ^ 2))
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+10+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & Format(bHeight, "##0.0##")
                                    End If         '２分の１を超えているか

                                End If  '建物の高さが５未満の場合
                                ' The row starts one character width to the right of the point,
                                ' like the two formula rows above it.
                                iTextSizeX = MinAngPnt2(j).ptX + siTxtTypeW / iScale                           'cb4i = 文字列書き込み場所
                                ' This is the third text row under the same point. The _3 formula
                                ' sits 1.25 text heights down, the _5 formula 2.5 and this height
                                ' row 3.75, so the three rows stack without overlapping.
                                iTextSizeY = MinAngPnt2(j).ptY - siTxtTypeH / iScale * 3.75
                                UboundCnt = UBound(sArrayJ)         'スペースを１つ大きくする
                                ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                                sArrayJ(UboundCnt) = "ch " & iTextSizeX & " " & iTextSizeY & " " & 0 & " " & 0 & " " & Chr(34) & sKanwaTxt
                            End If
                        End If      '間口１あり間口２あり 建物寸法ありの場合
                    End If

                    ' The first side runs in RinchiMode 0 and 1. It mirrors the second-side block
                    ' above, using NormalVectorLC, bKanwa1, MinAng1 and MinAngPnt1.
                    If RinchiMode = 0 Or RinchiMode = 1 Then
                        ' The first side starts from dKanwDst1_3(j). This replaces the _5 value
                        ' the second-side block left in bDst.
                        bDst = dKanwDst1_3(j)                       'ベルトラインの幅
                        UboundCnt = UBound(sArrayJ)
                        ' Dimension lines and dots that follow use line type 1.
                        sArrayJ(UboundCnt) = "lt" & 1
                        ReDim Preserve sArrayJ(UboundCnt + 1)       '                                               スペースを１つ大きくする
                        ' The midpoint is computed again here, because in RinchiMode 1 the
                        ' second-side block that set it does not run. The value is the same either
                        ' way.
                        iStLine2b = (iStLineX + iEnLineX) / 2     '                                               中心座標を求める
                        iStLine2n = (iStLineY + iEnLineY) / 2       '                                               中心座標を求める
                        '中心線に対する垂直な座標を求める(中心座標+法線ベクトル*ベルトライン幅)
                        iStCircleX = iStLine2b + MyCal.NormalVectorLC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtX * bDst '  中心線の垂直方向の点をを求める
                        iStCircleY = iStLine2n + MyCal.NormalVectorLC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtY * bDst '  中心線の垂直方向の点をを求める
                        ' Same gate: enabled, row Dsd_i, centre line longer than 500.
                        If bRikakDstWrite = True And dCenterLineDst > 500 And i = Dsd_i Then    '理隔の場合 かつ距離が500ｍｍ以上
                            UboundCnt = UBound(sArrayJ)                '                                               スペースを１つ大きくする
                            ' The first-side _3 dimension runs from the midpoint to iStCircleX/Y,
                            ' on the side given by NormalVectorLC.
                            sArrayJ(UboundCnt) = iStLine2b & " " & iStLine2n & " " & iStCircleX & " " & iStCircleY
                            ReDim Preserve sArrayJ(UboundCnt + 1)      '                                               スペースを１つ大きくする
                            ' These cross lines are built exactly as on the second side: the outer
                            ' one through iStCircle, the inner one through the midpoint, each 500
                            ' each way along the wall.
                            iSky1X = iStCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 '中心点より500左の点を出す
                            iSky1Y = iStCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 '中心点より500左の点を出す
                            iSky2X = iStCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1
                            iSky2Y = iStCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1
                            iLine1Stx = iStLine2b + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 '中心点より500左の点を出す
                            iLine1Sty = iStLine2n + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 '中心点より500左の点を出す
                            iLine2Stx = iStLine2b + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1
                            iLine2Sty = iStLine2n + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1
                            UboundCnt = UBound(sArrayJ)                     '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iSky1X & " " & iSky1Y & " " & iSky2X & " " & iSky2Y                            '次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                               スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                     '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iLine1Stx & " " & iLine1Sty & " " & iLine2Stx & " " & iLine2Sty                '次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                               スペースを１つ大きくする
                            ' The value is grouped the same way as on the second side. Numbering
                            ' on this side follows bKanwa1.
                            sKanwaLng = Format(bDst, "#,###")
                            'bDstにフォーマットを設定して、sKanwaLngに書き込む
                            If bKanwa1 = True Then
                                                                                                               sKanwaTxt = "d" & (j + 1).ToString & ":" & sKanwaLng '                                        ラインに書き込むテキスト作成
                            Else
                                sKanwaTxt = sKanwaLng                                                    '                                        ラインに書き込むテキスト作成
                            End If
                            ' The text direction points from the midpoint out along the first-side
                            ' normal.
                            iTextSx = iStCircleX - iStLine2b                                                                        'テキスト方向を作る
                            iTextSy = iStCircleY - iStLine2n                                                                        'テキスト方向を作る
                            iTextSizeX = (iStLine2b + iStCircleX) / 2     '                                                         テキスト座標
                            iTextSizeY = (iStLine2n + iStCircleY) / 2     '                                                         テキスト座標
                            ' This direction is taken before any flip, so the shift below can move
                            ' the anchor back against the reading direction.
                            dx = MyCal.AxisToUnitC(iStLine2b, iStLine2n, iStCircleX, iStCircleY).amtX
                            dy = MyCal.AxisToUnitC(iStLine2b, iStLine2n, iStCircleX, iStCircleY).amtY
                            ' Same readability flip and quarter-length shift as on the second
                            ' side.
                            If iTextSx <= 0 And iTextSy < 0 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ElseIf iTextSx > 0 And iTextSy < 0 Then
                                If Abs(iTextSy / iTextSx) > 1.0001 Then
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If
                            ElseIf iTextSx < 0 And iTextSy >= 0 Then
                                If Abs(iTextSy / iTextSx) < 1.0001 Then
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else
                                    iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If
                            Else
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            End If                                                                                              '完成境界線の最初の幅の印字を行う
                            UboundCnt = UBound(sArrayJ)                                 'スペースを１つ大きくする
                            ReDim Preserve sArrayJ(UboundCnt + 1)                       'スペース増
                            ' Text record for the first-side _3 dimension.
                            sArrayJ(UboundCnt) = "ch " &          iTextSizeX & " " & iTextSizeY &                       " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標()
                            UboundCnt = UBound(sArrayJ)                                 'スペースを１つ大きくする
                            ' One dot at each end of the first-side _3 dimension.
                            sArrayJ(UboundCnt) = "ci " & iStLine2b & " " & iStLine2n & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360        '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                            sArrayJ(UboundCnt) = "ci " & iStCircleX & " " & iStCircleY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360        '中心座標２
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペースを１つ大きくする
                        End If                                              '理隔の場合

                        ' The first-side formula rows need bCalcul and bKanwa1, and anchor at
                        ' MinAngPnt1(j).
                        If bCalcul = True And bKanwa1 = True Then           '計算された場合
                            If MinAngPnt1(j).ptX <> 0 Then                  'ポイントが印刷されるか求める
                                'A値表示
                                bCenterAng = MinAng1(j)
                                ' This is the same formula text as on the second side, with
                                ' MinAng1(j) as the angle and the _3 distance after "=".
                                sKanwaTxt = "d" & (j + 1).ToString & ":max{2.5,3*(1-0.000068*" & Format(bCenterAng, "##0.#") & "^u2)}=" & Format(bDst / 1000, "#.###")
                                ' The text starts one character width right of MinAngPnt1(j).
                                iTextSizeX = MinAngPnt1(j).ptX + siTxtTypeW / iScale                           'cb4i = 文字列書き込み場所
                                ' First row, 1.25 text heights below MinAngPnt1(j).
                                iTextSizeY = MinAngPnt1(j).ptY - siTxtTypeH / iScale * 1.25
                                UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                                ReDim Preserve sArrayJ(UboundCnt + 1)
                                sArrayJ(UboundCnt) = "ch " & iTextSizeX & " " & iTextSizeY & " " & 0 & " " & 0 & " " & Chr(34) & sKanwaTxt
                            End If
                        End If

                        ' bDst switches to dKanwDst1_5 here. The upper-floor formula and the
                        ' first-side height row below use it.
                        bDst = dKanwDst1_5(j)                               'テキストスペース
                        ' Offset two text heights back along the wall, so the _5 dimension clears
                        ' the _3 one.
                        iUpKanwTxtX = iStLine2b + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * -1 * siTxtTypeH / iScale * 2
                        ' With text height 5 at iScale 1 the first-side _5 start sits 10 against
                        ' the wall direction from the midpoint.
                        iUpKanwTxtY = iStLine2n + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * -1 * siTxtTypeH / iScale * 2
                        ' The end is bDst along NormalVectorLC from the offset start, so the line
                        ' lies on the same side as the first-side _3 dimension.
                        iCircleX = iUpKanwTxtX + MyCal.NormalVectorLC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtX * bDst
                        iCircleY = iUpKanwTxtY + MyCal.NormalVectorLC(MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY)).amtY * bDst
                        ' This uses the same gate as every other dimension.
                        If bRikakDstWrite = True And dCenterLineDst > 500 And i = Dsd_i Then    '理隔の場合 かつ距離が500ｍｍ以上
                            UboundCnt = UBound(sArrayJ)
                            ' The first-side _5 dimension line.
                            sArrayJ(UboundCnt) = iUpKanwTxtX & " " & iUpKanwTxtY & " " & iCircleX & " " & iCircleY
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                            iSky1X = iCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500    '    中心点より500左の点を出す
                            iSky1Y = iCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500    '    中心点より500左の点を出す
                            iSky2X = iCircleX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1    '中心点より500右の点を出す
                            iSky2Y = iCircleY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1    '中心点より500右の点を出す
                            iLine1Stx = iUpKanwTxtX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500    '中心点より500左の点を出す
                            iLine1Sty = iUpKanwTxtY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500    '中心点より500左の点を出す
                            iLine2Stx = iUpKanwTxtX + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX * 500 * -1    '中心点より500右の点を出す
                            iLine2Sty = iUpKanwTxtY + MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY * 500 * -1    '中心点より500右の点を出す
                            UboundCnt = UBound(sArrayJ)                     '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iSky1X & " " & iSky1Y & " " & iSky2X & " " & iSky2Y                            '次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                               スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                     '                                                               スペースを１つ大きくする
                            sArrayJ(UboundCnt) = iLine1Stx & " " & iLine1Sty & " " & iLine2Stx & " " & iLine2Sty                '次の行に追加
                            ReDim Preserve sArrayJ(UboundCnt + 1)           '                                                               スペースを１つ大きくする
                            ' The printed number now comes from the _5 distance.
                            sKanwaLng = Format(bDst, "#,###")   '                                                                           数値を文字列へ変換
                            If bKanwa1 = True Then
                                                                                                            sKanwaTxt = "d" & (j + 1).ToString & ":" & sKanwaLng '                                        番号付きのテキスト出力
                            Else
                                sKanwaTxt = sKanwaLng '                                                                         番号無しのテキスト出力
                            End If
                            ' The text follows the _5 dimension line, from its inner end outward.
                            iTextSx = iCircleX - iUpKanwTxtX '                                                                              テキストの向き作成
                            iTextSy = iCircleY - iUpKanwTxtY '                                                                              テキストの向き作成
                            iUpTextSizeX = (iUpKanwTxtX + iCircleX) / 2
                            iUpTextSizeY = (iUpKanwTxtY + iCircleY) / 2
                            ' This direction is taken before the flip, as for every other
                            ' dimension label.
                            dx = MyCal.AxisToUnitC(iUpKanwTxtX, iUpKanwTxtY, iCircleX, iCircleY).amtX
                            dy = MyCal.AxisToUnitC(iUpKanwTxtX, iUpKanwTxtY, iCircleX, iCircleY).amtY

                            ' The flip rules and quarter-length shift match the other dimension
                            ' labels.
                            If iTextSx <= 0 And iTextSy < 0 Then
                                '方向のマイナスを反転する
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                'テキストの中心線上の中心座標に加算をする
                                iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                            ElseIf iTextSx > 0 And iTextSy < 0 Then
                                If Abs(iTextSy / iTextSx) > 1.0001 Then
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If
                            ElseIf iTextSx < 0 And iTextSy >= 0 Then
                                If Abs(iTextSy / iTextSx) < 1.0001 Then
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                Else
                                    iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                    iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                End If
                            Else
                                iUpTextSizeX = iUpTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                iUpTextSizeY = iUpTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            End If
                            UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                            ' Text record for the first-side _5 dimension.
                            sArrayJ(UboundCnt) = "ch " &          iUpTextSizeX & " " & iUpTextSizeY & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                            UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                            ' One dot at each end of the first-side _5 dimension.
                            sArrayJ(UboundCnt) = "ci " & iUpKanwTxtX & " " & iUpKanwTxtY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                            sArrayJ(UboundCnt) = "ci " & iCircleX & " " & iCircleY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペースを１つ大きくする
                        End If                                              '理隔の場合


                        ' The second first-side formula row, using the _5 distance now in bDst.
                        If bCalcul = True And bKanwa1 = True Then           '計算された場合
                            If MinAngPnt1(j).ptX <> 0 Then                  'ポイントが印刷されるか求める
                                'A値表示
                                bCenterAng = MinAng1(j)
                                ' This row prints 4 and 5 where the first row prints 2.5 and 3.
                                ' The value after "=" is the _5 distance in metres, formatted with
                                ' "#.###".
                                sKanwaTxt = "d" & (j + 1).ToString & ":max{ 4 ,5*(1-0.000068*" & Format(bCenterAng, "##0.#") & "^u2)}=" & Format(bDst / 1000, "#.###")
                                iTextSizeX = MinAngPnt1(j).ptX + siTxtTypeW / iScale                           'cb4i = 文字列書き込み場所
                                ' Second row, 2.5 text heights down.
                                iTextSizeY = MinAngPnt1(j).ptY - siTxtTypeH / iScale * 2.5
                                UboundCnt = UBound(sArrayJ)         'スペースを１つ大きくする
                                ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                                sArrayJ(UboundCnt) = "ch " & iTextSizeX & " " & iTextSizeY & " " & 0 & " " & 0 & " " & Chr(34) & sKanwaTxt
                            End If
                        End If


                        ' The first-side height row needs iKnwBldng = 1 and reuses MinAngPnt1(j)
                        ' as its anchor.
                        If bCalcul = True And bKanwa1 = True And iKnwBldng = 1 Then
                            '建物寸法がある場合（延焼の高さの表記に建物寸法の軒先の高さを使用する）
                            If MinAngPnt1(j).ptX <> 0 Then
                                ' A sLowBldH below 5 adds 5 before the root term; any other value
                                ' adds 10. The printed "+5+5" or "+10+5" follows the branch.
                                If sLowBldH < 5 Then
                                    ' Same rule as the second side: the ratio is tested before the
                                    ' root, a zero stMinLng gives N/A, and rounded metres are used
                                    ' in the value.
                                    If ((stMinLng(j) / 1000) / (bDst / 1000)) ^ 2 > 1 Then        '２分の１を超えているか                                       ２分の１を超えた場合は０を表示
                                        bHeight = 0                                     'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+5+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    ElseIf stMinLng(j) = 0 Then                                   '０の場合はとりあえす０を表示
                                        bHeight = 0                                         'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+5+5" & "" & "√{1-(  /" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    Else
                                        ' Example: stMinLng 1500, bDst 3000 and sLowBldH 4 give 4
                                        ' + 5 + 5 × √(1 − 0.25), about 13.330, printed "13.33".
                                        bHeight = sLowBldH + 5 + ((5) * Sqrt(1 - (Val(Format(stMinLng(j) / 1000, "##0.###")) / 1000 / (Val(Format(bDst / 1000, "##0.###")) / 1000)) ^ 2))
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+5+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & Format(bHeight, "##0.0##")
                                    End If
                                Else                                                        '延焼の建物高さを１０ｍと比べる
                                    If ((stMinLng(j) / 1000) / (bDst / 1000)) ^ 2 > 1 Then      '２分の１を超えているか                                       ２分の１を超えた場合は０を表示
                                        bHeight = 0                                         'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+10+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    ElseIf stMinLng(j) = 0 Then                                 '０の場合はとりあえす０を表示
                                        bHeight = 0                                         'ルート内が0の場合は始まりを含むすでに出力してある線の高さを印字
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+10+5" & "" & "√{1-(  /" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & "N/A（延焼範囲外）"
                                    Else                                                        '延焼幅から求まる高さと１０メートルの高さを比べて
                                        ' This is the same calculation with 10 in place of 5
                                        ' before the root term.
                                        bHeight = sLowBldH + 10 + ((5) * Sqrt(1 - (Val(Format(stMinLng(j) / 1000, "##0.###")) / 1000 / (Val(Format(bDst / 1000, "##0.###")) / 1000)) ^ 2))
                                        sKanwaTxt = "h" & (j + 1).ToString & ":" & Format(sLowBldH, "##0.###") & "+10+5" & "" & "√{1-(" & Format(stMinLng(j) / 1000, "##0.###") & "/" & Format(bDst / 1000, "##0.###") & ")^u2}" & "=" & Format(bHeight, "##0.0##")
                                    End If              '２分の１を超えているか
                                End If     '建物の高さが５未満の場合
                                'ポイントが印刷されるか求める
                                iTextSizeX = MinAngPnt1(j).ptX + siTxtTypeW / iScale                           'cb4i = 文字列書き込み場所
                                ' Third row, 3.75 text heights down, below the two formulas.
                                iTextSizeY = MinAngPnt1(j).ptY - siTxtTypeH / iScale * 3.75
                                ' The height row fills the old pending slot after the grow, as the
                                ' formula rows do.
                                UboundCnt = UBound(sArrayJ)     'スペースを１つ大きくする
                                ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                                sArrayJ(UboundCnt) = "ch " & iTextSizeX & " " & iTextSizeY & " " & 0 & " " & 0 & " " & Chr(34) & sKanwaTxt
                            End If
                        End If      '建物寸法がある場合
                    End If

                    ' The centre-line label is written only in RinchiMode 0, matching the centre
                    ' line itself.
                    If RinchiMode = 0 Then
                        ' Len counts characters, so each Japanese character is assumed to be one
                        ' siTxtTypeW wide, the same as a digit. For walls 1 to 9 the text is 8
                        ' characters: at width 3 and iScale 1 the line must be longer than 30.
                        sKanwaTxt = "外壁間中心線 " & (j + 1).ToString
                        ' The label is written only if the line is longer than 1.25 times its
                        ' estimated text length. With dimensions on, it must also be longer than
                        ' 18 character widths (siTxtTypeW × 6 × 3 / iScale), for example 54 at
                        ' width 3 and iScale 1.
                        If dCenterLineDst > Len(sKanwaTxt.ToString) * siTxtTypeW / iScale * 1.25 And (bRikakDstWrite = False Or dCenterLineDst > siTxtTypeW * 6 / iScale * 3) Then
                            ' With dimensions on, the midpoint carries the dimension lines, so the
                            ' label starts at one third of the line instead of one half.
                            If bRikakDstWrite Then
                                ' With dimensions drawn at the midpoint, the label moves to one
                                ' third of the way from the start so that it clears them.
                                iType = 3
                            Else
                                iType = 2
                            End If
                            ' The label follows the line itself, not a normal, so it reads along
                            ' the wall.
                            iTextSx = iEnLineX - iStLineX
                            iTextSy = iEnLineY - iStLineY
                            ' For a line from (0, 0) to (900, 0), iType 2 puts the point at 450
                            ' and iType 3 puts it at 300.
                            iStLine2b = iStLineX + (iEnLineX - iStLineX) / iType
                            iStLine2n = iStLineY + (iEnLineY - iStLineY) / iType
                            ' This direction is taken before the flip and used for the half-length
                            ' shift below.
                            dx = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX
                            dy = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY
                            ' The flip rules are the same as for the dimension labels.
                            If iTextSx <= 0 And iTextSy < 0 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                ' Here the anchor moves back by half the estimated text length
                                ' rather than a quarter, which centres the label on the half or
                                ' third point.
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                ' For example, an 8-character caption at width 3 and iScale 1
                                ' moves 12.
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            ElseIf iTextSx > 0 And iTextSy < 0 Then
                                ' Fourth-quadrant lines steeper than 45° flip; the others keep
                                ' their direction and move back instead.
                                If Abs(iTextSy / iTextSx) > 1.0001 Then
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                    iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                Else
                                    ' The direction is kept and the anchor moves back by half the
                                    ' text length, so the label is centred on the chosen point.
                                    iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                    iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                End If
                            ElseIf iTextSx < 0 And iTextSy >= 0 Then
                                ' Second-quadrant and straight-left lines shallower than 45° flip
                                ' to read left to right.
                                If Abs(iTextSy / iTextSx) < 1.0001 Then
                                    iTextSx = iTextSx * -1
                                    iTextSy = iTextSy * -1
                                    iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                    iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                Else
                                    iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                    iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                End If
                            Else
                                ' First-quadrant, straight-up, straight-right and zero-length
                                ' lines keep their direction.
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                            ' Here the label fills the pending slot first and the array grows
                            ' afterwards, the opposite order to the dimension labels, with the
                            ' same result.
                            UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                            sArrayJ(UboundCnt) = "ch " & iStLine2b & " " & iStLine2n & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                        End If
                    End If

                End If
            Next
        Next

        ' Counts the arcs written in the current corner-arc loop. Each loop resets it to 0 before
        ' it starts.
        Dim iKanwaAngleCnt As Integer '緩和領域中心線

        ' Everything down to the colour reset is drawn only in RinchiMode 0.
        If RinchiMode = 0 Then


            '間口中心線印字
            If iKnwBldng <> -1 Then
                ' This runs only when iKnwBldng is not −1. Each present stMinLine entry gives a
                ' line, a dot at each end and an "S" label.
                For i = 0 To UBound(stMinLine)
                    ' bCalcul is tested per entry, so with it off the loop still visits every
                    ' index but writes nothing.
                    If stMinLine(i).stPoint.ptX <> 0 And bCalcul = True Then

                        ' The line is written in whatever line type the centre-line loop left in
                        ' force.
                        iStLineX = stMinLine(i).stPoint.ptX
                        iStLineY = stMinLine(i).stPoint.ptY
                        iEnLineX = stMinLine(i).enPoint.ptX
                        iEnLineY = stMinLine(i).enPoint.ptY
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                        ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        ' One dot at each end of the line, with the same radius rule as the
                        ' dimension dots.
                        sArrayJ(UboundCnt) = "ci " & iStLineX & " " & iStLineY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360
                        ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        sArrayJ(UboundCnt) = "ci " & iEnLineX & " " & iEnLineY & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360
                        ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増

                        ' stMinLng is indexed here by the stMinLine index i, and by the wall index
                        ' j in the height rows above, so the two sets of entries must line up.
                        bDst = stMinLng(i)
                        ' For example, 2000 becomes "S1:2,000".
                        sKanwaTxt = "S" & (i + 1).ToString & ":" & Format(bDst, "#,###")   'テキスト作成

                        '027012 作成したテキストを入れるテキストファイル用配列にテキストが印字される座標を得る
                        iTextSx = iEnLineX - iStLineX
                        ' The text follows the line's own direction.
                        iTextSy = iEnLineY - iStLineY
                        ' The S label starts at the midpoint before the quarter-length shift.
                        iTextSizeX = (iStLineX + iEnLineX) / 2
                        iTextSizeY = (iStLineY + iEnLineY) / 2
                        ' This direction is taken before the flip, as in every other label.
                        dx = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX
                        dy = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY

                        '027012 　x ベクトルと線の向きにより可変
                        If iTextSx <= 0 And iTextSy < 0 Then '上向きの数値が出ないようにする
                            ' This is the same readability flip and quarter-length shift as the
                            ' dimension labels.
                            iTextSx = iTextSx * -1 : iTextSy = iTextSy * -1
                            iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                            iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                        ElseIf iTextSx > 0 And iTextSy < 0 Then
                            ' Fourth quadrant: flip only when steeper than 45°.
                            If Abs(iTextSy / iTextSx) > 1.0001 Then
                                iTextSx = iTextSx * -1 : iTextSy = iTextSy * -1
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                            Else
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            End If
                        ElseIf iTextSx < 0 And iTextSy >= 0 Then
                            ' Second quadrant and straight left: flip when shallower than 45°.
                            If Abs(iTextSy / iTextSx) < 1.0001 Then
                                iTextSx = iTextSx * -1 : iTextSy = iTextSy * -1
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2
                            Else
                                iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                                iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            End If
                        Else
                            ' The remaining directions keep their sign and move back a quarter
                            ' length.
                            iTextSizeX = iTextSizeX + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                            iTextSizeY = iTextSizeY + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 / 2 * -1
                        End If
                        UboundCnt = UBound(sArrayJ)                     'スペースを１つ大きくする
                        ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                        ' The S label goes into the old pending slot after the grow.
                        sArrayJ(UboundCnt) = "ch " &          iTextSizeX & " " & iTextSizeY &                       " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                    End If
                Next
            End If
            '****************************************************************************************************************************

            UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
            ' Back to line type 1 before the auxiliary lines.
            sArrayJ(UboundCnt) = "lt" & 1
            ' The array ends on a pending slot again, ready for the auxiliary-line colour records.
            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
            '\基準線出力******************************************************************************************************************
            '/JW_CADの線種を変更ファイル書き込み******************************************************************************************
            If bHojoSenWrite = True Then
                ' Colour 9 and line type 9 stay in force for all three auxiliary-line arrays. When
                ' enabled, the angle marks below are also drawn with them, until the reset after
                ' this block.
                UboundCnt = UBound(sArrayJ)
                sArrayJ(UboundCnt) = "lc" & 9
                ReDim Preserve sArrayJ(UboundCnt + 1)
                UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                sArrayJ(UboundCnt) = "lt" & 9
                ReDim Preserve sArrayJ(UboundCnt + 1)   'スペース増

                ' stHojoLine0, stHojoLine1 and stHojoLine2 are written in that order, each slot as
                ' a plain line record.
                For i = 0 To stHojoLine0.GetLength(0) - 1
                    For j = 0 To stHojoLine0.GetLength(1) - 1
                        ' Auxiliary lines are treated as present only when the start X is
                        ' non-zero.
                        If stHojoLine0(i, j).stPoint.ptX <> 0 Then
                            '基準線の座標書き込み
                            iStLineX = stHojoLine0(i, j).stPoint.ptX
                            ' Each present slot becomes one line, from start to end.
                            iStLineY = stHojoLine0(i, j).stPoint.ptY
                            iEnLineX = stHojoLine0(i, j).enPoint.ptX
                            iEnLineY = stHojoLine0(i, j).enPoint.ptY
                            UboundCnt = UBound(sArrayJ)
                            ' Written as a bare line record in the colour and type set above.
                            sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                        End If
                    Next
                Next

                '#**********************************この部分が延焼しないと表示されない
                For i = 0 To stHojoLine1.GetLength(0) - 1
                    For j = 0 To stHojoLine1.GetLength(1) - 1
                        ' Same start-X test as for stHojoLine0.
                        If stHojoLine1(i, j).stPoint.ptX <> 0 Then
                            iStLineX = stHojoLine1(i, j).stPoint.ptX
                            iStLineY = stHojoLine1(i, j).stPoint.ptY
                            iEnLineX = stHojoLine1(i, j).enPoint.ptX
                            iEnLineY = stHojoLine1(i, j).enPoint.ptY
                            UboundCnt = UBound(sArrayJ)
                            sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                        End If
                    Next
                Next
                '#**********************************
                For i = 0 To stHojoLine2.GetLength(0) - 1
                    For j = 0 To stHojoLine2.GetLength(1) - 1
                        ' Same start-X test again; this third array is written last.
                        If stHojoLine2(i, j).stPoint.ptX <> 0 Then
                            iStLineX = stHojoLine2(i, j).stPoint.ptX
                            iStLineY = stHojoLine2(i, j).stPoint.ptY
                            iEnLineX = stHojoLine2(i, j).enPoint.ptX
                            iEnLineY = stHojoLine2(i, j).enPoint.ptY
                            UboundCnt = UBound(sArrayJ)
                            sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                        End If
                    Next
                Next
            End If
            '\JW_CADの線種を変更ファイル書き込み******************************************************************************************

            '/角度表示*****************************************************************************************************************************
            If bCntrAnglWrite = True Then
                ' Arc radius and inner tick radius for the angle marks. Text height 5 at iScale 1
                ' gives 15.5 and 10.5, so each tick is one text height long.
                dArcLngAngl = (3 + siTxtTypeH * 0.5 * 5) / iScale
                ' Ticks run from dArcLngAngl in to dTickLngAngl, so their length is (siTxtTypeH ×
                ' 0.5 × 2) / iScale.
                dTickLngAngl = (3 + siTxtTypeH * 0.5 * 3) / iScale
                ' The marks are drawn on the stHojoLine0 lines, and dMidAng at the same i and j
                ' supplies each angle. dMidAng therefore needs at least the same dimensions as
                ' stHojoLine0.
                For i = 0 To stHojoLine0.GetLength(0) - 1
                    For j = 0 To stHojoLine0.GetLength(1) - 1
                        ' Here either coordinate being non-zero counts as present, a looser test
                        ' than the start-X check used when these lines were written.
                        If stHojoLine0(i, j).stPoint.ptX <> 0 Or stHojoLine0(i, j).stPoint.ptY <> 0 Then
                            '基準線の座標書き込み
                            iStLineX = stHojoLine0(i, j).stPoint.ptX
                            ' The line's own coordinates give both its direction and its vertex.
                            iStLineY = stHojoLine0(i, j).stPoint.ptY
                            iEnLineX = stHojoLine0(i, j).enPoint.ptX
                            iEnLineY = stHojoLine0(i, j).enPoint.ptY
                            ' The vertex is the line's start point. The arc, the dots and the
                            ' labels are all measured from here.
                            iTextColectX = stHojoLine0(i, j).stPoint.ptX
                            iTextColectY = stHojoLine0(i, j).stPoint.ptY
                            ' dARC is in radians. The arc spans dARC on each side of the line, so
                            ' 2 × dARC in all, while each label prints dARC itself.
                            dARC = dMidAng(i, j)
                            ' PGpnt keeps this line's direction, because MyCal.Vector is
                            ' overwritten later in this pass.
                            PGpnt.ptX = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX
                            PGpnt.ptY = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY
                            ' VctRotationWC and VctRotationC read MyCal.Vector, so it must hold
                            ' this line's unit vector first. It is overwritten for the label
                            ' normals below, so these rotations must come before that.
                            MyCal.Vector.amtX = PGpnt.ptX
                            ' Set before the four rotation calls that read it.
                            MyCal.Vector.amtY = PGpnt.ptY
                            ' The rotations by dARC give the arc's bounding rays; the rotations by
                            ' dARC / 2 give the rays the two labels sit on.
                            stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, dARC).amtX
                            ' One bounding ray comes from VctRotationWC and the other from
                            ' VctRotationC, both by dARC.
                            stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, dARC).amtY
                            stHrfLine2.vctX = MyCal.VctRotationC(MyCal.Vector, dARC).amtX
                            stHrfLine2.vctY = MyCal.VctRotationC(MyCal.Vector, dARC).amtY
                            ' These half-angle rays carry the two labels, one inside each half of
                            ' the arc.
                            stQtrLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, dARC / 2).amtX
                            stQtrLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, dARC / 2).amtY
                            stQtrLine2.vctX = MyCal.VctRotationC(MyCal.Vector, dARC / 2).amtX
                            stQtrLine2.vctY = MyCal.VctRotationC(MyCal.Vector, dARC / 2).amtY
                            ' Point on the line at the arc radius. For example, start (0, 0),
                            ' direction (1, 0), text height 5 and iScale 1 give (15.5, 0).
                            dAgl01 = iTextColectX + dArcLngAngl * PGpnt.ptX
                            dAgl02 = iTextColectY + dArcLngAngl * PGpnt.ptY
                            ' Point on the line at the tick radius, (10.5, 0) in the same example.
                            dAgl03 = iTextColectX + dTickLngAngl * PGpnt.ptX
                            dAgl04 = iTextColectY + dTickLngAngl * PGpnt.ptY
                            ' A vertical line takes π/2 up and 3π/2 down. Otherwise the angle
                            ' comes from Atan, with π added when the line points left.
                            If iEnLineX - iStLineX = 0 Then
                                ' A vertical line pointing down takes 3π/2, so the range stays
                                ' non-negative for vertical lines.
                                If iEnLineY < iStLineY Then
                                    dLnPos1 = PI / 2 + PI
                                Else
                                    dLnPos1 = PI / 2
                                End If
                            ElseIf iEnLineX - iStLineX > 0 Then
                                ' Rightward lines take Atan directly, a value in (−π/2, π/2).
                                dLnPos1 = Atan((iEnLineY - iStLineY) / (iEnLineX - iStLineX))
                            Else
                                ' Leftward lines add π, giving a value in (π/2, 3π/2). For
                                ' example, direction (−1, 1) gives −π/4 + π = 3π/4.
                                dLnPos1 = Atan((iEnLineY - iStLineY) / (iEnLineX - iStLineX)) + PI
                            End If
                            ' Points on the two bounding rays at the arc radius (dAgl05/06,
                            ' dAgl09/10) and at the tick radius (dAgl07/08, dAgl11/12).
                            dAgl05 = iTextColectX + dArcLngAngl * stHrfLine1.vctX 'cb4d = 文字列書き込み場所
                            dAgl06 = iTextColectY + dArcLngAngl * stHrfLine1.vctY 'cb4d = 文字列書き込み場所
                            dAgl07 = iTextColectX + dTickLngAngl * stHrfLine1.vctX 'cb4d = 文字列書き込み場所
                            dAgl08 = iTextColectY + dTickLngAngl * stHrfLine1.vctY 'cb4d = 文字列書き込み場所
                            dAgl09 = iTextColectX + dArcLngAngl * stHrfLine2.vctX 'cb4d = 文字列書き込み場所
                            dAgl10 = iTextColectY + dArcLngAngl * stHrfLine2.vctY 'cb4d = 文字列書き込み場所
                            dAgl11 = iTextColectX + dTickLngAngl * stHrfLine2.vctX 'cb4d = 文字列書き込み場所
                            dAgl12 = iTextColectY + dTickLngAngl * stHrfLine2.vctY 'cb4d = 文字列書き込み場所
                            ' Dots first, then the arc, then the labels and ticks.
                            UboundCnt = UBound(sArrayJ) 'スペースを１つ大きくする
                            ' Dots at the arc radius, on the line and on both bounding rays.
                            sArrayJ(UboundCnt) = "ci " & dAgl01 & " " & dAgl02 & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1) 'スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ) 'スペースを１つ大きくする
                            ' Dot on the first bounding ray.
                            sArrayJ(UboundCnt) = "ci " & dAgl05 & " " & dAgl06 & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1) 'スペースを１つ大きくする
                            UboundCnt = UBound(sArrayJ) 'スペースを１つ大きくする
                            ' Dot on the second bounding ray.
                            sArrayJ(UboundCnt) = "ci " & dAgl09 & " " & dAgl10 & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1) 'スペースを１つ大きくする
                            ' The names are swapped: dAngMax holds the smaller angle and is
                            ' written as the arc start.
                            dAngMax = MyCal.RadToDeg(dLnPos1 - dARC) '線の角度-結節角
                            ' Example: a line at 90° with dARC of 30° gives an arc written from
                            ' 60° to 120°.
                            dAngMin = MyCal.RadToDeg(dLnPos1 + dARC) '線の角度+結節角
                            UboundCnt = UBound(sArrayJ)                     'スペースを１つ大きくする
                            ' The arc centre iStLineX/Y is the same point as iTextColectX/Y here,
                            ' because both come from stPoint.
                            sArrayJ(UboundCnt) = "ci " & iStLineX & " " & iStLineY & " " & dArcLngAngl & " " & dAngMax & " " & dAngMin
                            ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増

                            ' Label point on the first half-angle ray at the arc radius.
                            dAgl13 = iTextColectX + dArcLngAngl * stQtrLine1.vctX
                            dAgl14 = iTextColectY + dArcLngAngl * stQtrLine1.vctY
                            ' The label reads outward along its ray, from the vertex.
                            iTextSx = dAgl13 - iTextColectX
                            iTextSy = dAgl14 - iTextColectY
                            ' This direction is used for both the outward push and the sideways
                            ' normal.
                            dx = MyCal.AxisToUnitC(iTextColectX, iTextColectY, dAgl13, dAgl14).amtX
                            dy = MyCal.AxisToUnitC(iTextColectX, iTextColectY, dAgl13, dAgl14).amtY
                            ' For example, dARC of 0.5236 prints "30°".
                            sKanwaTxt = Format(MyCal.RadToDeg(dARC), "###.#") & "°"
                            ' dtp is a quarter character width. Width 4 at iScale 1 moves the
                            ' label 1 along its ray.
                            dtp = 1 * siTxtTypeW / 2 / iScale / 2
                            ' The label moves outward along its ray by dtp.
                            dAgl13 = dAgl13 + dx * dtp
                            dAgl14 = dAgl14 + dy * dtp
                            ' MyCal.Vector now holds the label ray, so NormalVectorRC below works
                            ' on it and not on the line direction.
                            MyCal.Vector.amtX = dx
                            MyCal.Vector.amtY = dy
                            ' The normal gives the sideways half-height shift applied just below.
                            dAgl15 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                            dAgl16 = MyCal.NormalVectorRC(MyCal.Vector).amtY
                            ' The label then moves half a text height sideways along
                            ' NormalVectorRC, off the ray.
                            dAgl13 = dAgl13 + dAgl15 * siTxtTypeH / 2 / iScale
                            dAgl14 = dAgl14 + dAgl16 * siTxtTypeH / 2 / iScale

                            UboundCnt = UBound(sArrayJ)
                            ' Both labels print the same text, dARC in degrees.
                            sArrayJ(UboundCnt) = "ch " &          dAgl13 & " " & dAgl14 &                       " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                            ReDim Preserve sArrayJ(UboundCnt + 1)


                            ' The second label on the other half-angle ray is placed by the same
                            ' steps.
                            dAgl17 = iTextColectX + dArcLngAngl * stQtrLine2.vctX
                            dAgl18 = iTextColectY + dArcLngAngl * stQtrLine2.vctY
                            ' Its text direction is this second ray.
                            iTextSx = dAgl17 - iTextColectX
                            iTextSy = dAgl18 - iTextColectY
                            dx = MyCal.AxisToUnitC(iTextColectX, iTextColectY, dAgl17, dAgl18).amtX
                            dy = MyCal.AxisToUnitC(iTextColectX, iTextColectY, dAgl17, dAgl18).amtY
                            ' The same outward push of dtp.
                            dAgl17 = dAgl17 + dx * dtp
                            dAgl18 = dAgl18 + dy * dtp
                            MyCal.Vector.amtX = dx
                            MyCal.Vector.amtY = dy
                            dAgl15 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                            dAgl16 = MyCal.NormalVectorRC(MyCal.Vector).amtY
                            dAgl17 = dAgl17 + dAgl15 * siTxtTypeH / 2 / iScale
                            dAgl18 = dAgl18 + dAgl16 * siTxtTypeH / 2 / iScale

                            UboundCnt = UBound(sArrayJ)
                            ' Second label record.
                            sArrayJ(UboundCnt) = "ch " &          dAgl17 & " " & dAgl18 &                       " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                            ' Each of the three ticks grows the array first and then fills the old
                            ' pending slot.
                            UboundCnt = UBound(sArrayJ)
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                            ' Ticks from the arc radius inward to dTickLngAngl, on the line
                            ' and both bounding rays.
                            sArrayJ(UboundCnt) = dAgl01 & " " & dAgl02 & " " & dAgl03 & " " & dAgl04
                            ' Tick on the first bounding ray.
                            UboundCnt = UBound(sArrayJ)
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                            sArrayJ(UboundCnt) = dAgl05 & " " & dAgl06 & " " & dAgl07 & " " & dAgl08
                            UboundCnt = UBound(sArrayJ)
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                            ' After the last tick the array again ends on a new pending slot,
                            ' which the colour reset below fills.
                            sArrayJ(UboundCnt) = dAgl09 & " " & dAgl10 & " " & dAgl11 & " " & dAgl12
                        End If
                    Next
                Next
            End If
        End If

        '緩和領域中心線出力
        UboundCnt = UBound(sArrayJ)
        ' Restores the chosen colour and line type 1 after colour and type 9, for every
        ' RinchiMode.
        sArrayJ(UboundCnt) = "lc" & iCngLnType
        ' The colour goes back to iCngLnType, the same colour the header set.
        ReDim Preserve sArrayJ(UboundCnt + 1)
        ' Line type 1 for the boundary lines that follow.
        UboundCnt = UBound(sArrayJ)
        sArrayJ(UboundCnt) = "lt" & 1
        ReDim Preserve sArrayJ(UboundCnt + 1)


        ' The stLineER3 and stLineER5 boundaries, their labels and their corner arcs are written
        ' only in RinchiMode 0.
        If RinchiMode = 0 Then
            '外壁間中心線印字
            If stLineER3 IsNot Nothing Then
                ' Every stLineER3 element is written; there is no empty-slot test here, unlike the
                ' centre lines.
                For i = 0 To UBound(stLineER3)               '逆分静は行数を読み込む
                    iStLineX = stLineER3(i).stPoint.ptX
                    iStLineY = stLineER3(i).stPoint.ptY
                    iEnLineX = stLineER3(i).enPoint.ptX
                    iEnLineY = stLineER3(i).enPoint.ptY
                    UboundCnt = UBound(sArrayJ)
                    ' The boundary segment is written first, then its label if it fits.
                    sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                    ReDim Preserve sArrayJ(UboundCnt + 1)
                    ' Fixed caption for the first-floor boundary. Len counts it as 8 characters,
                    ' so at width 3 and iScale 1 the segment must be longer than 30, or longer
                    ' than 54 when dimensions are on.
                    sKanwaTxt = "1階の延焼ライン"
                    ' The length is recomputed for this segment and drives the fit rule just
                    ' below.
                    dCenterLineDst = sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)
                    ' Same fit rule as the centre-line labels: 1.25 times the text length, and 18
                    ' character widths when dimensions are on.
                    If dCenterLineDst > Len(sKanwaTxt.ToString) * siTxtTypeW / iScale * 1.25 And (bRikakDstWrite = False Or dCenterLineDst > siTxtTypeW * 6 / iScale * 3) Then

                        ' The same half or third point choice as the centre-line labels.
                        If bRikakDstWrite Then
                            iType = 3
                        Else
                            iType = 2
                        End If
                        ' The label follows the segment's own direction.
                        iTextSx = iEnLineX - iStLineX
                        iTextSy = iEnLineY - iStLineY
                        ' Anchor at the half or third point before the half-length shift.
                        iStLine2b = iStLineX + (iEnLineX - iStLineX) / iType
                        iStLine2n = iStLineY + (iEnLineY - iStLineY) / iType
                        dx = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX
                        dy = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY
                        ' The flip rules and half-length shift are the same as for the centre-line
                        ' labels.
                        If iTextSx <= 0 And iTextSy < 0 Then
                            iTextSx = iTextSx * -1
                            iTextSy = iTextSy * -1
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                        ElseIf iTextSx > 0 And iTextSy < 0 Then
                            If Abs(iTextSy / iTextSx) > 1.0001 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        ElseIf iTextSx < 0 And iTextSy >= 0 Then
                            If Abs(iTextSy / iTextSx) < 1.0001 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        Else
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                        End If
                        ' The label fills the pending slot, then the array grows.
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        sArrayJ(UboundCnt) = "ch " & iStLine2b & " " & iStLine2n & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                        ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                    End If
                Next
                ' Corner arcs are drawn only when bEdgeArc is on, RoupFlg is 0 and bKanwa2 is off.
                If bEdgeArc = True And RoupFlg = 0 Then
                    ' Corner arcs on this side also need bKanwa2 off.
                    If bKanwa2 = False Then
                        ' The radius is fixed at 3000, not taken from dStartLng, so an arc meets
                        ' the line ends only when they lie 3000 from the corner.
                        dArcSize = 3000
                        ' The counter starts at 0 for this group of arcs.
                        iKanwaAngleCnt = 0

                        ' Segment i is joined to segment i + 1, so the last index gets no arc.
                        ' stLineC needs at least UBound(stLineER3) entries, because its end point
                        ' i is the arc centre.
                        For i = 0 To UBound(stLineER3) - 1
                            ' Both angles are reset at each pass, so a case no branch covers
                            ' writes 0 and not the previous corner's value.
                            dAngMin = 0
                            dAngMax = 0
                            ' The arc centre is the end point of stLineC(i).
                            iStLineX = stLineC(i).enPoint.ptX
                            iStLineY = stLineC(i).enPoint.ptY
                            ' The arc starts at this segment's end point.
                            iEnLineX = stLineER3(i).enPoint.ptX
                            iEnLineY = stLineER3(i).enPoint.ptY
                            ' The start of the next segment is where this arc should end.
                            iNextStLineX = stLineER3(i + 1).stPoint.ptX
                            iNextStLineY = stLineER3(i + 1).stPoint.ptY
                            ' These are the distances from the centre to the arc's two ends. The
                            ' skip test compares them with each other, not with dArcSize.
                            dStartLng = Sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)
                            dEndLng = Sqrt((iStLineX - iNextStLineX) ^ 2 + (iStLineY - iNextStLineY) ^ 2)

                            ' And binds tighter than Or. The arc is skipped when the two ends
                            ' coincide within 0.1, when either end is at the origin, or when their
                            ' distances from the centre differ by more than 1, meaning they are
                            ' not on one circle.
                            If Abs(iEnLineX - iNextStLineX) < 0.1 And Abs(iEnLineY - iNextStLineY) < 0.1 Or iEnLineX = 0 And iEnLineY = 0 Or iNextStLineX = 0 And iNextStLineY = 0 Or Abs(dStartLng - dEndLng) > 1 Then
                                '⇒前の数字と次の数字を比べて１未満の数字である場合、弧を作らない（作れない）
                                '⇒０はできない
                                '027003 0ではなく終わりの座標が同じ場合弧を作らない（stlineer3の終了地点と線の終わりの長さが１mm以上かけ離れている場合作らない）

                                '次の行へ
                            Else
                                ' This works like Atan2. Near-axis cases within 0.1 avoid a tiny
                                ' divisor, and the quadrant fix puts the result in (-π, π]. When
                                ' dx is below 0.1 and dy is exactly 0, no branch sets a value and
                                ' the 0 from the loop start stays.
                                If Abs(iEnLineX - iStLineX) < 0.1 Then  ''⇒終点と始点の差が、0.1未満の場合（垂直な場合）
                                    ' Vertical within 0.1: π/2 when the end is above the centre,
                                    ' −π/2 when it is below.
                                    If iEnLineY > iStLineY Then '上向のとき
                                        dAngMin = PI * 0.5
                                    ElseIf iEnLineY < iStLineY Then     '下向のとき
                                        dAngMin = PI * -0.5
                                    End If
                                ElseIf Abs(iEnLineY - iStLineY) < 0.1 Then
                                    ' Horizontal within 0.1: 0 to the right of the centre, π to
                                    ' the left.
                                    If iEnLineX > iStLineX Then
                                        dAngMin = 0
                                    ElseIf iEnLineX < iStLineX Then
                                        dAngMin = PI
                                    End If
                                Else
                                    ' Example: an offset of (-1, 1) gives Atan 45°, then 180° −
                                    ' 45° = 135°.
                                    dAngMin = Abs(Atan((iEnLineY - iStLineY) / (iEnLineX - iStLineX)))
                                    ' The quadrant fix on the Atan magnitude a is π − a in the
                                    ' second quadrant, −a in the fourth and a − π in the third.
                                    ' The first quadrant keeps a.
                                    If iEnLineX - iStLineX < 0 And iEnLineY - iStLineY >= 0 Then
                                        dAngMin = PI - dAngMin
                                    ElseIf iEnLineX - iStLineX >= 0 And iEnLineY - iStLineY < 0 Then
                                        dAngMin = dAngMin * -1
                                    ElseIf iEnLineX - iStLineX < 0 And iEnLineY - iStLineY < 0 Then
                                        ' For example, an offset of (−1, −1) gives 45° − 180° =
                                        ' −135°.
                                        dAngMin = dAngMin - PI
                                    End If
                                End If

                                ' The end angle, at the next segment's start, follows the same
                                ' rules.
                                If Abs(iNextStLineX - iStLineX) < 0.1 Then
                                    If iNextStLineY > iStLineY Then
                                        dAngMax = PI * 0.5
                                    ElseIf iNextStLineY < iStLineY Then
                                        dAngMax = PI * -0.5
                                    End If
                                ElseIf Abs(iNextStLineY - iStLineY) < 0.1 Then
                                    If iNextStLineX > iStLineX Then
                                        dAngMax = 0
                                    ElseIf iNextStLineX < iStLineX Then
                                        dAngMax = PI
                                    End If
                                Else
                                    ' For example, a next-start offset of (1, −1) from the centre
                                    ' gives a = 45°, which becomes −45°.
                                    dAngMax = Abs(Atan((iNextStLineY - iStLineY) / (iNextStLineX - iStLineX)))
                                    If iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY >= 0 Then
                                        dAngMax = PI - dAngMax
                                    ElseIf iNextStLineX - iStLineX >= 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax * -1
                                    ElseIf iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax - PI
                                    End If
                                End If
                                ' ci angles are written in degrees.
                                dAngMax = MyCal.RadToDeg(dAngMax)
                                ' Both angles are now in degrees, in (−180, 180].
                                dAngMin = MyCal.RadToDeg(dAngMin)

                                ' An arc from 0° to 0° is not written.
                                If dAngMin <> 0 Or dAngMax <> 0 Then
                                    ' The arc runs from the angle of this segment's end to the
                                    ' angle of the next segment's start, with radius dArcSize.
                                    UboundCnt = UBound(sArrayJ)
                                    sArrayJ(UboundCnt) = "ci " & iStLineX & " " & iStLineY & " " & dArcSize & " " & dAngMin & " " & dAngMax
                                    ReDim Preserve sArrayJ(UboundCnt + 1)
                                    ' One more arc written in this group.
                                    iKanwaAngleCnt = iKanwaAngleCnt + 1
                                End If
                            End If
                        Next
                    End If
                End If
            End If
            '外壁間中心線印字
            If stLineER5 IsNot Nothing Then
                ' The upper-floor boundaries are handled like stLineER3, with their own caption
                ' and radius.
                For i = 0 To UBound(stLineER5)               '逆分静は行数を読み込む
                    iStLineX = stLineER5(i).stPoint.ptX
                    iStLineY = stLineER5(i).stPoint.ptY
                    iEnLineX = stLineER5(i).enPoint.ptX
                    iEnLineY = stLineER5(i).enPoint.ptY
                    UboundCnt = UBound(sArrayJ)
                    sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                    ReDim Preserve sArrayJ(UboundCnt + 1)
                    ' Len counts this caption as 10 characters, so at width 3 and iScale 1 the
                    ' segment must be longer than 37.5.
                    sKanwaTxt = "2階以上の延焼ライン"
                    dCenterLineDst = sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)
                    ' Same fit rule as the first-floor label.
                    If dCenterLineDst > Len(sKanwaTxt.ToString) * siTxtTypeW / iScale * 1.25 And (bRikakDstWrite = False Or dCenterLineDst > siTxtTypeW * 6 / iScale * 3) Then

                        If bRikakDstWrite Then
                            iType = 3
                        Else
                            iType = 2
                        End If
                        iTextSx = iEnLineX - iStLineX
                        iTextSy = iEnLineY - iStLineY
                        iStLine2b = iStLineX + (iEnLineX - iStLineX) / iType
                        iStLine2n = iStLineY + (iEnLineY - iStLineY) / iType
                        dx = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX
                        dy = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY
                        ' Same flip and half-length shift.
                        If iTextSx <= 0 And iTextSy < 0 Then
                            iTextSx = iTextSx * -1
                            iTextSy = iTextSy * -1
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                        ElseIf iTextSx > 0 And iTextSy < 0 Then
                            If Abs(iTextSy / iTextSx) > 1.0001 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        ElseIf iTextSx < 0 And iTextSy >= 0 Then
                            If Abs(iTextSy / iTextSx) < 1.0001 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        Else
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                        End If
                        ' Label record for the upper-floor boundary.
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        sArrayJ(UboundCnt) = "ch " & iStLine2b & " " & iStLine2n & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                        ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                    End If
                Next
                ' Corner arcs here use the same flags as for stLineER3.
                If bEdgeArc = True And RoupFlg = 0 Then
                    If bKanwa2 = False Then
                        ' Upper-floor lines sit at a fixed 5000, matching the ER5 arcs.
                        dArcSize = 5000
                        ' The counter restarts for the upper-floor arcs.
                        iKanwaAngleCnt = 0
                        ' The arc centres come from stLineC(i) again, so stLineC must also cover
                        ' UBound(stLineER5) entries.
                        For i = 0 To UBound(stLineER5) - 1
                            dAngMin = 0
                            dAngMax = 0
                            ' Same centre source as the first-floor arcs.
                            iStLineX = stLineC(i).enPoint.ptX
                            iStLineY = stLineC(i).enPoint.ptY
                            iEnLineX = stLineER5(i).enPoint.ptX
                            iEnLineY = stLineER5(i).enPoint.ptY
                            iNextStLineX = stLineER5(i + 1).stPoint.ptX
                            iNextStLineY = stLineER5(i + 1).stPoint.ptY
                            ' Distances from the centre to the arc's two ends, compared in the
                            ' skip test.
                            dStartLng = Sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)
                            dEndLng = Sqrt((iStLineX - iNextStLineX) ^ 2 + (iStLineY - iNextStLineY) ^ 2)
                            ' Same skip rules as the ER3 corners.
                            If Abs(iEnLineX - iNextStLineX) < 0.1 And Abs(iEnLineY - iNextStLineY) < 0.1 Or iEnLineX = 0 And iEnLineY = 0 Or iNextStLineX = 0 And iNextStLineY = 0 Or Abs(dStartLng - dEndLng) > 1 Then
                                '⇒前の数字と次の数字を比べて１未満の数字である場合、弧を作らない（作れない）
                                '⇒０はできない
                                '027003 0ではなく終わりの座標が同じ場合弧を作らない（stlineer3の終了地点と線の終わりの長さが１mm以上かけ離れている場合作らない）
                                '次の行へ
                            Else
                                ' Same angle rules as the ER3 corners.
                                If Abs(iEnLineX - iStLineX) < 0.1 Then  ''⇒終点と始点の差が、0.1未満の場合（垂直な場合）
                                    If iEnLineY > iStLineY Then '上向のとき
                                        dAngMin = PI * 0.5
                                    ElseIf iEnLineY < iStLineY Then     '下向のとき
                                        dAngMin = PI * -0.5
                                    End If
                                ElseIf Abs(iEnLineY - iStLineY) < 0.1 Then
                                    If iEnLineX > iStLineX Then
                                        dAngMin = 0
                                    ElseIf iEnLineX < iStLineX Then
                                        dAngMin = PI
                                    End If
                                Else
                                    dAngMin = Abs(Atan((iEnLineY - iStLineY) / (iEnLineX - iStLineX)))
                                    If iEnLineX - iStLineX < 0 And iEnLineY - iStLineY >= 0 Then
                                        dAngMin = PI - dAngMin
                                    ElseIf iEnLineX - iStLineX >= 0 And iEnLineY - iStLineY < 0 Then
                                        dAngMin = dAngMin * -1
                                    ElseIf iEnLineX - iStLineX < 0 And iEnLineY - iStLineY < 0 Then
                                        dAngMin = dAngMin - PI
                                    End If
                                End If

                                ' The end angle, from the next segment's start.
                                If Abs(iNextStLineX - iStLineX) < 0.1 Then
                                    If iNextStLineY > iStLineY Then
                                        dAngMax = PI * 0.5
                                    ElseIf iNextStLineY < iStLineY Then
                                        dAngMax = PI * -0.5
                                    End If
                                ElseIf Abs(iNextStLineY - iStLineY) < 0.1 Then
                                    If iNextStLineX > iStLineX Then
                                        dAngMax = 0
                                    ElseIf iNextStLineX < iStLineX Then
                                        dAngMax = PI
                                    End If
                                Else
                                    dAngMax = Abs(Atan((iNextStLineY - iStLineY) / (iNextStLineX - iStLineX)))
                                    If iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY >= 0 Then
                                        dAngMax = PI - dAngMax
                                    ElseIf iNextStLineX - iStLineX >= 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax * -1
                                    ElseIf iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax - PI
                                    End If
                                End If
                                dAngMax = MyCal.RadToDeg(dAngMax)
                                dAngMin = MyCal.RadToDeg(dAngMin)
                                ' The same 0°-to-0° test as for stLineER3 decides whether the arc
                                ' is written.
                                If dAngMin <> 0 Or dAngMax <> 0 Then
                                    UboundCnt = UBound(sArrayJ)
                                    sArrayJ(UboundCnt) = "ci " & iStLineX & " " & iStLineY & " " & dArcSize & " " & dAngMin & " " & dAngMax
                                    ReDim Preserve sArrayJ(UboundCnt + 1)
                                    iKanwaAngleCnt = iKanwaAngleCnt + 1
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' The stLineEL3 and stLineEL5 boundaries, their labels and their corner arcs are written
        ' in RinchiMode 0 and 1.
        If RinchiMode = 0 Or RinchiMode = 1 Then
            ' The first-side boundary lines are drawn in RinchiMode 0 and 1.
            If stLineEL3 IsNot Nothing Then
                ' Each stLineEL3 element is written as a line and gets the first-floor caption
                ' when it fits.
                For i = 0 To UBound(stLineEL3)               '逆分静は行数を読み込む

                    iStLineX = stLineEL3(i).stPoint.ptX
                    iStLineY = stLineEL3(i).stPoint.ptY
                    iEnLineX = stLineEL3(i).enPoint.ptX
                    iEnLineY = stLineEL3(i).enPoint.ptY
                    UboundCnt = UBound(sArrayJ)
                    sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                    ReDim Preserve sArrayJ(UboundCnt + 1)
                    ' Same 8-character caption, with the same fit threshold as the stLineER3
                    ' labels.
                    sKanwaTxt = "1階の延焼ライン"
                    dCenterLineDst = sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)

                    ' Same fit rule as the other boundary labels.
                    If dCenterLineDst > Len(sKanwaTxt.ToString) * siTxtTypeW / iScale * 1.25 And (bRikakDstWrite = False Or dCenterLineDst > siTxtTypeW * 6 / iScale * 3) Then

                        If bRikakDstWrite Then
                            iType = 3
                        Else
                            iType = 2
                        End If
                        iTextSx = iEnLineX - iStLineX
                        iTextSy = iEnLineY - iStLineY
                        ' Label point at the half or third point of the segment.
                        iStLine2b = iStLineX + (iEnLineX - iStLineX) / iType
                        iStLine2n = iStLineY + (iEnLineY - iStLineY) / iType
                        dx = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX
                        dy = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY

                        ' Same flip and half-length shift as the other boundary labels.
                        If iTextSx <= 0 And iTextSy < 0 Then
                            iTextSx = iTextSx * -1 : iTextSy = iTextSy * -1
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                        ElseIf iTextSx > 0 And iTextSy < 0 Then
                            If Abs(iTextSy / iTextSx) > 1.0001 Then
                                iTextSx = iTextSx * -1 : iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        ElseIf iTextSx < 0 And iTextSy >= 0 Then
                            If Abs(iTextSy / iTextSx) < 1.0001 Then
                                iTextSx = iTextSx * -1 : iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        Else
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                        End If
                        ' Label record for the first-side first-floor boundary.
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        sArrayJ(UboundCnt) = "ch " & iStLine2b & " " & iStLine2n & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                        ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増

                    End If

                Next
                ' bEdgeArc on and RoupFlg 0 are needed here too.
                If bEdgeArc = True And RoupFlg = 0 Then
                    ' First-side corner arcs need bKanwa1 off.
                    If bKanwa1 = False Then
                        ' Fixed radius 3000, as on the ER3 side.
                        dArcSize = 3000
                        ' The counter starts at 0 for the first-side arcs.
                        iKanwaAngleCnt = 0
                        For i = 0 To UBound(stLineEL3) - 1
                            ' The arc centre is again the end point of stLineC(i).
                            iStLineX = stLineC(i).enPoint.ptX
                            iStLineY = stLineC(i).enPoint.ptY
                            iEnLineX = stLineEL3(i).enPoint.ptX
                            iEnLineY = stLineEL3(i).enPoint.ptY
                            iNextStLineX = stLineEL3(i + 1).stPoint.ptX
                            iNextStLineY = stLineEL3(i + 1).stPoint.ptY
                            dStartLng = Sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)
                            dEndLng = Sqrt((iStLineX - iNextStLineX) ^ 2 + (iStLineY - iNextStLineY) ^ 2)
                            ' Same skip rules as the ER3 corners.
                            If Abs(iEnLineX - iNextStLineX) < 0.1 And Abs(iEnLineY - iNextStLineY) < 0.1 Or iEnLineX = 0 And iEnLineY = 0 Or iNextStLineX = 0 And iNextStLineY = 0 Or Abs(dStartLng - dEndLng) > 1 Then
                                '⇒前の数字と次の数字を比べて１未満の数字である場合、弧を作らない（作れない）
                                '⇒０はできない
                                '027003 0でなくｓstlineer3の終わりと次のstlineer3の始まりの座標の長さが１mm以上かけ離れている場合作らない
                                '次の行へ
                            Else
                                ' Same angle rules as the ER corners.
                                If Abs(iEnLineX - iStLineX) < 0.1 Then
                                    If iEnLineY > iStLineY Then
                                        dAngMin = PI * 0.5
                                    ElseIf iEnLineY < iStLineY Then
                                        dAngMin = PI * -0.5
                                    End If
                                ElseIf Abs(iEnLineY - iStLineY) < 0.1 Then
                                    If iEnLineX > iStLineX Then
                                        dAngMin = 0
                                    ElseIf iEnLineX < iStLineX Then
                                        dAngMin = PI
                                    End If
                                Else
                                    dAngMin = Abs(Atan((iEnLineY - iStLineY) / (iEnLineX - iStLineX)))
                                    If iEnLineX - iStLineX < 0 And iEnLineY - iStLineY >= 0 Then
                                        dAngMin = PI - dAngMin
                                    ElseIf iEnLineX - iStLineX >= 0 And iEnLineY - iStLineY < 0 Then
                                        dAngMin = dAngMin * -1
                                    ElseIf iEnLineX - iStLineX < 0 And iEnLineY - iStLineY < 0 Then
                                        dAngMin = dAngMin - PI
                                    End If
                                End If

                                ' The end angle, from the next segment's start.
                                If Abs(iNextStLineX - iStLineX) < 0.1 Then
                                    If iNextStLineY > iStLineY Then
                                        dAngMax = PI * 0.5
                                    ElseIf iNextStLineY < iStLineY Then
                                        dAngMax = PI * -0.5
                                    End If
                                ElseIf Abs(iNextStLineY - iStLineY) < 0.1 Then
                                    If iNextStLineX > iStLineX Then
                                        dAngMax = 0
                                    ElseIf iNextStLineX < iStLineX Then
                                        dAngMax = PI
                                    End If
                                Else
                                    dAngMax = Abs(Atan((iNextStLineY - iStLineY) / (iNextStLineX - iStLineX)))
                                    If iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY >= 0 Then
                                        dAngMax = PI - dAngMax
                                    ElseIf iNextStLineX - iStLineX >= 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax * -1
                                    ElseIf iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax - PI
                                    End If
                                End If
                                ' Both angles are converted to degrees before writing.
                                dAngMax = MyCal.RadToDeg(dAngMax)
                                dAngMin = MyCal.RadToDeg(dAngMin)
                                ' The arc fills the pending slot, then the array grows.
                                UboundCnt = UBound(sArrayJ)
                                ' Start and end are written in the reverse order from the ER3 and
                                ' ER5 arcs. With one fixed sweep direction, swapping them draws
                                ' the other arc between the same two rays. Unlike the ER side, a
                                ' 0°-to-0° arc is still written here.
                                sArrayJ(UboundCnt) = "ci " & iStLineX & " " & iStLineY & " " & dArcSize & " " & dAngMax & " " & dAngMin
                                ReDim Preserve sArrayJ(UboundCnt + 1)
                                ' One more arc in this group.
                                iKanwaAngleCnt = iKanwaAngleCnt + 1
                            End If
                        Next
                    End If
                End If
            End If

            '外壁間中心線印字
            If stLineEL5 IsNot Nothing Then
                ' Upper-floor first-side boundaries, handled like stLineEL3.
                For i = 0 To UBound(stLineEL5)               '逆分静は行数を読み込む

                    iStLineX = stLineEL5(i).stPoint.ptX
                    iStLineY = stLineEL5(i).stPoint.ptY
                    iEnLineX = stLineEL5(i).enPoint.ptX
                    iEnLineY = stLineEL5(i).enPoint.ptY
                    UboundCnt = UBound(sArrayJ)
                    sArrayJ(UboundCnt) = iStLineX & " " & iStLineY & " " & iEnLineX & " " & iEnLineY
                    ReDim Preserve sArrayJ(UboundCnt + 1)
                    ' Same 10-character caption and threshold as the stLineER5 labels.
                    sKanwaTxt = "2階以上の延焼ライン"
                    dCenterLineDst = sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)

                    ' Same fit rule as the other boundary labels.
                    If dCenterLineDst > Len(sKanwaTxt.ToString) * siTxtTypeW / iScale * 1.25 And (bRikakDstWrite = False Or dCenterLineDst > siTxtTypeW * 6 / iScale * 3) Then

                        If bRikakDstWrite Then
                            iType = 3
                        Else
                            iType = 2
                        End If
                        iTextSx = iEnLineX - iStLineX
                        iTextSy = iEnLineY - iStLineY
                        iStLine2b = iStLineX + (iEnLineX - iStLineX) / iType
                        iStLine2n = iStLineY + (iEnLineY - iStLineY) / iType
                        dx = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtX
                        dy = MyCal.AxisToUnitC(iStLineX, iStLineY, iEnLineX, iEnLineY).amtY

                        If iTextSx <= 0 And iTextSy < 0 Then
                            iTextSx = iTextSx * -1 : iTextSy = iTextSy * -1
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                        ElseIf iTextSx > 0 And iTextSy < 0 Then
                            If Abs(iTextSy / iTextSx) > 1.0001 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        ElseIf iTextSx < 0 And iTextSy >= 0 Then
                            If Abs(iTextSy / iTextSx) < 1.0001 Then
                                iTextSx = iTextSx * -1
                                iTextSy = iTextSy * -1
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2
                            Else
                                iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                                iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            End If
                        Else
                            iStLine2b = iStLine2b + dx * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                            iStLine2n = iStLine2n + dy * (Len(sKanwaTxt.ToString) * siTxtTypeW / iScale) / 2 * -1
                        End If
                        UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                        sArrayJ(UboundCnt) = "ch " & iStLine2b & " " & iStLine2n & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt                             'テキスト座標
                        ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増

                    End If
                Next
                ' Corner arcs here need the same flags as for stLineEL3.
                If bEdgeArc = True And RoupFlg = 0 Then
                    ' bKanwa1 off is required on this side.
                    If bKanwa1 = False Then
                        ' Fixed radius 5000 for the upper-floor first side.
                        dArcSize = 5000
                        iKanwaAngleCnt = 0
                        ' The last segment has no next segment, so the loop stops one short.
                        For i = 0 To UBound(stLineEL5) - 1
                            iStLineX = stLineC(i).enPoint.ptX
                            iStLineY = stLineC(i).enPoint.ptY
                            iEnLineX = stLineEL5(i).enPoint.ptX
                            iEnLineY = stLineEL5(i).enPoint.ptY
                            iNextStLineX = stLineEL5(i + 1).stPoint.ptX
                            iNextStLineY = stLineEL5(i + 1).stPoint.ptY
                            dStartLng = Sqrt((iStLineX - iEnLineX) ^ 2 + (iStLineY - iEnLineY) ^ 2)
                            dEndLng = Sqrt((iStLineX - iNextStLineX) ^ 2 + (iStLineY - iNextStLineY) ^ 2)
                            ' Same skip rules as the other corner loops.
                            If Abs(iEnLineX - iNextStLineX) < 0.1 And Abs(iEnLineY - iNextStLineY) < 0.1 Or iEnLineX = 0 And iEnLineY = 0 Or iNextStLineX = 0 And iNextStLineY = 0 Or Abs(dStartLng - dEndLng) > 1 Then
                                '⇒前の数字と次の数字を比べて１未満の数字である場合、弧を作らない（作れない）
                                '⇒０はできない
                                '027003 0でなくｓstlineer3の終わりと次のstlineer3の始まりの座標の長さが１mm以上かけ離れている場合作らない
                                '次の行へ
                            Else
                                If Abs(iEnLineX - iStLineX) < 0.1 Then
                                    If iEnLineY > iStLineY Then
                                        dAngMin = PI * 0.5
                                    ElseIf iEnLineY < iStLineY Then
                                        dAngMin = PI * -0.5
                                    End If
                                ElseIf Abs(iEnLineY - iStLineY) < 0.1 Then
                                    If iEnLineX > iStLineX Then
                                        dAngMin = 0
                                    ElseIf iEnLineX < iStLineX Then
                                        dAngMin = PI
                                    End If
                                Else
                                    dAngMin = Abs(Atan((iEnLineY - iStLineY) / (iEnLineX - iStLineX)))
                                    If iEnLineX - iStLineX < 0 And iEnLineY - iStLineY >= 0 Then
                                        dAngMin = PI - dAngMin
                                    ElseIf iEnLineX - iStLineX >= 0 And iEnLineY - iStLineY < 0 Then
                                        dAngMin = dAngMin * -1
                                    ElseIf iEnLineX - iStLineX < 0 And iEnLineY - iStLineY < 0 Then
                                        dAngMin = dAngMin - PI
                                    End If
                                End If

                                If Abs(iNextStLineX - iStLineX) < 0.1 Then
                                    If iNextStLineY > iStLineY Then
                                        dAngMax = PI * 0.5
                                    ElseIf iNextStLineY < iStLineY Then
                                        dAngMax = PI * -0.5
                                    End If
                                ElseIf Abs(iNextStLineY - iStLineY) < 0.1 Then
                                    If iNextStLineX > iStLineX Then
                                        dAngMax = 0
                                    ElseIf iNextStLineX < iStLineX Then
                                        dAngMax = PI
                                    End If
                                Else
                                    dAngMax = Abs(Atan((iNextStLineY - iStLineY) / (iNextStLineX - iStLineX)))
                                    If iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY >= 0 Then
                                        dAngMax = PI - dAngMax
                                    ElseIf iNextStLineX - iStLineX >= 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax * -1
                                    ElseIf iNextStLineX - iStLineX < 0 And iNextStLineY - iStLineY < 0 Then
                                        dAngMax = dAngMax - PI
                                    End If
                                End If
                                dAngMax = MyCal.RadToDeg(dAngMax)
                                dAngMin = MyCal.RadToDeg(dAngMin)
                                ' The arc fills the pending slot with its start and end swapped,
                                ' as for stLineEL3.
                                UboundCnt = UBound(sArrayJ)
                                ' Reverse order, as for the EL3 arcs.
                                sArrayJ(UboundCnt) = "ci " & iStLineX & " " & iStLineY & " " & dArcSize & " " & dAngMax & " " & dAngMin
                                ReDim Preserve sArrayJ(UboundCnt + 1)
                                iKanwaAngleCnt = iKanwaAngleCnt + 1
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' Auxiliary angle marks: the first side is drawn in RinchiMode 0 and 1, and the second
        ' side only in mode 0.
        If RinchiMode = 0 Or RinchiMode = 1 Then
            ' First-side auxiliary angle marks need bKanwa1 and bCalcul.
            If bKanwa1 = True And bCalcul = True Then
                ' Only the arc radius is set here. These marks have no ticks.
                dArcLngAngl = (3 + siTxtTypeH * 0.5 * 5) / iScale
                ' Each present stKanwaHojo1 entry yields line C, line T, two dots, an arc and one
                ' label.
                For i = 0 To stKanwaHojo1.GetLength(0) - 1
                    For j = 0 To stKanwaHojo1.GetLength(1) - 1
                        ' An entry counts as present when HojoLineC does not start at the origin.
                        If stKanwaHojo1(i, j).HojoLineC.stPoint.ptX <> 0 Or stKanwaHojo1(i, j).HojoLineC.stPoint.ptY <> 0 Then
                            ' pnt is the point the dots and the label are measured from.
                            iStLineX = stKanwaHojo1(i, j).pnt.ptX
                            iStLineY = stKanwaHojo1(i, j).pnt.ptY
                            iTextColectX = stKanwaHojo1(i, j).HojoLineC.stPoint.ptX
                            iTextColectY = stKanwaHojo1(i, j).HojoLineC.stPoint.ptY
                            iEnLineX = stKanwaHojo1(i, j).HojoLineC.enPoint.ptX
                            iEnLineY = stKanwaHojo1(i, j).HojoLineC.enPoint.ptY
                            ' lt3 fills the pending slot first.
                            UboundCnt = UBound(sArrayJ)
                            ' Lines C and T use line type 3. Type 1 is set again before each
                            ' entry's dots, arc and label.
                            sArrayJ(UboundCnt) = "lt" & 3
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                            ' The array grows first and line C goes into the old pending slot.
                            UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                            sArrayJ(UboundCnt) = iTextColectX & " " & iTextColectY & " " & iEnLineX & " " & iEnLineY
                            ' C's direction, kept in PGpnt and copied into MyCal.Vector.
                            PGpnt.ptX = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtX
                            PGpnt.ptY = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtY
                            MyCal.Vector.amtX = PGpnt.ptX
                            MyCal.Vector.amtY = PGpnt.ptY
                            ' Dot on C's direction at the arc radius from pnt.
                            dAgl01 = iStLineX + dArcLngAngl * PGpnt.ptX
                            dAgl02 = iStLineY + dArcLngAngl * PGpnt.ptY
                            ' Angle normalised into [0, 2π): straight up is π/2, straight down
                            ' 3π/2, right-and-down gets 2π added, any leftward line gets π added.
                            ' For example, (1,-1) gives 7π/4 and (-1,-1) gives 5π/4.
                            If iEnLineX - iTextColectX = 0 Then
                                ' Vertical: straight up is π/2. Anything else, including a
                                ' zero-length line, is 3π/2.
                                If iEnLineY > iTextColectY Then
                                    dLnPos1 = PI / 2
                                Else
                                    dLnPos1 = PI / 2 + PI
                                End If
                            ElseIf iEnLineX - iTextColectX > 0 Then
                                ' Rightward: Atan for y at or above the start, and 2π added below
                                ' it, to stay in [0, 2π).
                                If iEnLineY >= iTextColectY Then
                                    dLnPos1 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX))
                                Else
                                    dLnPos1 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI * 2
                                End If
                            Else
                                ' Leftward: π is added, giving a value in (π/2, 3π/2).
                                dLnPos1 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI
                            End If

                            ' iTextColectX/Y move to T's start, which also becomes the arc centre
                            ' below.
                            iTextColectX = stKanwaHojo1(i, j).HojoLineT.stPoint.ptX
                            iTextColectY = stKanwaHojo1(i, j).HojoLineT.stPoint.ptY
                            iEnLineX = stKanwaHojo1(i, j).HojoLineT.enPoint.ptX
                            iEnLineY = stKanwaHojo1(i, j).HojoLineT.enPoint.ptY
                            UboundCnt = UBound(sArrayJ)
                            ' Line T fills the pending slot, then the array grows.
                            sArrayJ(UboundCnt) = iTextColectX & " " & iTextColectY & " " & iEnLineX & " " & iEnLineY
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                            ' T's direction, kept in PGpnt2.
                            PGpnt2.ptX = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtX
                            PGpnt2.ptY = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtY
                            ' MyCal.Vector ends up as T's unit vector. The bisector rotation below
                            ' turns that vector, not the C direction set above.
                            MyCal.Vector.amtX = PGpnt2.ptX
                            MyCal.Vector.amtY = PGpnt2.ptY
                            ' Dot on T's direction at the arc radius from pnt.
                            dAgl03 = iStLineX + dArcLngAngl * PGpnt2.ptX
                            dAgl04 = iStLineY + dArcLngAngl * PGpnt2.ptY
                            ' T's direction is normalised to [0, 2π) the same way as C's.
                            If iEnLineX - iTextColectX = 0 Then
                                If iEnLineY > iTextColectY Then
                                    dLnPos2 = PI / 2
                                Else
                                    dLnPos2 = PI / 2 + PI
                                End If
                            ElseIf iEnLineX - iTextColectX > 0 Then
                                If iEnLineY >= iTextColectY Then
                                    dLnPos2 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX))
                                Else
                                    dLnPos2 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI * 2
                                End If
                            Else
                                dLnPos2 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI
                            End If


                            ' Line type goes back to 1 for this entry's dots, arc and label.
                            UboundCnt = UBound(sArrayJ)
                            sArrayJ(UboundCnt) = "lt" & 1
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                            UboundCnt = UBound(sArrayJ)
                            ' Dot on C's direction.
                            sArrayJ(UboundCnt) = "ci " & dAgl01 & " " & dAgl02 & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増

                            UboundCnt = UBound(sArrayJ)
                            sArrayJ(UboundCnt) = "ci " & dAgl03 & " " & dAgl04 & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                            ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                            ' Chooses the start and end order whose counter-clockwise sweep is
                            ' under 180°, so the arc marks the opening between C and T.
                            If dLnPos1 - dLnPos2 > 0 Then
                                ' A difference over π means the short way runs from C past 2π to
                                ' T. For example, C at 350° and T at 10° give an arc from 350° to
                                ' 10°.
                                If dLnPos1 - dLnPos2 > PI Then
                                    dAngMin = MyCal.RadToDeg(dLnPos1)
                                    dAngMax = MyCal.RadToDeg(dLnPos2)
                                    ' stHrfLine1 is T's direction rotated by half the sweep; it is
                                    ' the ray the label sits on.
                                    stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtX
                                    stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtY
                                Else
                                    ' A difference of at most π gives an arc from T up to C. For
                                    ' example, C at 100° and T at 40° give 40° to 100°.
                                    dAngMin = MyCal.RadToDeg(dLnPos2)
                                    dAngMax = MyCal.RadToDeg(dLnPos1)
                                    stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtX
                                    stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtY
                                End If
                            ElseIf dLnPos2 - dLnPos1 > 0 Then
                                ' T is ahead of C; these are the same two cases mirrored.
                                If dLnPos2 - dLnPos1 > PI Then
                                    ' For example, C at 10° and T at 350° give an arc from 350° to
                                    ' 10°.
                                    dAngMin = MyCal.RadToDeg(dLnPos2)
                                    dAngMax = MyCal.RadToDeg(dLnPos1)
                                    stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtX
                                    stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtY
                                Else
                                    ' For example, C at 40° and T at 100° give 40° to 100°.
                                    dAngMin = MyCal.RadToDeg(dLnPos1)
                                    dAngMax = MyCal.RadToDeg(dLnPos2)
                                    stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtX
                                    stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtY
                                End If
                            End If

                            UboundCnt = UBound(sArrayJ)
                            ' The arc is centred at HojoLineT's start, while the dots and the
                            ' label are measured from pnt.
                            sArrayJ(UboundCnt) = "ci " & iTextColectX & " " & iTextColectY & " " & dArcLngAngl & " " & dAngMin & " " & dAngMax
                            ' The arc fills the pending slot, then the array grows.
                            ReDim Preserve sArrayJ(UboundCnt + 1)
                            ' Label point on the half-sweep ray at the arc radius from pnt.
                            dAgl05 = iStLineX + dArcLngAngl * stHrfLine1.vctX
                            dAgl06 = iStLineY + dArcLngAngl * stHrfLine1.vctY
                            ' The label reads outward along that ray.
                            iTextSx = dAgl05 - iStLineX
                            iTextSy = dAgl06 - iStLineY
                            ' This direction is used for the outward push and the sideways normal.
                            dx = MyCal.AxisToUnitC(iStLineX, iStLineY, dAgl05, dAgl06).amtX
                            dy = MyCal.AxisToUnitC(iStLineX, iStLineY, dAgl05, dAgl06).amtY
                            ' An ang2 of 0 prints ang alone. Otherwise ang2 is printed with its
                            ' supplement, so 60 gives "60°( 120°)".
                            If stKanwaHojo1(i, j).ang2 = 0 Then
                                ' With ang2 at 0 only ang is printed, with one decimal at most.
                                sKanwaTxt = Format(stKanwaHojo1(i, j).ang, "###.#") & "°"
                            Else
                                sKanwaTxt = Format(stKanwaHojo1(i, j).ang2, "###.#") & "°( " & Format(180 - stKanwaHojo1(i, j).ang2, "###.#") & "°)"
                            End If

                            ' Same quarter-width push along the ray and half-height push sideways
                            ' as the other angle labels.
                            dtp = 1 * siTxtTypeW / 2 / iScale / 2
                            ' Outward push along the label ray.
                            dAgl05 = dAgl05 + dx * dtp
                            dAgl06 = dAgl06 + dy * dtp
                            MyCal.Vector.amtX = dx
                            MyCal.Vector.amtY = dy
                            ' dAgl10 and dAgl11 hold the normal of the label ray, used for the
                            ' half-height sideways shift.
                            dAgl10 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                            dAgl11 = MyCal.NormalVectorRC(MyCal.Vector).amtY
                            dAgl05 = dAgl05 + dAgl10 * siTxtTypeH / 2 / iScale
                            dAgl06 = dAgl06 + dAgl11 * siTxtTypeH / 2 / iScale

                            UboundCnt = UBound(sArrayJ)
                            ' The label fills the pending slot, then the array grows.
                            sArrayJ(UboundCnt) = "ch " &  dAgl05 & " " & dAgl06 & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt
                            ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                        End If
                    Next
                Next
            End If

            ' Second-side auxiliary marks appear only in RinchiMode 0.
            If RinchiMode = 0 Then
                ' Second-side auxiliary marks need bKanwa2 and bCalcul.
                If bKanwa2 = True And bCalcul = True Then
                    dArcLngAngl = (3 + siTxtTypeH * 0.5 * 5) / iScale
                    ' Each present stKanwaHojo2 entry gives the same set of records as on the
                    ' first side.
                    For i = 0 To stKanwaHojo2.GetLength(0) - 1
                        For j = 0 To stKanwaHojo2.GetLength(1) - 1
                            If stKanwaHojo2(i, j).HojoLineC.stPoint.ptX <> 0 Or stKanwaHojo2(i, j).HojoLineC.stPoint.ptY <> 0 Then
                                ' pnt again anchors the dots and the label.
                                iStLineX = stKanwaHojo2(i, j).pnt.ptX
                                iStLineY = stKanwaHojo2(i, j).pnt.ptY
                                iTextColectX = stKanwaHojo2(i, j).HojoLineC.stPoint.ptX
                                iTextColectY = stKanwaHojo2(i, j).HojoLineC.stPoint.ptY
                                iEnLineX = stKanwaHojo2(i, j).HojoLineC.enPoint.ptX
                                iEnLineY = stKanwaHojo2(i, j).HojoLineC.enPoint.ptY
                                UboundCnt = UBound(sArrayJ)
                                sArrayJ(UboundCnt) = "lt" & 3
                                ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                                ' The array grows first and line C goes into the old pending slot.
                                UboundCnt = UBound(sArrayJ)                 'スペースを１つ大きくする
                                ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                                sArrayJ(UboundCnt) = iTextColectX & " " & iTextColectY & " " & iEnLineX & " " & iEnLineY
                                ' C's direction, kept in PGpnt and MyCal.Vector.
                                PGpnt.ptX = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtX
                                PGpnt.ptY = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtY
                                MyCal.Vector.amtX = PGpnt.ptX
                                MyCal.Vector.amtY = PGpnt.ptY
                                ' The second side keeps its dot points in dAgl07 to dAgl10.
                                dAgl07 = iStLineX + dArcLngAngl * PGpnt.ptX
                                dAgl08 = iStLineY + dArcLngAngl * PGpnt.ptY
                                ' C's direction is normalised to [0, 2π) as on the first side.
                                If iEnLineX - iTextColectX = 0 Then
                                    If iEnLineY > iTextColectY Then
                                        dLnPos1 = PI / 2
                                    Else
                                        dLnPos1 = PI / 2 + PI
                                    End If
                                ElseIf iEnLineX - iTextColectX > 0 Then
                                    If iEnLineY >= iTextColectY Then
                                        dLnPos1 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX))
                                    Else
                                        dLnPos1 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI * 2
                                    End If
                                Else
                                    dLnPos1 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI
                                End If


                                ' Switch to T; its start becomes the arc centre.
                                iTextColectX = stKanwaHojo2(i, j).HojoLineT.stPoint.ptX
                                iTextColectY = stKanwaHojo2(i, j).HojoLineT.stPoint.ptY
                                iEnLineX = stKanwaHojo2(i, j).HojoLineT.enPoint.ptX
                                iEnLineY = stKanwaHojo2(i, j).HojoLineT.enPoint.ptY
                                UboundCnt = UBound(sArrayJ)
                                sArrayJ(UboundCnt) = iTextColectX & " " & iTextColectY & " " & iEnLineX & " " & iEnLineY
                                ReDim Preserve sArrayJ(UboundCnt + 1)
                                ' PGpnt is overwritten with T's direction here. The first side
                                ' keeps T in PGpnt2, which leaves the same value in MyCal.Vector.
                                PGpnt.ptX = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtX
                                PGpnt.ptY = MyCal.AxisToUnitC(iTextColectX, iTextColectY, iEnLineX, iEnLineY).amtY
                                MyCal.Vector.amtX = PGpnt.ptX
                                MyCal.Vector.amtY = PGpnt.ptY
                                ' Dot on T's direction at the arc radius.
                                dAgl09 = iStLineX + dArcLngAngl * PGpnt.ptX
                                dAgl10 = iStLineY + dArcLngAngl * PGpnt.ptY
                                If iEnLineX - iTextColectX = 0 Then
                                    If iEnLineY > iTextColectY Then
                                        dLnPos2 = PI / 2
                                    Else
                                        dLnPos2 = PI / 2 + PI
                                    End If
                                ElseIf iEnLineX - iTextColectX > 0 Then
                                    If iEnLineY >= iTextColectY Then
                                        dLnPos2 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX))
                                    Else
                                        dLnPos2 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI * 2
                                    End If
                                Else
                                    dLnPos2 = Atan((iEnLineY - iTextColectY) / (iEnLineX - iTextColectX)) + PI
                                End If

                                ' Line type 1 for the dots, arc and label.
                                UboundCnt = UBound(sArrayJ)
                                sArrayJ(UboundCnt) = "lt" & 1
                                ReDim Preserve sArrayJ(UboundCnt + 1)
                                UboundCnt = UBound(sArrayJ)
                                sArrayJ(UboundCnt) = "ci " & dAgl07 & " " & dAgl08 & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                                ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増
                                UboundCnt = UBound(sArrayJ)
                                sArrayJ(UboundCnt) = "ci " & dAgl09 & " " & dAgl10 & " " & (siTxtTypeH / 10) / iScale * 2 & " " & 0 & " " & 360  '中心座標１
                                ReDim Preserve sArrayJ(UboundCnt + 1)       'スペース増

                                ' The same choice of arc order and label ray as on the first side.
                                If dLnPos1 - dLnPos2 > 0 Then
                                    If dLnPos1 - dLnPos2 > PI Then
                                        dAngMin = MyCal.RadToDeg(dLnPos1)
                                        dAngMax = MyCal.RadToDeg(dLnPos2)
                                        stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtX
                                        stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtY
                                    Else
                                        dAngMin = MyCal.RadToDeg(dLnPos2)     'RadToDeg:ラジアンを度に変換
                                        dAngMax = MyCal.RadToDeg(dLnPos1)
                                        stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtX
                                        stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtY
                                    End If
                                ElseIf dLnPos2 - dLnPos1 > 0 Then
                                    If dLnPos2 - dLnPos1 > PI Then
                                        dAngMin = MyCal.RadToDeg(dLnPos2)
                                        dAngMax = MyCal.RadToDeg(dLnPos1)
                                        stHrfLine1.vctX = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtX
                                        stHrfLine1.vctY = MyCal.VctRotationC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2) - PI).amtY
                                    Else
                                        dAngMin = MyCal.RadToDeg(dLnPos1)
                                        dAngMax = MyCal.RadToDeg(dLnPos2)
                                        stHrfLine1.vctX = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtX
                                        stHrfLine1.vctY = MyCal.VctRotationWC(MyCal.Vector, MyCal.DegToRad((dAngMax - dAngMin) / 2)).amtY
                                    End If
                                End If

                                UboundCnt = UBound(sArrayJ)
                                ' The arc is centred on T's start.
                                sArrayJ(UboundCnt) = "ci " & iTextColectX & " " & iTextColectY & " " & dArcLngAngl & " " & dAngMin & " " & dAngMax
                                ReDim Preserve sArrayJ(UboundCnt + 1)
                                ' Label point on the half-sweep ray from pnt.
                                dAgl05 = iStLineX + dArcLngAngl * stHrfLine1.vctX
                                dAgl06 = iStLineY + dArcLngAngl * stHrfLine1.vctY
                                iTextSx = dAgl05 - iStLineX
                                iTextSy = dAgl06 - iStLineY
                                dx = MyCal.AxisToUnitC(iStLineX, iStLineY, dAgl05, dAgl06).amtX
                                dy = MyCal.AxisToUnitC(iStLineX, iStLineY, dAgl05, dAgl06).amtY
                                ' An ang2 of 0 prints ang alone; otherwise ang2 is printed with
                                ' its supplement.
                                If stKanwaHojo2(i, j).ang2 = 0 Then

                                    sKanwaTxt = Format(stKanwaHojo2(i, j).ang, "###.#") & "°"

                                Else
                                    sKanwaTxt = Format(stKanwaHojo2(i, j).ang2, "###.#") & "°( " & Format(180 - stKanwaHojo2(i, j).ang2, "###.#") & "°)"

                                End If
                                ' Same quarter-width outward push as the other angle labels.
                                dtp = 1 * siTxtTypeW / 2 / iScale / 2
                                dAgl05 = dAgl05 + dx * dtp
                                dAgl06 = dAgl06 + dy * dtp
                                MyCal.Vector.amtX = dx
                                MyCal.Vector.amtY = dy
                                ' dAgl10 is reused for the normal's x. The dot that uses it has
                                ' already been written above, so moving that write below here
                                ' would change the dot.
                                dAgl10 = MyCal.NormalVectorRC(MyCal.Vector).amtX
                                dAgl11 = MyCal.NormalVectorRC(MyCal.Vector).amtY
                                dAgl05 = dAgl05 + dAgl10 * siTxtTypeH / 2 / iScale
                                dAgl06 = dAgl06 + dAgl11 * siTxtTypeH / 2 / iScale

                                UboundCnt = UBound(sArrayJ)
                                ' The last label fills the pending slot. The final "#" then goes
                                ' into the next one.
                                sArrayJ(UboundCnt) = "ch " &  dAgl05 & " " & dAgl06 & " " & iTextSx & " " & iTextSy & " " & Chr(34) & sKanwaTxt
                                ReDim Preserve sArrayJ(UboundCnt + 1)           'スペース増
                            End If
                        Next
                    Next
                End If
            End If
        End If

        '================================================================================
        UboundCnt = UBound(sArrayJ)
        ' Fills the pending slot with "#" so the file ends on it.
        sArrayJ(UboundCnt) = "#"                 '最終行に＃を印字.後の変更を可能とする
        ' WriteAllLines replaces the whole file. On .NET Framework, Encoding.Default is the system
        ' ANSI code page, so the Japanese labels are stored in that code page.
        System.IO.File.WriteAllLines(sFilePathJ, sArrayJ, Encoding.Default)
    End Sub
#End Region

End Class

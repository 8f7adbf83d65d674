' Reads a line-based drawing text file and pulls several things from it: layer-group scales,
' character width and height tables, the current layer group, layer, line type and text type, and
' the line records that begin with a space. It then chains those line segments end to end to find
' up to two closed outlines. TextIn must run before TextOprtn, because it fills iLyrNm, sCW, sCH
' and iScale. TextOprtn reads them to choose the character size and to compare an override layer
' group's scale with the file's. LayerSep and OrgnBrk split space-separated records into a fixed
' number of columns.
Imports System.IO
Imports ClassLibraryThings

Partial Public Class TextWork
    Public Property bRikakDstWrite As Boolean
    Public Property bCntrAnglWrite As Boolean
    Public Property bHojoSenWrite As Boolean
    Public Property RinchiMode As Integer = 0
    'レイヤー名配列
    Dim iLyrNm(15) As Double
    ''' <summary>
    ''' Ten width and ten height entries, filled by TextIn from the hcw and hch lines and indexed by
    ''' text type minus one in TextOprtn; the tenth entry keeps the space that precedes it.
    ''' </summary>
    Dim sCW(9) As String, sCH(9) As String
    ''' <summary>
    ''' Scale of the override layer group, 1 divided by that group's iLyrNm entry, compared with
    ''' iScale in TextOprtn.
    ''' </summary>
    Dim iCngScale As Double

    ''' <summary>
    ''' Splits an hs line into 16 values. The space search starts at index 2 to step over the
    ''' prefix, and fields 0 to 14 are the text between consecutive spaces. Field 15 is everything
    ''' from the sixteenth space on, so it keeps a leading space that Val ignores. For the default
    ''' line in TextIn, fields 0 to 14 are "100" and field 15 is " 1". The line needs at least
    ''' sixteen spaces after the prefix.
    ''' </summary>
    Public Function LayerSep(sLayerScale As String) As String()
        'hs(16 cnt)要素を含んだstring数列
        Dim iVal As Integer
        Dim iLayerScale(15) As Integer, sLayerScale_Cln(15) As String

        iLayerScale(0) = sLayerScale.IndexOf(" ", 2)
        For iVal = 1 To 15
            iLayerScale(iVal) = sLayerScale.IndexOf(" ", iLayerScale(iVal - 1) + 1)
        Next
        For iVal = 0 To 14
            sLayerScale_Cln(iVal) = sLayerScale.Substring(iLayerScale(iVal) + 1, iLayerScale(iVal + 1) - iLayerScale(iVal) - 1)
        Next
        iVal = 15
        sLayerScale_Cln(iVal) = sLayerScale.Substring(iLayerScale(iVal))
        Return sLayerScale_Cln
    End Function
    ''' <summary>
    ''' Splits a record into five columns by the 1-based InStr positions of its first four spaces.
    ''' Column 0 runs through the first space, columns 1 to 3 each run from after one space through
    ''' the next, keeping a trailing space, and column 4 is what follows the fourth space. For " 1 2
    ''' 3 4" the columns are " ", "1 ", "2 ", "3 " and "4".
    ''' </summary>
    Public Function OrgnBrk(Org As String) As String()
        '--Orgnをブレイク--
        Dim iCnt As Integer, iSpc(3) As Integer, iLen As Integer, sBrk(4) As String

        iLen = Len(Org)
        'SpaceをさがしiSpc()に保存
        iCnt = 0
        iSpc(iCnt) = InStr(1, Org, " ")
        For iCnt = 1 To 3
            iSpc(iCnt) = InStr(1 + iSpc(iCnt - 1), Org, " ")
        Next
        'カラムに分解
        iCnt = 0
        sBrk(iCnt) = Left(Org, iSpc(iCnt))
        For iCnt = 1 To 3
            sBrk(iCnt) = Mid(Org, 1 + iSpc(iCnt - 1), iSpc(iCnt) - iSpc(iCnt - 1))
        Next
        iCnt = 4
        sBrk(iCnt) = Right(Org, iLen - iSpc(iCnt - 1))
        Return sBrk
    End Function
    ''' <summary>
    ''' Makes several ordered passes over the file's lines, each relying on the earlier ones: header
    ''' keys, the hs scale line, the hcw and hch size tables, then line records, then the
    ''' closed-outline search.
    ''' </summary>
    Public Sub TextIn()
        'x1ｘ2,x2x13,x3x3 文字列から変換
        Dim x3mo As Double, y3mo As Double, x4mo As Double, y4mo As Double, x5mo As Double, y5mo As Double
        Dim x1mo As Double, y1mo As Double
        Dim LineNum As Integer, Ln As String
        Dim iCnt As Integer, iCnt2 As Integer
        Dim Start As Integer
        Dim DwnR As Integer
        Dim iSpc(9) As Integer, Yomi As Object, sDaihyo(4) As String

        '<---  Text()の中からレイヤーグループ・レイヤー・線種・文字種を収集しCadData構造体に代入する。。
        'ファイル入力
        Dim stLineRng As List(Of Integer)
        stLineRng = New List(Of Integer)

        ' Lines are decoded with Encoding.Default, the system's ANSI code page.
        sArrayJ = File.ReadAllLines(sFilePathJ, System.Text.Encoding.Default)
        LineNum = UBound(sArrayJ)
        For iCnt = 0 To LineNum
            Ln = sArrayJ(iCnt)
            ' Each key keeps only the last character of its line, so values are single characters,
            ' and a later line with the same key overwrites an earlier one.
            If Left(Ln, 2) = "lg" Then sLayerG = Right(Ln, 1)
            If Left(Ln, 2) = "ly" Then sLayerY = Right(Ln, 1)
            If Left(Ln, 2) = "lc" Then iLnType = CInt(Right(Ln, 1))
            If Left(Ln, 2) = "cn" Then iTxtType = CInt(Right(Ln, 1))
        Next
        ' A file with no cn line, or with cn 0, falls back to text type 10, which TextOprtn maps
        ' to the last width and height entries.
        If iTxtType = 0 Then iTxtType = 10

        Dim sLayS As String
        ' Used when the file has no hs line: every group scale is 100 except group 15, which is 1.
        ' When there are several hs lines, the last one wins.
        sLayS = "hs 100 100 100 100 100 100 100 100 100 100 100 100 100 100 100 1"
        For iCnt = 0 To LineNum
            Ln = sArrayJ(iCnt)
            If Left(Ln, 2) = "hs" Then sLayS = Ln
        Next
        iCnt = 0
        For Each Yomi In LayerSep(sLayS)
            iLyrNm(iCnt) = Val(Yomi)
            iCnt = iCnt + 1
        Next

        Dim y As Integer

        ' Maps the layer group, a hexadecimal digit, to index 0 to 15 in iLyrNm; any other text
        ' goes through Val, so a non-numeric character gives index 0. Example: group "a" gives
        ' index 10, and with the default hs line iScale = 1 / 100 = 0.01.
        If sLayerG = "a" Or sLayerG = "A" Then
            y = 10
        ElseIf sLayerG = "b" Or sLayerG = "B" Then
            y = 11
        ElseIf sLayerG = "c" Or sLayerG = "C" Then
            y = 12
        ElseIf sLayerG = "d" Or sLayerG = "D" Then
            y = 13
        ElseIf sLayerG = "e" Or sLayerG = "E" Then
            y = 14
        ElseIf sLayerG = "f" Or sLayerG = "F" Then
            y = 15
        Else
            y = CInt(Val(sLayerG))
        End If
        iScale = 1 / iLyrNm(y)

        For iCnt = 0 To LineNum
            Ln = sArrayJ(iCnt)
            ' hcw and hch lines carry ten values after the three-letter prefix and are parsed like
            ' LayerSep: the space search starts at index 3, entries 0 to 8 sit between spaces, and
            ' entry 9 keeps its leading space.
            If Left(Ln, 3) = "hcw" Then
                iCnt2 = 0
                iSpc(iCnt2) = Ln.IndexOf(" ", 3)
                For iCnt2 = 1 To 9
                    iSpc(iCnt2) = Ln.IndexOf(" ", iSpc(iCnt2 - 1) + 1)
                Next
                For iCnt2 = 1 To 9
                    sCW(iCnt2 - 1) = Ln.Substring(iSpc(iCnt2 - 1) + 1, iSpc(iCnt2) - iSpc(iCnt2 - 1) - 1)
                Next
                iCnt2 = 10
                sCW(iCnt2 - 1) = Ln.Substring(iSpc(iCnt2 - 1))
            End If

            If Left(Ln, 3) = "hch" Then
                iCnt2 = 0
                iSpc(iCnt2) = Ln.IndexOf(" ", 3)
                For iCnt2 = 1 To 9
                    iSpc(iCnt2) = Ln.IndexOf(" ", iSpc(iCnt2 - 1) + 1)
                Next
                For iCnt2 = 1 To 9
                    sCH(iCnt2 - 1) = Ln.Substring(iSpc(iCnt2 - 1) + 1, iSpc(iCnt2) - iSpc(iCnt2 - 1) - 1)
                Next
                iCnt2 = 10
                sCH(iCnt2 - 1) = Ln.Substring(iSpc(iCnt2 - 1))
            End If
        Next

        '↑--- sArrayJ(文字列)の中からレイヤーグループ・レイヤー・線種・文字種を収集しCadData構造体に代入する。。

        '<---  Text()の中からライン・ポリラインを収集しLine/PolyLine構造体を作成。エリア機能のマトリックスを作成。
        '文字列データから線の数を数える
        DwnR = 0
        LineNum = UBound(sArrayJ)
        Dim sCnt As Integer
        sCnt = 0
        For iCnt = 0 To LineNum
            Ln = sArrayJ(iCnt)
            ' A line record starts with a space and holds a start and end point as four numbers;
            ' the second test only excludes a line that is a single space. Each record yields one
            ' stLine entry and two stPolyLine points, so the arrays are sized to the count and
            ' twice the count, with one empty slot when there are none.
            If Left(Ln, 1) = " " And Left(Ln, 2) <> " " Then
                sCnt = sCnt + 1
                DwnR = 1
            End If
        Next
        If sCnt <> 0 Then
            ReDim stLine(sCnt - 1)
        Else
            ReDim stLine(0)
        End If

        If sCnt <> 0 Then
            ReDim stPolyLine(sCnt * 2 - 1)
        Else
            ReDim stPolyLine(0)
        End If

        If DwnR = 1 Then
            Dim PLCnt As Integer
            Dim LInCnt As Integer
            PLCnt = 0
            LInCnt = 0
            For iCnt = 0 To LineNum
                Ln = sArrayJ(iCnt)
                If Left(Ln, 1) = " " And Left(Ln, 2) <> " " Then
                    Start = Len(Ln)
                    iCnt2 = 0
                    ' InStr is 1-based here, so iSpc(0) is 1 and sDaihyo(0) is the leading space
                    ' alone; fields 1 to 3 keep a trailing space that Val skips. Example: " 0 0 10
                    ' 0" gives a line from (0,0) to (10,0).
                    iSpc(iCnt2) = InStr(1, Ln, " ", vbTextCompare)
                    For iCnt2 = 1 To 3
                        iSpc(iCnt2) = InStr(1 + iSpc(iCnt2 - 1), Ln, " ", vbTextCompare)
                    Next

                    iCnt2 = 0
                    sDaihyo(iCnt2) = Left(Ln, iSpc(iCnt2))
                    For iCnt2 = 1 To 3
                        sDaihyo(iCnt2) = Mid(Ln, 1 + iSpc(iCnt2 - 1), iSpc(iCnt2) - iSpc(iCnt2 - 1))
                    Next
                    iCnt2 = 4
                    sDaihyo(iCnt2) = Right(Ln, Start - iSpc(iCnt2 - 1))

                    stLine(LInCnt).stPoint.ptX = Val(sDaihyo(1))
                    stLine(LInCnt).stPoint.ptY = Val(sDaihyo(2))
                    stLine(LInCnt).enPoint.ptX = Val(sDaihyo(3))
                    stLine(LInCnt).enPoint.ptY = Val(sDaihyo(4))
                    LInCnt = LInCnt + 1

                    ' Line k occupies stPolyLine entries 2k and 2k+1.
                    stPolyLine(PLCnt).ptX = Val(sDaihyo(1))
                    stPolyLine(PLCnt).ptY = Val(sDaihyo(2))
                    stPolyLine(PLCnt + 1).ptX = Val(sDaihyo(3))
                    stPolyLine(PLCnt + 1).ptY = Val(sDaihyo(4))
                    PLCnt = PLCnt + 2
                End If
            Next
        End If
        'stLineRng --  stLineの添え字を大量に保持するためのフラグリスト。

        Dim AreaCnt As Integer, LineRange As Integer, Cnt3 As Integer, PLn As Integer
        ' The outline arrays get an upper bound of twice the last line index and are trimmed when
        ' an outline closes. stLineRng collects the indexes of lines already used in a chain, so
        ' later starting lines skip them.
        LineNum = UBound(stLine)
        ReDim stPolylineRng1((LineNum) * 2)
        ReDim stPolylineRng2((LineNum) * 2)
        ClosedAreaCnt = 0
        For iCnt = 0 To LineNum
            AreaCnt = 0
            LineRange = 0
            PLn = 0
            'LineRngに登録済みの場合は回避
            If stLineRng.Contains(iCnt) Then Continue For
' Each pass extends the chain by one line. x3,y3 is the chain's first point, x4,y4 is the point to
' match, x5,y5 is the far end of the last attached line, and Start is the line to skip. AreaCnt
' caps the passes at the line count, so a chain that never closes still ends.
LeftLoop:
            If AreaCnt = LineNum + 1 Then GoTo NextChk
            If LineRange = 0 Then
                x3mo = stLine(iCnt).stPoint.ptX
                y3mo = stLine(iCnt).stPoint.ptY
                x4mo = stLine(iCnt).enPoint.ptX
                y4mo = stLine(iCnt).enPoint.ptY
                Start = iCnt
            ElseIf PLn = 1 Then
                ' The chain closes when the far end returns to the first point within 0.0001. That
                ' point is stored last, so first and last points are equal, and the array is
                ' trimmed to LineRange + 1 points. Only the first two closed outlines are kept.
                If LineRange <> 0 And Math.Abs(x3mo - x5mo) < 0.0001 And Math.Abs(y3mo - y5mo) < 0.0001 Then
                    If ClosedAreaCnt = 0 Then
                        stPolylineRng1(LineRange).ptX = x5mo
                        stPolylineRng1(LineRange).ptY = y5mo
                        System.Windows.Forms.MessageBox.Show("閉じた領域が見つかりました。No.1" & vbCrLf & "変更する際は「削除」後にポイント入力から始めます。", "通知")
                    ElseIf ClosedAreaCnt = 1 Then
                        stPolylineRng2(LineRange).ptX = x5mo
                        stPolylineRng2(LineRange).ptY = y5mo
                        System.Windows.Forms.MessageBox.Show("閉じた領域が見つかりました。No.2" & vbCrLf & "変更する際は「削除」後にポイント入力から始めます。", "通知")
                    End If
                    ClosedAreaCnt = ClosedAreaCnt + 1
                    If ClosedAreaCnt = 1 Then
                        ReDim Preserve stPolylineRng1(LineRange)
                    ElseIf ClosedAreaCnt = 2 Then
                        ReDim Preserve stPolylineRng2(LineRange)
                    End If
                    GoTo NextChk
                End If
                ' The chain is still open, so the far end becomes the next point to match.
                x4mo = x5mo
                y4mo = y5mo
            End If
            PLn = 0
            ' A line may join by its start or its end point, within 0.0001 on both axes, so lines
            ' drawn in either direction chain together. The first match ends the scan and its
            ' other end becomes x5,y5. On the first match, slot 0 gets the chain's first point and
            ' the starting line is marked used.
            For Cnt3 = 0 To LineNum
                If Cnt3 = Start Then GoTo Cnt2 '自分?
                x1mo = stLine(Cnt3).stPoint.ptX
                y1mo = stLine(Cnt3).stPoint.ptY
                '始点
                If Math.Abs(x4mo - x1mo) < 0.0001 And Math.Abs(y4mo - y1mo) < 0.0001 Then
                    If LineRange = 0 Then
                        If ClosedAreaCnt = 0 Then
                            stPolylineRng1(0).ptX = x3mo
                            stPolylineRng1(0).ptY = y3mo
                        ElseIf ClosedAreaCnt = 1 Then
                            stPolylineRng2(0).ptX = x3mo
                            stPolylineRng2(0).ptY = y3mo
                        End If
                        LineRange = LineRange + 1
                        stLineRng.Add(iCnt)
                    End If
                    If ClosedAreaCnt = 0 Then
                        stPolylineRng1(LineRange).ptX = x1mo
                        stPolylineRng1(LineRange).ptY = y1mo
                    ElseIf ClosedAreaCnt = 1 Then
                        stPolylineRng2(LineRange).ptX = x1mo
                        stPolylineRng2(LineRange).ptY = y1mo
                    End If
                    stLineRng.Add(Cnt3)
                    x5mo = stLine(Cnt3).enPoint.ptX
                    y5mo = stLine(Cnt3).enPoint.ptY
                    LineRange = LineRange + 1
                    PLn = 1
                    Start = Cnt3
                    Exit For
                End If
                x1mo = stLine(Cnt3).enPoint.ptX
                y1mo = stLine(Cnt3).enPoint.ptY
                '終点
                If Math.Abs(x4mo - x1mo) < 0.0001 And Math.Abs(y4mo - y1mo) < 0.0001 Then
                    If LineRange = 0 Then
                        If ClosedAreaCnt = 0 Then
                            stPolylineRng1(0).ptX = x3mo
                            stPolylineRng1(0).ptY = y3mo
                        ElseIf ClosedAreaCnt = 1 Then
                            stPolylineRng2(0).ptX = x3mo
                            stPolylineRng2(0).ptY = y3mo
                        End If
                        LineRange = LineRange + 1
                        stLineRng.Add(iCnt)
                    End If
                    If ClosedAreaCnt = 0 Then
                        stPolylineRng1(LineRange).ptX = x1mo
                        stPolylineRng1(LineRange).ptY = y1mo
                    ElseIf ClosedAreaCnt = 1 Then
                        stPolylineRng2(LineRange).ptX = x1mo
                        stPolylineRng2(LineRange).ptY = y1mo
                    End If
                    stLineRng.Add(Cnt3)
                    x5mo = stLine(Cnt3).stPoint.ptX
                    y5mo = stLine(Cnt3).stPoint.ptY
                    LineRange = LineRange + 1
                    PLn = 1
                    Start = Cnt3
                    Exit For
                End If
Cnt2:
            Next
            AreaCnt = AreaCnt + 1
            ' And binds tighter than Or, so the loop repeats after a line was attached while fewer
            ' than two outlines exist, or while nothing is attached yet. A chain that stops
            ' without closing leaves its lines in stLineRng. Example: (0,0)-(10,0),
            ' (10,0)-(10,10), (10,10)-(0,10) and (0,10)-(0,0) attach in order, and the next pass
            ' closes at (0,0), giving stPolylineRng1 five points.
            If ClosedAreaCnt < 2 And PLn = 1 Or LineRange = 0 Then
                GoTo LeftLoop
            End If
NextChk:
            If ClosedAreaCnt = 2 Then Exit For
        Next
        ' Outline arrays that received no closed outline are reduced to a single element.
        If ClosedAreaCnt = 0 Then
            ReDim stPolylineRng1(0)
            ReDim stPolylineRng2(0)
        ElseIf ClosedAreaCnt = 1 Then
            ReDim stPolylineRng2(0)
        End If
    End Sub
    ''' <summary>
    ''' Picks width and height from the tables TextIn filled, using iCngTxtType when it is non-zero
    ''' and iTxtType otherwise. Both are 1-based, so type 1 reads entry 0. It then derives the
    ''' override group's scale the same way TextIn does.
    ''' </summary>
    Public Sub TextOprtn()
        '文字種の決定
        If iCngTxtType = 0 Then
            If iTxtType = 0 Then
                siTxtTypeW = CSng(sCW(0))
            Else
                siTxtTypeW = CSng(sCW(iTxtType - 1))
            End If
        Else
            siTxtTypeW = CSng(sCW(iCngTxtType - 1))
        End If
        If iCngTxtType = 0 Then
            If iTxtType = 0 Then
                siTxtTypeH = CSng(sCH(0))
            Else
                siTxtTypeH = CSng(sCH(iTxtType - 1))
            End If
        Else
            siTxtTypeH = CSng(sCH(iCngTxtType - 1))
        End If

        Dim y As Integer

        If sCngLayerG = "a" Or sCngLayerG = "A" Then
            y = 10
        ElseIf sCngLayerG = "b" Or sCngLayerG = "B" Then
            y = 11
        ElseIf sCngLayerG = "c" Or sCngLayerG = "C" Then
            y = 12
        ElseIf sCngLayerG = "d" Or sCngLayerG = "D" Then
            y = 13
        ElseIf sCngLayerG = "e" Or sCngLayerG = "E" Then
            y = 14
        ElseIf sCngLayerG = "f" Or sCngLayerG = "F" Then
            y = 15
        Else
            y = CInt(Val(sCngLayerG))
        End If
        ' The two scales are compared exactly, so groups whose hs values are equal give no
        ' warning; for example, groups 1 and a both at 100.
        iCngScale = 1 / iLyrNm(y)
        If iCngScale <> iScale Then
            MessageBox.Show("レイヤグループの縮尺が異なるため正しく描画できません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

End Class

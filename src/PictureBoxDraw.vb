' Fits a set of line segments into a PictureBox and redraws them onto a fresh bitmap, along with
' numbered marker points, a red centre polyline and up to two building outlines. PositionMake must
' run first. It reads the segment endpoints in stLine, finds their bounding box, and sets the
' scale SclI and the pixel offsets MvX/MvY that every other method uses. World points map to
' pixels as x/SclI - MvX and -y/SclI - MvY, and Henkan and HenkanR convert between the two
' systems. SizeChng and the ViewMove methods change the scale or offsets and shift the stored
' markers to match, and LineWrite then paints everything from that state.
Imports System.Math
Imports ClassLibraryThings.Common

Public Class PictureBoxDraw
    Private _MyPictureBox As PictureBox
    Private _OpnFlg As Integer
    Private _RinchiMode As Integer

    ''' <summary>
    ''' Pixel offsets subtracted after a world coordinate is divided by SclI; PositionMake sets them
    ''' so the bounding-box centre lands in the middle of the box.
    ''' </summary>
    Private MvX, MvY As Single
    ''' <summary>
    ''' World units per pixel, so a larger value draws smaller; it is 0 until PositionMake runs, and
    ''' every transform divides by it.
    ''' </summary>
    Private SclI As Single
    ''' <summary>
    ''' Marker points held in pixel coordinates; an entry of exactly (0,0) counts as unset and is
    ''' skipped by drawing, zooming and panning.
    ''' </summary>
    Private PntNm() As Hairetsu.Point
    Private VlmNm() As Hairetsu.Point
    ''' <summary>
    ''' Centre of the segments' bounding box in world units, with Y already negated.
    ''' </summary>
    Dim AvX, AvY As Single
    ''' <summary>
    ''' Half the box width and height in pixels, as they were when PositionMake ran.
    ''' </summary>
    Dim PBX, PBY As Single
    Dim FlgType As Integer

    Public Sub New()
        OpnFlg = 0
        RinchiMode = 0
    End Sub

    Public Property MyPictureBox() As PictureBox
        Get
            Return _MyPictureBox
        End Get
        Set(ByVal value As PictureBox)
            _MyPictureBox = value
        End Set
    End Property

    ''' <summary>
    ''' 1 draws only stPolyLine1, 3 only stPolyLine2 and 2 both; any other value, including the
    ''' constructor's 0, draws neither outline.
    ''' </summary>
    Public Property OpnFlg() As Integer
        Get
            Return _OpnFlg
        End Get
        Set(ByVal Value As Integer)
            _OpnFlg = Value
        End Set
    End Property

    ''' <summary>
    ''' When 1, the outlines are labelled Bldg and Border instead of Bldg.1 and Bldg.2.
    ''' </summary>
    Public Property RinchiMode() As Integer
        Get
            Return _RinchiMode
        End Get
        Set(ByVal Value As Integer)
            _RinchiMode = Value
        End Set
    End Property

    Public Sub PointMake(ByVal X1 As Double, ByVal Y1 As Double, ByVal i As Integer)
        ' -1 clears the markers to a single zeroed, and so unset, entry; 0 restarts the list with
        ' one point.
        If i = -1 Then
            ReDim PntNm(0)
        ElseIf i = 0 Then
            ReDim PntNm(0)
            PntNm(0).ptX = X1
            PntNm(0).ptY = Y1
        Else
            ' ReDim Preserve keeps earlier markers; skipping an index leaves zeroed gaps that are
            ' treated as unset, and a smaller i truncates the list.
            ReDim Preserve PntNm(i)
            PntNm(i).ptX = X1
            PntNm(i).ptY = Y1
        End If
    End Sub
    Public Sub PositionMake()
        Dim i As Integer
        Dim X As Double
        Dim Y As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim MapMaxX As Single = -1000000000
        Dim MapMinX As Single = 1000000000
        Dim MapMaxY As Single = -1000000000
        Dim MapMinY As Single = 1000000000
        Dim SclX As Single
        Dim SclY As Single

        ' The box size is read now, so a later resize needs another PositionMake call.
        PBX = MyPictureBox.Width / 2
        PBY = MyPictureBox.Height / 2

        ' Y is negated so that world north points up on screen. If stLine has no elements, the
        ' sentinels stay in place, AvX and AvY come out 0, and the negative scale is lifted to 30
        ' below.
        For i = 0 To UBound(stLine)
            X = stLine(i).stPoint.ptX
            Y = stLine(i).stPoint.ptY * -1
            X2 = stLine(i).enPoint.ptX
            Y2 = stLine(i).enPoint.ptY * -1
            Dim TX As Single = X
            Dim TY As Single = Y
            Dim TX2 As Single = X2
            Dim TY2 As Single = Y2
            If MapMaxX < TX Then MapMaxX = TX
            If MapMaxX < TX2 Then MapMaxX = TX2
            If MapMinX > TX Then MapMinX = TX
            If MapMinX > TX2 Then MapMinX = TX2
            If MapMaxY < TY Then MapMaxY = TY
            If MapMaxY < TY2 Then MapMaxY = TY2
            If MapMinY > TY Then MapMinY = TY
            If MapMinY > TY2 Then MapMinY = TY2
        Next

        AvX = (MapMaxX + MapMinX) / 2
        AvY = (MapMaxY + MapMinY) / 2
        ' The larger ratio wins so both axes fit; e.g. a 12000-wide, 6000-high extent in a 400x300
        ' box gives 30 and 20, so 30 is used.
        SclX = (MapMaxX - MapMinX) / (PBX * 2)
        SclY = (MapMaxY - MapMinY) / (PBY * 2)

        If SclX > SclY Then
            SclI = SclX
        Else
            SclI = SclY
        End If

        ' A 20% margin keeps the outermost segments away from the box edges; 30 becomes 36.
        SclI = SclI * 1.2

        ' The scale is rounded up to the next step, so 36 becomes 40; anything under 30 becomes
        ' 30, and 800 or more becomes 1000.
        If SclI < 30 Then
            SclI = 30
        ElseIf SclI < 40 Then
            SclI = 40
        ElseIf SclI < 50 Then
            SclI = 50
        ElseIf SclI < 75 Then
            SclI = 75
        ElseIf SclI < 100 Then
            SclI = 100
        ElseIf SclI < 150 Then
            SclI = 150
        ElseIf SclI < 200 Then
            SclI = 200
        ElseIf SclI < 300 Then
            SclI = 300
        ElseIf SclI < 400 Then
            SclI = 400
        ElseIf SclI < 500 Then
            SclI = 500
        ElseIf SclI < 600 Then
            SclI = 600
        ElseIf SclI < 700 Then
            SclI = 700
        ElseIf SclI < 800 Then
            SclI = 800
        Else
            SclI = 1000
        End If

        ' With these offsets, AvX/SclI - MvX equals PBX, so the bounding-box centre draws at the
        ' box centre.
        MvX = AvX / SclI - PBX
        MvY = AvY / SclI - PBY

    End Sub
    ''' <summary>
    ''' Inverse of the drawing transform: it turns a pixel point into world coordinates and flips Y
    ''' back. The result comes only through the ByRef arguments.
    ''' </summary>
    Public Function Henkan(ByVal PntPX As Double, ByVal PntPY As Double, ByRef PntNX As Double, ByRef PntNY As Double)
        PntNX = (PntPX + MvX) * SclI
        PntNY = (PntPY + MvY) * SclI * -1
    End Function
    ''' <summary>
    ''' Turns world coordinates into pixels with the same formula LineWrite uses.
    ''' </summary>
    Public Function HenkanR(ByVal PntPX As Double, ByVal PntPY As Double, ByRef PntNX As Double, ByRef PntNY As Double)
        PntNX = PntPX / SclI - MvX
        PntNY = PntPY * -1 / SclI - MvY
    End Function

    Public Function FlgScl(ByRef SclGet As Integer)
        ' The scale is rounded to an Integer for the caller; CInt rounds halves to the even value.
        SclGet = CInt(SclI)
    End Function

    Public Function SizeChng(ByVal Mag As Single)
        Dim i As Integer
        Dim TX As Single
        Dim TY As Single
        Dim OldSclI As Single = SclI
        Dim OldMvX As Single = MvX
        Dim OldMvY As Single = MvY
        ' Mag above 1 raises world units per pixel and shrinks the picture; e.g. SclI 40 with Mag
        ' 0.5 gives 20 and doubles the drawing's size.
        SclI = OldSclI * Mag
        ' The offsets are recomputed from the bounding-box centre, so any earlier panning from
        ' ViewMoveX or ViewMoveY is dropped.
        MvX = AvX / SclI - PBX
        MvY = AvY / SclI - PBY

        If Not PntNm Is Nothing Then
            For i = 0 To UBound(PntNm)
                If Not (PntNm(i).ptX = 0 And PntNm(i).ptY = 0) Then
                    ' Each marker goes back to world units through the old scale and offsets, then
                    ' forward through the new ones, so it stays on the same map spot.
                    TX = (PntNm(i).ptX + OldMvX) * OldSclI
                    TY = (PntNm(i).ptY + OldMvY) * OldSclI
                    PntNm(i).ptX = TX / SclI - MvX
                    PntNm(i).ptY = TY / SclI - MvY
                End If
            Next i
        End If

    End Function
    Public Function ViewMoveX(ByVal Dst As Single)
        Dim i As Integer
        Dim TX As Single
        Dim OldMvX As Single = MvX
        ' Dst is in world units; every drawn point moves right by Dst/SclI pixels, e.g. 500 at
        ' scale 50 gives 10 pixels.
        MvX = OldMvX - Dst / SclI

        If Not PntNm Is Nothing Then
            For i = 0 To UBound(PntNm)
                If Not (PntNm(i).ptX = 0 And PntNm(i).ptY = 0) Then
                    ' The new pixel x works out to the old x plus Dst/SclI, matching the shift of
                    ' the lines.
                    TX = (PntNm(i).ptX + OldMvX) * SclI
                    PntNm(i).ptX = TX / SclI - MvX
                End If
            Next i
        End If
    End Function
    Public Function ViewMoveY(ByVal Dst As Single)
        Dim i As Integer
        Dim TY As Single
        Dim OldMvY As Single = MvY
        ' Positive Dst moves the drawing down by Dst/SclI pixels, the same way ViewMoveX moves it
        ' right.
        MvY = OldMvY - Dst / SclI

        If Not PntNm Is Nothing Then
            For i = 0 To UBound(PntNm)
                If Not (PntNm(i).ptX = 0 And PntNm(i).ptY = 0) Then
                    TY = (PntNm(i).ptY + OldMvY) * SclI
                    PntNm(i).ptY = TY / SclI - MvY
                End If
            Next i
        End If

    End Function
    Public Sub LineWrite()
        Dim XX As Double
        Dim Yy As Double
        Dim XX2 As Double
        Dim YY2 As Double
        Dim i As Integer
        Dim gS, gE, gS2, gE2 As Single
        Dim gT As String
        Dim FntSize As Integer = 12

        Dim MrkX As Single
        Dim MrkY As Single
        Dim c1x As Single
        Dim c1y As Single
        Dim c2x As Single
        Dim c2y As Single


        Dim fnt As Font

        Dim p1x As Single
        Dim p1y As Single
        Dim p2x As Single
        Dim p2y As Single

        Dim MrkSize As Single

        Dim MrkTxt As String

        Dim AryPnt() As Hairetsu.Point

        ' A new bitmap is made on each call, so every redraw starts blank; it replaces the box
        ' image at the end, and the old image is disposed.
        Dim PaperG As Bitmap = New Bitmap(MyPictureBox.Width, MyPictureBox.Height)
        Dim g As Graphics = Graphics.FromImage(PaperG)

        ' Every segment in stLine is drawn as a thin black line through the shared transform.
        For i = 0 To UBound(stLine)
            XX = stLine(i).stPoint.ptX
            Yy = stLine(i).stPoint.ptY * -1
            XX2 = stLine(i).enPoint.ptX
            YY2 = stLine(i).enPoint.ptY * -1

            p1x = XX
            p1y = Yy
            p2x = XX2
            p2y = YY2

            p1x = p1x / SclI - MvX
            p1y = p1y / SclI - MvY
            p2x = p2x / SclI - MvX
            p2y = p2y / SclI - MvY

            Dim p As New Pen(Color.Black, 1)
            g.DrawLine(p, p1x, p1y, p2x, p2y)
            p.Dispose()
        Next

        fnt = New Font("ＭＳ Ｐゴシック", FntSize)

        If Not PntNm Is Nothing Then
            ' If the first marker is unset, no markers are drawn at all, even when later entries
            ' hold points.
            If Not (PntNm(0).ptX = 0 And PntNm(0).ptY = 0) Then
                Dim p As New Pen(Color.Red, 1)

                MrkSize = 10

                For i = 0 To UBound(PntNm)
                    MrkX = PntNm(i).ptX
                    MrkY = PntNm(i).ptY

                    If Not (MrkX = 0 And MrkY = 0) Then

                        ' Labels are numbered from 1, so index 0 shows as No.1.
                        MrkTxt = "No." + (i + 1).ToString

                        g.DrawEllipse(p, MrkX - MrkSize / 2, MrkY - MrkSize / 2, MrkSize, MrkSize)
                        ' The 10-pixel circle is centred on the point; the label sits to its right
                        ' and above.
                        g.DrawString(MrkTxt, fnt, Brushes.Red, CType(MrkX + 7.5, Single), MrkY - 20)
                    End If
                Next
                p.Dispose()
            End If
        End If
        '中心線の描画
        If stPolyLineC(0).ptX <> 0 Then

            ' Consecutive points are joined as a polyline; the check above draws nothing when the
            ' first point's X is 0.
            For i = 1 To UBound(stPolyLineC)
                XX = stPolyLineC(i - 1).ptX
                Yy = stPolyLineC(i - 1).ptY * -1
                XX2 = stPolyLineC(i).ptX
                YY2 = stPolyLineC(i).ptY * -1
                Dim p As New Pen(Color.Red, 2)
                ' And binds tighter than Or, so a segment is skipped when either endpoint is
                ' (0,0).
                If Not (XX = 0 And Yy = 0 Or XX2 = 0 And YY2 = 0) Then
                    c1x = XX
                    c1y = Yy
                    c2x = XX2
                    c2y = YY2

                    c1x = c1x / SclI - MvX
                    c1y = c1y / SclI - MvY
                    c2x = c2x / SclI - MvX
                    c2y = c2y / SclI - MvY
                    g.DrawLine(p, c1x, c1y, c2x, c2y)
                End If
                p.Dispose()
            Next
        End If

        If (OpnFlg = 1 Or OpnFlg = 2) And Not stPolyLine1(0).ptX = 0 Then

            ' Each slot receives a drawn segment's start point in pixels; the last slot, and the
            ' slots of skipped segments, stay zero.
            ReDim AryPnt(UBound(stPolyLine1))

            For i = 1 To UBound(stPolyLine1)
                XX = stPolyLine1(i - 1).ptX
                Yy = stPolyLine1(i - 1).ptY * -1
                XX2 = stPolyLine1(i).ptX
                YY2 = stPolyLine1(i).ptY * -1
                If Not (XX = 0 And Yy = 0 Or XX2 = 0 And YY2 = 0) Then
                    gS = XX
                    gE = Yy
                    gS2 = XX2
                    gE2 = YY2
                    gS = gS / SclI - MvX
                    gE = gE / SclI - MvY
                    gS2 = gS2 / SclI - MvX
                    gE2 = gE2 / SclI - MvY
                    AryPnt(i - 1).ptX = gS
                    AryPnt(i - 1).ptY = gE
                    Dim p As New Pen(Color.Blue, 2)
                    g.DrawLine(p, gS, gE, gS2, gE2)
                    p.Dispose()
                End If
            Next i

            ' FocusPnt finds the label position from the drawn pixel points; the label is offset
            ' 25 left and 8 up from it.
            Fcs1.ptX = FocusPnt(AryPnt).ptX
            Fcs1.ptY = FocusPnt(AryPnt).ptY

            If RinchiMode = 1 Then
                gT = "Bldg"
            Else
                gT = "Bldg.1"
            End If

            g.DrawString(gT, fnt, Brushes.Blue, CType(Fcs1.ptX - 25, Single), CType(Fcs1.ptY - 8, Single))

        End If

        ' Same drawing as the first outline, in green, for OpnFlg 2 or 3.
        If (OpnFlg = 2 Or OpnFlg = 3) And Not stPolyLine2(0).ptX = 0 Then

            ReDim AryPnt(UBound(stPolyLine2))

            For i = 1 To UBound(stPolyLine2)
                XX = stPolyLine2(i - 1).ptX
                Yy = stPolyLine2(i - 1).ptY * -1
                XX2 = stPolyLine2(i).ptX
                YY2 = stPolyLine2(i).ptY * -1
                If Not (XX = 0 And Yy = 0 Or XX2 = 0 And YY2 = 0) Then
                    gS = XX
                    gE = Yy
                    gS2 = XX2
                    gE2 = YY2
                    gS = gS / SclI - MvX
                    gE = gE / SclI - MvY
                    gS2 = gS2 / SclI - MvX
                    gE2 = gE2 / SclI - MvY
                    AryPnt(i - 1).ptX = gS
                    AryPnt(i - 1).ptY = gE
                    Dim p As New Pen(Color.Green, 2)
                    g.DrawLine(p, gS, gE, gS2, gE2)
                    p.Dispose()
                End If

            Next

            Fcs2.ptX = FocusPnt(AryPnt).ptX
            Fcs2.ptY = FocusPnt(AryPnt).ptY

            If RinchiMode = 1 Then
                gT = "Border"
            Else
                gT = "Bldg.2"
            End If

            g.DrawString(gT, fnt, Brushes.Green, CType(Fcs2.ptX - 25, Single), CType(Fcs2.ptY - 8, Single))

        End If

        ' The Graphics and font are released before the bitmap is handed to the box, and the
        ' previous image is disposed so each redraw does not hold an extra bitmap.
        g.Dispose()
        fnt.Dispose()

        If Not MyPictureBox.Image Is Nothing Then MyPictureBox.Image.Dispose()
        MyPictureBox.Image = PaperG

    End Sub

End Class

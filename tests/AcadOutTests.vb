Imports AutoCAD

''' <summary>
''' TextWork.AcadOut（起動中のAutoCADへの作図、stubs/AutoCAD の代役に描く）。
''' </summary>
Public Class AcadOutTests

    '代役が標準出力に書き出した行
    Shared Printed As String()

    '建物１と stPolyLine2 から中心線と延焼ラインを求め、新しく起動したAutoCADに描いた図面を返す。setup は建物を置いた後、計算の前に TextWork を渡して呼ぶ
    Shared Function Run(Mode As Integer, Bld2 As Hairetsu.Point(), Optional setup As Action(Of TextWork) = Nothing) As AcadDocument
        ' Shared flags are reset on every run so values left by other tests cannot change what is
        ' drawn; sTextH = 200 is the height HasLabel expects, and its 40 offset is 0.2 × 200.
        bKanwa1 = False : bKanwa2 = False : bCalcul = False : bEdgeArc = False : iKnwBldng = -1 : sTextH = 200
        ' Building 1 is a 10 m square whose east wall sits at x = 11000.
        stPolyLine1 = Rect(1000, 1000, 11000, 11000)
        stPolyLine2 = Bld2
        Dim Tw As New TextWork With {.RinchiMode = Mode}
        ' setup runs after both outlines are set but before CenterLineMake, so it can raise flags
        ' or even replace stPolyLine1, as the angle-mark test does.
        setup?.Invoke(Tw)
        ' A fresh application means ActiveDocument holds only this run's entities.
        AcadApplication.Running = New AcadApplication
        Dim Mw As New ModelWork With {.RinchiMode = Mode}
        Mw.CenterLineMake()
        Mw.EnshyoSenMake()
        Dim Out As New IO.StringWriter, OldOut = Console.Out
        ' The stub reports each entity on standard output; the Finally puts the console back even
        ' when AcadOut throws.
        Console.SetOut(Out)
        Try
            Tw.AcadOut()
        Finally
            Console.SetOut(OldOut)
        End Try
        Printed = Out.ToString().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Return AcadApplication.Running.ActiveDocument
    End Function

    'x の縦線
    Shared Function LinesAt(D As AcadDocument, x As Double) As List(Of AcadEntity)
        ' Both ends must lie within 0.01 of x, so only vertical lines at that x match.
        Return D.ModelSpace.Entities.Where(Function(e) e.Kind = "LINE" AndAlso Math.Abs(e.Point1(0) - x) < 0.01 AndAlso Math.Abs(e.Point2(0) - x) < 0.01).ToList()
    End Function

    '文字 s が x の線の左（0.2×sTextH）に、高さ sTextH、北向きの線に沿って π/2 回して置かれている
    Shared Sub HasLabel(D As AcadDocument, s As String, x As Double)
        Assert.Contains(D.ModelSpace.Entities.OfType(Of AcadText), Function(t) t.TextString = s AndAlso Math.Abs(t.Point1(0) - (x - 40)) < 0.01 AndAlso t.Height = 200 AndAlso Math.Abs(t.Rotation - Math.PI / 2) < 0.000000001)
    End Sub

    <Fact>
    Sub FacingRectangles_CentreLineInCenter_LinesAt3And5mBothSides_TextsAtTextHeight()
        ' The walls are 4 m apart (11000 and 15000), so the centre line is at 13000 and the 3 m
        ' and 5 m lines fall at 10000, 8000, 16000 and 18000.
        Dim D = Run(0, Rect(15000, 1000, 25000, 11000))
        '無かった線種は読み込まれ、作図の後は元の線種に戻る
        Assert.Equal("HIDDEN", D.Linetypes.Item("HIDDEN").Name)
        Assert.Equal("ByLayer", D.ActiveLinetype.Name)
        Dim C = LinesAt(D, 13000)
        ' There is one CENTER line per stLineC element, and no other entity may use that linetype.
        Assert.Equal(stLineC.Length, C.Count)
        Assert.All(C, Sub(e) Assert.Equal("CENTER", e.Linetype))
        Assert.Equal(C.Count, D.ModelSpace.Entities.Where(Function(e) e.Linetype = "CENTER").Count)
        For Each x In {10000.0, 8000.0, 16000.0, 18000.0}
            Assert.NotEmpty(LinesAt(D, x))
            Assert.All(LinesAt(D, x), Sub(e) Assert.Equal("ByLayer", e.Linetype))
        Next
        HasLabel(D, "外壁間中心線 1", 13000)
        HasLabel(D, "1階の延焼ライン", 10000)
        HasLabel(D, "1階の延焼ライン", 16000)
        HasLabel(D, "2階以上の延焼ライン", 8000)
        HasLabel(D, "2階以上の延焼ライン", 18000)
    End Sub

    <Fact>
    Sub FormulaNotes_DrawnAndPrinted_EveryEntityPrintedOnceAsItEnds()
        ' The flags are set inside setup because Run clears them first.
        Dim D = Run(0, Rect(15000, 1000, 25000, 11000), Sub(t)
                                                            bCalcul = True
                                                            bKanwa1 = True
                                                        End Sub)
        Assert.Contains(D.ModelSpace.Entities.OfType(Of AcadText), Function(t) t.TextString.StartsWith("d1:max{2.5,3*(1-0.000068*0"))
        ' Printed must equal the entities in creation order, so each one is printed exactly once.
        Assert.Equal(D.ModelSpace.Entities.Select(Function(e) e.ToString()), Printed)
    End Sub

    <Fact>
    Sub SiteBoundaryMode_OnlyBuilding1Side_NoCentreLine()
        '隣地境界（開いた線）は建物１の東と北5m、北へ、西へ
        '建物２の側の線（前の計算の残り）があっても描かない
        stLineER3 = {New Hairetsu.Line With {.stPoint = Pt(19000, 0), .enPoint = Pt(19000, 9000)}}
        stLineER5 = stLineER3
        ' The lines at 13000 and 11000 are 3 m and 5 m inside the boundary at x = 16000.
        Dim D = Run(1, {Pt(16000, -4000), Pt(16000, 16000), Pt(-4000, 16000)})
        Assert.NotEmpty(LinesAt(D, 13000))
        Assert.NotEmpty(LinesAt(D, 11000))
        Assert.DoesNotContain(D.ModelSpace.Entities, Function(e) e.Linetype = "CENTER" Or e.Point1(0) > 16000.01)
        Assert.DoesNotContain(D.ModelSpace.Entities.OfType(Of AcadText), Function(t) t.TextString.StartsWith("外壁間中心線"))
        HasLabel(D, "1階の延焼ライン", 13000)
    End Sub

    <Fact>
    Sub AngleMark_BisectorStraightDown_ArcAroundItsDirection()
        '外壁が左右対称に傾く：延長の交点(24000, 30000)から二等分線が真下へ
        Dim D = Run(0, Poly(0, 0, 0, 29000, 10000, 38000, 10000, 38000, 18000, 27000, 18000),
                    Sub(t)
                        t.bCntrAnglWrite = True
                        stPolyLine1 = Poly(0, 0, 0, 10000, 10000, 19000, 10000, 21000, 18000, 10000, 18000)
                    End Sub)
        Dim A = D.ModelSpace.Entities.Single(Function(e) e.Kind = "ARC")
        Assert.Equal({24000.0, 30000.0}, A.Point1.Take(2))
        ' The arc's mean angle of 3π/2 points straight down along the bisector.
        Assert.Equal(3 * Math.PI / 2, (A.StartAngle + A.EndAngle) / 2, 9)
    End Sub
End Class

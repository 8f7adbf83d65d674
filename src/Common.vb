Imports Hairetsu

Namespace Global.ClassLibraryThings

    ''' <summary>
    ''' The variables that the forms, TextWork, ModelWork and PictureBoxDraw share.
    ''' </summary>
    Public Module Common
        'ファイル
        Public sFilePathJ As String, sArrayJ() As String
        ''' <summary>
        ''' Form1 sets sFilePathD3 to DrawSet.txt in the assembly's folder. RunSetting writes ten
        ''' lines there, one per Form5 setting.
        ''' </summary>
        Public sFilePathD3 As String, sArrayD3() As String
        'JWC_TEMP.TXTの現在の設定
        Public sLayerG As String, sLayerY As String, iLnType As Integer, iTxtType As Integer
        Public iScale As Double
        '出力の設定
        Public sCngLayerG As String, sCngLayerY As String, iCngLnType As Integer, iCngTxtType As Integer
        ''' <summary>
        ''' sTextH is read from Form5's TextBox1 through Val, so text that does not start with a
        ''' number gives 0.
        ''' </summary>
        Public siTxtTypeW As Single, siTxtTypeH As Single, sTextH As Double
        ''' <summary>
        ''' bKanwa1 and bKanwa2 turn on the angle correction of building 1's and building 2's
        ''' distances in EnshyoSenMake. The arc cuts there run only where bEdgeArc is on and that
        ''' side's bKanwa flag is off.
        ''' </summary>
        Public bKanwa1 As Boolean, bKanwa2 As Boolean, bCalcul As Boolean, bEdgeArc As Boolean
        ''' <summary>
        ''' iKnwBldng stays −1 unless ComboBox1 picks index 1 or 2. EnshyoSenMake only acts on 1 and
        ''' 2.
        ''' </summary>
        Public iKnwBldng As Integer = -1, sLowBldH As Double
        '入力された線と建物
        Public stLine() As Line, stPolyLine() As Point
        Public stPolylineRng1() As Point, stPolylineRng2() As Point, ClosedAreaCnt As Integer
        ''' <summary>
        ''' These start as a single point at (0, 0), which ViewRefresh reads as "no building set".
        ''' </summary>
        Public stPolyLine1() As Point = New Point(0) {}, stPolyLine2() As Point = New Point(0) {}
        Public stPolyLineC() As Point = New Point(0) {}
        Public Fcs1 As Point, Fcs2 As Point
        ''' <summary>
        ''' The upper bound of stTjiLine1 and stTjiLine2 sets the second dimension of stKanwaHojo1
        ''' and stKanwaHojo2. RinchiFix = 1 makes EnshyoSenMake join the left offsets across the
        ''' last and first segments.
        ''' </summary>
        Public stTjiLine1() As TjiLine, stTjiLine2() As TjiLine, RinchiFix As Integer
        '中心線
        Public MinDstLine As Line, MinDstPnt As Point
        ''' <summary>
        ''' A stCenterLine slot whose start X is 0 counts as empty. Dsd_i is the row that
        ''' EnshyoSenMake picks. RoupFlg = 1 makes it skip the corner cuts and the outer cut pass.
        ''' </summary>
        Public stCenterLine(,) As Line, Dsd_i As Integer, RoupFlg As Integer
        Public stHojoLine0(,) As Line, stHojoLine1(,) As Line, stHojoLine2(,) As Line, dMidAng(,) As Double
        Public stHrfLine1 As VectorLine, stHrfLine2 As VectorLine, stQtrLine1 As VectorLine, stQtrLine2 As VectorLine
        '延焼ライン
        Public stLineC() As Line, stMinLine() As Line, stMinLng() As Double
        ''' <summary>
        ''' stLineC is the chosen centre chain. stLineER3 and stLineER5 are its offsets on one side
        ''' (RinchiMode 0 only), and stLineEL3 and stLineEL5 are its offsets on the other side.
        ''' </summary>
        Public stLineEL3() As Line, stLineEL5() As Line, stLineER3() As Line, stLineER5() As Line
        ''' <summary>
        ''' MinAng1 and MinAng2 hold each centre segment's smallest folded angle in degrees, from 0
        ''' to 90. MinAngPnt1 and MinAngPnt2 hold the crossing where that angle was found.
        ''' </summary>
        Public MinAng1() As Double, MinAng2() As Double, MinAngPnt1() As Point, MinAngPnt2() As Point
        Public stKanwaHojo1(,) As KanwaHojo, stKanwaHojo2(,) As KanwaHojo
        ''' <summary>
        ''' These are the offset distances per centre segment: 3000 and 5000 without correction, and
        ''' never below 2500 and 4000 with it.
        ''' </summary>
        Public dKanwDst1_3() As Double, dKanwDst1_5() As Double, dKanwDst2_3() As Double, dKanwDst2_5() As Double
    End Module

End Namespace

' Plain stand-in for AutoCAD, a CAD system that cannot be had here (this is not AutoCAD).
' AutoCAD の代役（AutoCAD ではない）。AutoCAD はここでは入手できない CAD なので、
' TextWork.AcadOut が呼ぶメンバーだけを持つ素朴な代役を置く。描いた図形を線種名とともに覚え、
' 描くたびに１図形１行を標準出力に書き出す。文字は回された後の位置と向きで、回されなかった文字は
' 次の図形を描くときに書き出す。起動中の AutoCAD は AcadApplication.Running。
Imports System.Globalization

Namespace Global.AutoCAD

    Public Class AcadApplication
        ''' <summary>起動中の AutoCAD（GetObject(, "AutoCAD.Application") が返すもの）。</summary>
        Public Shared Running As New AcadApplication
        Public Property Visible As Boolean
        Public ReadOnly Property ActiveDocument As New AcadDocument
    End Class

    Public Class AcadDocument
        Public ReadOnly Property Linetypes As New AcadLineTypes
        Public ReadOnly Property ModelSpace As New AcadModelSpace(Me)
        Public Property ActiveLinetype As AcadLineType

        Public Sub New()
            ActiveLinetype = Linetypes.Item("ByLayer")
        End Sub
    End Class

    Public Class AcadLineType
        Public ReadOnly Property Name As String
        Public Sub New(sName As String)
            Name = sName
        End Sub
    End Class

    Public Class AcadLineTypes
        '新しい図面に読み込まれている線種
        Private ReadOnly Loaded As New List(Of AcadLineType) From {New AcadLineType("ByBlock"), New AcadLineType("ByLayer"), New AcadLineType("Continuous")}

        ''' <summary>読み込まれた線種を返す。無ければ AutoCAD と同じくエラーになる。</summary>
        Public Function Item(sName As String) As AcadLineType
            ' Item only looks up by name here (case-insensitively), while AutoCAD's collection
            ' Item also accepts an integer index.
            Dim lt = Loaded.Find(Function(t) String.Equals(t.Name, sName, StringComparison.OrdinalIgnoreCase))
            If lt Is Nothing Then Throw New KeyNotFoundException("Key not found: " & sName)
            Return lt
        End Function

        ''' <summary>線種定義ファイル（acad.lin）から線種を読み込む。</summary>
        Public Sub Load(sName As String, sFileName As String)
            ' Load ignores sFileName and adds a linetype under the given name even if one with
            ' that name is already loaded, whereas AutoCAD reads the definition from the named
            ' .lin file and raises an error when the name is missing from the file or already
            ' loaded.
            Loaded.Add(New AcadLineType(sName))
        End Sub
    End Class

    Public Class AcadModelSpace
        Private ReadOnly Doc As AcadDocument
        ''' <summary>描かれた図形（描いた順）。</summary>
        Public ReadOnly Entities As New List(Of AcadEntity)

        Public Sub New(oDoc As AcadDocument)
            Doc = oDoc
        End Sub

        Private Function Add(Of T As AcadEntity)(e As T) As T
            '文字は向きが決まる Rotate で書き出す。回されなかった前の文字はここで書き出す
            Dim Prev = TryCast(Entities.LastOrDefault(), AcadText)
            If Prev IsNot Nothing AndAlso Not Prev.Rotated Then Console.WriteLine(Prev)
            e.Linetype = Doc.ActiveLinetype.Name
            Entities.Add(e)
            If Not TypeOf e Is AcadText Then Console.WriteLine(e)
            Return e
        End Function

        Public Function AddLine(StartPoint As Double(), EndPoint As Double()) As AcadEntity
            Return Add(New AcadEntity("LINE", StartPoint, EndPoint))
        End Function

        Public Function AddCircle(Center As Double(), Radius As Double) As AcadEntity
            Return Add(New AcadEntity("CIRCLE", Center) With {.Radius = Radius})
        End Function

        ''' <summary>中心、半径、始角から終角へ反時計回り（ラジアン）の円弧。</summary>
        Public Function AddArc(Center As Double(), Radius As Double, StartAngle As Double, EndAngle As Double) As AcadEntity
            Return Add(New AcadEntity("ARC", Center) With {.Radius = Radius, .StartAngle = StartAngle, .EndAngle = EndAngle})
        End Function

        Public Function AddText(TextString As String, InsertionPoint As Double(), Height As Double) As AcadText
            Return Add(New AcadText("TEXT", InsertionPoint) With {.TextString = TextString, .Height = Height})
        End Function
    End Class

    ''' <summary>描かれた図形。LINE は Point1→Point2、CIRCLE/ARC は Point1 が中心。</summary>
    Public Class AcadEntity
        Public ReadOnly Property Kind As String
        Public Property Linetype As String
        Public Property Point1 As Double()
        Public Property Point2 As Double()
        Public Property Radius As Double
        Public Property StartAngle As Double
        Public Property EndAngle As Double

        Public Sub New(sKind As String, P1 As Double(), Optional P2 As Double() = Nothing)
            Kind = sKind
            Point1 = CType(P1.Clone, Double())
            If P2 IsNot Nothing Then Point2 = CType(P2.Clone, Double())
        End Sub

        Protected Shared Function F(v As Double) As String
            Return v.ToString("0.###", CultureInfo.InvariantCulture)
        End Function

        Protected Shared Function P(q As Double()) As String
            Return "(" & F(q(0)) & "," & F(q(1)) & ")"
        End Function

        Public Overrides Function ToString() As String
            Select Case Kind
                Case "LINE" : Return "LINE " & Linetype & " " & P(Point1) & "-" & P(Point2)
                Case "CIRCLE" : Return "CIRCLE " & Linetype & " " & P(Point1) & " r=" & F(Radius)
                Case Else : Return "ARC " & Linetype & " " & P(Point1) & " r=" & F(Radius) & " " & F(StartAngle) & ".." & F(EndAngle)
            End Select
        End Function
    End Class

    ''' <summary>文字。Point1 が挿入点、Rotation は角度（ラジアン、反時計回り）。</summary>
    Public Class AcadText
        Inherits AcadEntity
        Public Property TextString As String
        Public Property Height As Double
        Public Property Rotation As Double
        Friend Rotated As Boolean

        Public Sub New(sKind As String, P1 As Double())
            MyBase.New(sKind, P1)
        End Sub

        ''' <summary>BasePoint を中心に RotationAngle（ラジアン、反時計回り）回す。</summary>
        Public Sub Rotate(BasePoint As Double(), RotationAngle As Double)
            Dim dx = Point1(0) - BasePoint(0), dy = Point1(1) - BasePoint(1)
            Point1 = {BasePoint(0) + dx * Math.Cos(RotationAngle) - dy * Math.Sin(RotationAngle), BasePoint(1) + dx * Math.Sin(RotationAngle) + dy * Math.Cos(RotationAngle), Point1(2)}
            Rotation += RotationAngle
            Rotated = True
            Console.WriteLine(Me)
        End Sub

        Public Overrides Function ToString() As String
            Return "TEXT " & Linetype & " " & P(Point1) & " h=" & F(Height) & " rot=" & F(Rotation) & " """ & TextString & """"
        End Function
    End Class

End Namespace

Namespace Global.ClassLibraryThings

    ''' <summary>
    ''' Mono の Interaction.GetObject は起動中の COM オブジェクトを取れない。ファイルの Imports ClassLibraryThings は
    ''' プロジェクトの Microsoft.VisualBasic より先に引かれるので、GetObject(, "AutoCAD.Application") はここに来て
    ''' 代役の起動中の AutoCAD を受け取る。それ以外は Interaction.GetObject に渡す。
    ''' </summary>
    Public Module AcadRunning
        Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
            If String.IsNullOrEmpty(PathName) And [Class] = "AutoCAD.Application" Then Return AutoCAD.AcadApplication.Running
            Return Interaction.GetObject(PathName, [Class])
        End Function
    End Module

End Namespace

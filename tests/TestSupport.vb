Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

' 共有変数（ClassLibraryThings.Common）を使うため、テストは並行に走らせない。
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' テスト共通：メッセージボックスを閉じるタイマーと、stubs/jwcad の見本 JWC_TEMP.TXT の書き出し。
''' </summary>
Public Module TestSupport

    ''' <summary>
    ''' action の間に開いたモーダル画面（MessageBox など）をタイマーで一番上から一つずつ閉じ、その見出しと本文を返す。
    ''' handler が True を返した画面は handler が扱ったものとして閉じない。閉じられた画面は記録しない。
    ''' </summary>
    Function WithDialogsClosed(action As Action, Optional handler As Func(Of Form, Boolean) = Nothing) As List(Of String)
        ' Each closed dialog adds its caption, then the value of every private string instance
        ' field whose name contains "text", so a form without such a field adds only its caption.
        Dim Shown As New List(Of String)
        ' A Windows Forms timer ticks only while a message loop runs, so ticks arrive while a
        ' modal dialog opened inside action is pumping its own loop; 50 ms is the polling
        ' interval.
        Using Tm As New Timer With {.Interval = 50}
            AddHandler Tm.Tick,
                Sub()
                    ' LastOrDefault picks the most recently opened modal form, so nested dialogs
                    ' are closed from the top down, one per tick.
                    Dim M = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso Not f.IsDisposed)
                    If M Is Nothing Then Return
                    ' A form the handler claims stays open and is not recorded.
                    If handler IsNot Nothing AndAlso handler(M) Then Return
                    ' Checked again because the handler may have closed or hidden the form itself.
                    If M.IsDisposed OrElse Not M.Visible Then Return
                    Shown.Add(M.Text)
                    For Each Fi In M.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                        If Fi.FieldType Is GetType(String) AndAlso Fi.Name.ToLower().Contains("text") Then Shown.Add(CStr(Fi.GetValue(M)))
                    Next
                    M.Close()
                End Sub
            Tm.Start()
            ' If action throws, Stop is skipped, but the Using block still disposes the timer.
            action()
            Tm.Stop()
        End Using
        Return Shown
    End Function

    ''' <summary>
    ''' stubs/jwcad/sampleName を folder の JWC_TEMP.TXT に写す。
    ''' </summary>
    Sub WriteJwcTemp(folder As String, sampleName As String)
        ' Starts at the test binaries folder and walks up through the parents until one holds
        ' stubs/jwcad; if none does, Dir becomes Nothing and the next check throws.
        Dim Dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(Dir.FullName, "stubs", "jwcad"))
            Dir = Dir.Parent
        Loop
        ' The overwrite flag lets repeated runs replace an existing JWC_TEMP.TXT.
        File.Copy(Path.Combine(Dir.FullName, "stubs", "jwcad", sampleName), Path.Combine(folder, "JWC_TEMP.TXT"), True)
    End Sub

    '閉じた外形（TextInと同じく最後の点は最初の点）を、(cx, cy)を中心にdeg度回して返す
    Function Poly(deg As Double, cx As Double, cy As Double, ParamArray c() As Double) As Hairetsu.Point()
        ' The coordinates come in x,y pairs, so n is the corner count, and p(n) holds n+1 points;
        ' for example, Rect(0,0,2,2) passes 8 values, giving n=4 and five points with p(4)=p(0).
        Dim n As Integer = c.Length \ 2, p(n) As Hairetsu.Point, a As Double = deg * Math.PI / 180
        For i = 0 To n
            ' i Mod n wraps the last index back to corner 0, which closes the outline.
            Dim x = c(2 * (i Mod n)) - cx, y = c(2 * (i Mod n) + 1) - cy
            ' This is the usual rotation by angle a about (cx, cy), applied to the offset from the
            ' centre.
            p(i).ptX = cx + x * Math.Cos(a) - y * Math.Sin(a) : p(i).ptY = cy + x * Math.Sin(a) + y * Math.Cos(a)
        Next
        Return p
    End Function

    Function Rect(x1 As Double, y1 As Double, x2 As Double, y2 As Double, Optional deg As Double = 0) As Hairetsu.Point()
        ' The corners run x1,y1 → x2,y1 → x2,y2 → x1,y2 and are rotated about the rectangle's
        ' centre.
        Return Poly(deg, (x1 + x2) / 2, (y1 + y2) / 2, x1, y1, x2, y1, x2, y2, x1, y2)
    End Function

    Function Dst(a As Hairetsu.Point, b As Hairetsu.Point) As Double
        Return Math.Sqrt((a.ptX - b.ptX) ^ 2 + (a.ptY - b.ptY) ^ 2)
    End Function

    '直線(a, b)までの符号付き距離（左が正）
    Function SideDst(p As Hairetsu.Point, a As Hairetsu.Point, b As Hairetsu.Point) As Double
        ' This is the cross product divided by the length of a-b; for a=(0,0), b=(1,0), p=(0,2) it
        ' gives (1*2-0*0)/1 = 2. When a equals b it divides by zero.
        Return ((b.ptX - a.ptX) * (p.ptY - a.ptY) - (b.ptY - a.ptY) * (p.ptX - a.ptX)) / Dst(a, b)
    End Function

    Function Pt(x As Double, y As Double) As Hairetsu.Point
        Return New Hairetsu.Point With {.ptX = x, .ptY = y}
    End Function

End Module

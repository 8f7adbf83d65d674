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
        Dim Shown As New List(Of String)
        Using Tm As New Timer With {.Interval = 50}
            AddHandler Tm.Tick,
                Sub()
                    Dim M = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso Not f.IsDisposed)
                    If M Is Nothing Then Return
                    If handler IsNot Nothing AndAlso handler(M) Then Return
                    If M.IsDisposed OrElse Not M.Visible Then Return
                    Shown.Add(M.Text)
                    For Each Fi In M.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)
                        If Fi.FieldType Is GetType(String) AndAlso Fi.Name.ToLower().Contains("text") Then Shown.Add(CStr(Fi.GetValue(M)))
                    Next
                    M.Close()
                End Sub
            Tm.Start()
            action()
            Tm.Stop()
        End Using
        Return Shown
    End Function

    ''' <summary>
    ''' stubs/jwcad/sampleName を folder の JWC_TEMP.TXT に写す。
    ''' </summary>
    Sub WriteJwcTemp(folder As String, sampleName As String)
        Dim Dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(Dir.FullName, "stubs", "jwcad"))
            Dir = Dir.Parent
        Loop
        File.Copy(Path.Combine(Dir.FullName, "stubs", "jwcad", sampleName), Path.Combine(folder, "JWC_TEMP.TXT"), True)
    End Sub

End Module

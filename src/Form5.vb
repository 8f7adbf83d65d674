' Loads ten option values from the file at sFilePathD3 into the form's check boxes and text box,
' then closes on OK once the text height is nonzero, or on a confirmed cancel. Cancelflg records
' which: 0 for OK, 1 for cancel. RinchiMode 1 forces CheckBox2 off whatever was stored.
Imports System.IO

Public Class Form5
    Public Property Cancelflg As Integer
    Public Property RinchiMode As Integer = 0

    Private Sub Form5_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        sArrayD3 = File.ReadAllLines(sFilePathD3, System.Text.Encoding.Default)
        ' Pads a short or empty file with Nothing entries up to index 9, so every index checked
        ' below exists; lines past the tenth are dropped.
        ReDim Preserve sArrayD3(9)

        If sArrayD3(0) IsNot Nothing Then
            CheckBox1.Checked = CBool(sArrayD3(0))  '中心線角度
        End If

        If RinchiMode = 1 Then
            CheckBox2.Checked = False
        Else
            If sArrayD3(1) IsNot Nothing Then
                CheckBox2.Checked = CBool(sArrayD3(1))  '出隅部円弧
            End If
        End If

        If sArrayD3(2) IsNot Nothing Then
            TextBox1.Text = sArrayD3(2) '文字の高さ
        End If

        If sArrayD3(3) IsNot Nothing Then
            CheckBox3.Checked = CBool(sArrayD3(3))  '離隔距離
        End If

        If sArrayD3(4) IsNot Nothing Then
            CheckBox4.Checked = CBool(sArrayD3(4))  '補助線
        End If

        If sArrayD3(5) IsNot Nothing Then
            CheckBox5.Checked = CBool(sArrayD3(5))  '全て算出する
        End If

        If sArrayD3(6) IsNot Nothing Then
            CheckBox6.Checked = CBool(sArrayD3(6))  'Ｒ2緩和建物１
        End If

        If sArrayD3(7) IsNot Nothing Then
            CheckBox7.Checked = CBool(sArrayD3(7))  'Ｒ2緩和建物２
        End If

        If sArrayD3(8) IsNot Nothing Then
            CheckBox8.Checked = CBool(sArrayD3(8))  '緩和計算式
        End If

        If sArrayD3(9) IsNot Nothing Then
            CheckBox9.Checked = CBool(sArrayD3(9))  '詳細に交点を出す
        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Cancelflg = 0

        ' Val gives 0 for empty or non-numeric text, so "" and "abc" are refused like "0", while
        ' "2.5mm" reads as 2.5 and passes.
        If Val(TextBox1.Text) = 0 Then
            MessageBox.Show("文字の高さを入力してください。", "操作方法")
            Me.ActiveControl = TextBox1
            Exit Sub
        End If

        Close()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim msg1 As String = "作業を中止します。宜しいですか?"
        If MessageBox.Show(msg1, "中止確認",
            MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Set before Close so the flag already holds 1 when the form closes.
            Cancelflg = 1
            Close()
        End If
    End Sub
End Class

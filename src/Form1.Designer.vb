<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form は Dispose をオーバーライドして、コンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(600, 480)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 500)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(60, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "拡大"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(78, 500)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(60, 24)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "縮小"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(160, 500)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(32, 24)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "←"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(198, 500)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(32, 24)
        Me.Button4.TabIndex = 4
        Me.Button4.Text = "→"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(236, 500)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(32, 24)
        Me.Button5.TabIndex = 5
        Me.Button5.Text = "↑"
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(274, 500)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(32, 24)
        Me.Button6.TabIndex = 6
        Me.Button6.Text = "↓"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(330, 506)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 12)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "縮尺"
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(628, 12)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(150, 16)
        Me.RadioButton1.TabIndex = 8
        Me.RadioButton1.Text = "建物－建物"
        Me.RadioButton1.Checked = True
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(628, 34)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(150, 16)
        Me.RadioButton2.TabIndex = 9
        Me.RadioButton2.Text = "建物－隣地境界線"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(628, 64)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(150, 24)
        Me.Button9.TabIndex = 10
        Me.Button9.Text = "削除"
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(628, 94)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(150, 24)
        Me.Button10.TabIndex = 11
        Me.Button10.Text = "建物１に設定"
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(628, 124)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(150, 24)
        Me.Button11.TabIndex = 12
        Me.Button11.Text = "建物２に設定"
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(628, 154)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(150, 24)
        Me.Button12.TabIndex = 13
        Me.Button12.Text = "建物１と２を入れ替える"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(628, 194)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(150, 12)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "高さを入力する建物"
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(628, 210)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(150, 20)
        Me.ComboBox1.TabIndex = 15
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Items.AddRange(New Object() {"なし", "建物１", "建物２"})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(628, 240)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(150, 12)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "低い建物の軒の高さ(m)"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(628, 256)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(150, 19)
        Me.TextBox1.TabIndex = 17
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(628, 420)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(150, 30)
        Me.Button7.TabIndex = 18
        Me.Button7.Text = "Jw_cadに出力"
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(628, 460)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(150, 30)
        Me.Button8.TabIndex = 19
        Me.Button8.Text = "AutoCADに出力"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 536)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button8)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "延焼ライン作図"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Button5 As Button
    Friend WithEvents Button6 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents Button9 As Button
    Friend WithEvents Button10 As Button
    Friend WithEvents Button11 As Button
    Friend WithEvents Button12 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents Button7 As Button
    Friend WithEvents Button8 As Button
End Class

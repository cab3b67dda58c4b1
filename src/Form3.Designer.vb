Partial Class Form3
    Inherits System.Windows.Forms.Form

    'Form は、コンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label

    '  （フォーム デザイナで必要です）
    'フォーム デザイナを使用して変更できます。 
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form3))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ユーザーID"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "パスワード"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(96, 16)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(344, 19)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = ""
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(96, 48)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(344, 19)
        Me.TextBox2.TabIndex = 3
        Me.TextBox2.Text = ""
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(376, 80)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(24, 19)
        Me.TextBox3.TabIndex = 4
        Me.TextBox3.Text = "TextBox3"
        Me.TextBox3.Visible = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(224, 80)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(56, 24)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "認証"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(56, 144)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(64, 24)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "ＴｒｙUser"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(296, 80)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(56, 24)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "閉じる"
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(144, 144)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(104, 32)
        Me.Button4.TabIndex = 8
        Me.Button4.Text = "Button4"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(272, 144)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(112, 32)
        Me.Button5.TabIndex = 9
        Me.Button5.Text = "Button5"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(408, 80)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(32, 19)
        Me.TextBox4.TabIndex = 10
        Me.TextBox4.Text = "<P>iVqus1pdDnXEc5tOttpoDBHhpx8ThGWeCvVleuYKq4y0d56NYuwb8nkkEbjmCIyc7xyP6rZ/fDA0L7Xp" & _
            "jsIoGMbLZ6g/44lDz4zrQUkNDGjKPSVQAkmqSVwcPzFFvKe1hiZvOqz9+smxGnNO0cuOJBnOocZ2yvsHJQ41QeDx" & _
            "xVM=</P><Q>qr6Q+Gn5Jq98XjtTxRau1Y1KTR8=</Q><G>UHM1w97aGbrFMg71vwOrav+Q1j/s66wSs3DM" & _
            "4ygmUaIlgT2g1lXdG7dAZdfkfncN6gN8eJeW2poF9nqhiG9wH5ldAwSEBma3ptFMJsKQ2R3UgpiiQs6yVgSO" & _
            "rslvrHIcrO9nLyLlg/KMQ97y+mUJ1oUzYrqnWj7yy2i6gKPLIBc=</G><Y>Dn/NXPtrkGGFKA1sODGfclWOXTYD" & _
            "7GgfbgjoXjoc5fwef83trwBz1L/QuL7o71E+evb7tQdcNpDVmbjhh7ifSv3Y/z9p9eT5+iyEZFpDV/oRED4D" & _
            "+G+2QTaKA9l9QbqbdgfA6CI/UX1eXQxsp2WZ0VPoj2KDyWlnsdnsxOH+IX0=</Y><J>zfAC7m9rt9fd03quuQW6" & _
            "fD3IO0jzU1a2vMMntIKv7zOlpQGecTilr6MplrDfE/Kymr196uFoNtQFnysJY8aRMws81PHrgOAjeRZfhFlh" & _
            "/g0FnYq72CQFRn4vwDcXQyUN4wtqprlCFIofpR5u</J><Seed>5xH0jFTTG6UdOwkmT+wHCprImnw=</Seed><Pge" & _
            "nCounter>AeI=</PgenCounter>"
        Me.TextBox4.Visible = False
        '
        'Button6
        '
        Me.Button6.Image = CType(resources.GetObject("Button6.Image"), System.Drawing.Image)
        Me.Button6.Location = New System.Drawing.Point(96, 80)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(96, 24)
        Me.Button6.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "シェアレジ"
        '
        'Form3
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(458, 111)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form3"
        Me.Text = "ユーザー認証(Name Set On Cell For EXCEL)"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class

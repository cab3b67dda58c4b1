Option Strict Off
Option Explicit On
Public Class Form4

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' This is late-bound under Option Strict Off, and send_appobj must set it before the form
    ''' loads, because Form4_Load reads it.
    ''' </summary>
    Private applicationObject4 As Object

    Public Sub send_appobj(ByVal app As Object)
        applicationObject4 = app
    End Sub

    'ブックの定義名と数式を一覧にする
    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each nameX As Object In applicationObject4.ActiveWorkbook.Names
            ListBox1.Items.Add(nameX.Name & vbTab & nameX.Value)
        Next
    End Sub

    '認証画面を開く
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Slot 3 keeps a second authentication dialog from opening.
        If Not Get_MuxF(3) Then
            Set_MuxF(3, True)
            Dim Form3_form As New Form3
            Form3_form.ShowDialog()
            ' Event handling is attached only when Form3 leaves "OK" in TextBox3.
            If Form3_form.TextBox3.Text = "OK" Then
                Setup_App_XEvent(applicationObject4)
            End If
        End If
    End Sub

    Private Sub Form4_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Clearing slot 4, which XEvent sets when it opens this window, lets a later bare marker
        ' open the list again.
        Set_MuxF(4, False)
    End Sub
End Class

' Runs a user-authentication dialog: the entered ID and key text are checked with
' LicenseVerifier.UserCheck, and on success both are stored under the current user's registry key
' through WScript.Shell. Load reads that key back to decide whether Button2 is enabled, Button5
' overwrites the stored pair, and Button4 only reports the check result. TextBox3 holds the
' outcome, "OK" or "EXIT", and the Closed handler always calls Set_MuxF(3, False).
Option Strict Off
Option Explicit On
Public Class Form3

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '初期化処理を InitializeComponent() 呼び出しの後に追加します。
    End Sub

    Private Const ProjectNameS As String = "Name_set_on_cell"
    Private Const pSection As String = "DATA628"
    Private Const pKey1 As String = "DOC949"
    Private Const pKey2 As String = "DOC948"
    Private Const pKey3 As String = "DOC947"
    ''' <summary>
    ''' This is a literal word, not a blank string, so tests against "" treat a cleared value as
    ''' present.
    ''' </summary>
    Private Const EmptyStr As String = "empty"

    Private Const CompanyNameR As String = "HKCU\Software\LANLARO\"
    Private Const ProjectNameP As String = CompanyNameR & ProjectNameS & "\"
    ''' <summary>
    ''' Values live under HKCU\Software\...\Name_set_on_cell\DATA628\, and a key name is appended to
    ''' this path on each read and write.
    ''' </summary>
    Private Const ProjectNameR As String = ProjectNameP & pSection & "\"
    Private applicationObject3 As Object
    Private WithEvents MyButton As Microsoft.Office.Core.CommandBarButton

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ''change190
        Dim UserID As String
        Dim pAuth As String
        Dim strBuf As String
        Dim pAuth0 As String
        Dim C1 As New LicenseVerifier

        UserID = TextBox1.Text
        strBuf = TextBox2.Text
        ' The form exits early only when both boxes are blank; if just one is blank, the check
        ' still runs.
        If (UserID = "") And (strBuf = "") Then
            MsgBox("なにも書かれていません", MsgBoxStyle.OkOnly, "認証の状態")
            Exit Sub
        End If
        pAuth0 = MidD(strBuf)
        pAuth = TextBox4.Text
        ' VB's And does not short-circuit, so UserCheck is called even when MidD returns an empty
        ' string; the result is still false in that case.
        If pAuth0.Length > 0 And C1.UserCheck(UserID, pAuth0, pAuth) Then
            '正規のユーザーかチェック
            Dim omObject As Object
            omObject = CreateObject("WScript.Shell")
            omObject.RegWrite(ProjectNameR & pKey1, UserID, "REG_SZ")
            ' The raw TextBox2 text is stored here, not the MidD result, so MidD is applied to it
            ' again on later checks.
            omObject.RegWrite(ProjectNameR & pKey2, strBuf, "REG_SZ")
            omObject = Nothing
            MsgBox("正規のユーザーで認証します", MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, "正規のユーザー")
            Call InitRegi_SolVal()
            System.Threading.Thread.Sleep(100)
            Set_MuxF(19, True)
        Else
            Dim reply As MsgBoxResult
            reply = MsgBox("パスワードが間違っています", MsgBoxStyle.ApplicationModal + MsgBoxStyle.RetryCancel, "ユーザー認証の失敗")
            System.Threading.Thread.Sleep(1000)
            ' Retry leaves the form open with its inputs intact; Cancel marks TextBox3 "EXIT" and
            ' closes.
            If reply = MsgBoxResult.Retry Then
                Exit Sub
            Else
                TextBox3.Text = "EXIT"
                Set_MuxF(19, False)
                Me.Close() 'change208-209
                Exit Sub
            End If
        End If
        TextBox3.Text = "OK"
        Me.Close() 'change208-209
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        TextBox3.Text = "EXIT"
        Me.Close()
    End Sub

    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ninsyo(True)
    End Sub

    ''' <summary>
    ''' exiton is only read here, to set whether Button3 can be pressed.
    ''' </summary>
    Public Sub ninsyo(ByRef exiton As Boolean)
        Button3.Enabled = exiton
        Dim omObject As Object
        Dim strBuf As Object = ""
        Dim pAuth As Object
        ' If RegRead throws, for example because the key is missing, the error is shown and both
        ' values keep "empty".
        Try
            strBuf = EmptyStr
            pAuth = EmptyStr
            omObject = CreateObject("WScript.Shell")
            strBuf = EmptyStr
            strBuf = omObject.RegRead(ProjectNameR & pKey1)
            pAuth = EmptyStr
            pAuth = omObject.RegRead(ProjectNameR & pKey2)
            omObject = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        ' "empty" is non-blank, so Button2 is disabled after a failed read or after Button5; it is
        ' enabled only when a stored value is a true empty string.
        If strBuf <> "" AndAlso pAuth <> "" Then
            Button2.Enabled = False
        Else
            Button2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Deletes the command bar named ProjectNameS through late binding on sender.Application; any
    ''' failure is shown in a message box.
    ''' </summary>
    Private Sub menud2(ByVal sender As Object)
        Try
            ' Delete the custom command bar if it already exists.
            sender.Application.CommandBars(ProjectNameS).Delete()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ''change190
        Dim UserID As String
        Dim pAuth As String
        Dim strBuf As String
        Dim C1 As New LicenseVerifier
        UserID = TextBox1.Text
        strBuf = TextBox2.Text
        pAuth = TextBox4.Text

        ' Or makes either blank box report "ng". Unlike Button1, nothing is saved and the form
        ' stays open.
        If UserID = "" Or strBuf = "" Then
            MsgBox("ng", MsgBoxStyle.OkOnly, Nothing)
        ElseIf C1.UserCheck(UserID, MidD(strBuf), pAuth) Then
            '正規のユーザーかチェック
            MsgBox("ok", MsgBoxStyle.OkOnly, Nothing)
        Else
            MsgBox("ng", MsgBoxStyle.OkOnly, Nothing)
        End If
        C1 = Nothing

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim omObject As Object
        omObject = CreateObject("WScript.Shell")
        ' Both values are reset to the "empty" marker rather than deleted, so later RegRead calls
        ' succeed.
        omObject.RegWrite(ProjectNameR & pKey1, EmptyStr, "REG_SZ")
        omObject.RegWrite(ProjectNameR & pKey2, EmptyStr, "REG_SZ")
        omObject = Nothing
        TextBox3.Text = "EXIT"
        Me.Close() 'change208-209
    End Sub

    Private Sub Form3_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' This runs on every close path, including right after the success branch's Set_MuxF(19,
        ' True).
        Set_MuxF(3, False)
    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        System.Diagnostics.Process.Start("https://sw.vector.co.jp/swreg/step1.reserve?srno=SR074601")
    End Sub
End Class

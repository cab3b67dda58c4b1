Imports Microsoft.Office.Core
Imports Extensibility
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop

''' <summary>
''' The GUID and ProgId register this class with COM so the Office host can load it as an add-in,
''' and the menu button's OnAction string refers to this same ProgId.
''' </summary>
<GuidAttribute("7F1A35DD-3041-4672-AE9B-01B23A1F1248"), ProgIdAttribute("NameSetOnCell.Connect")> _
Public Class Connect
	Implements Extensibility.IDTExtensibility2
	''' <summary>
	''' WithEvents lets MyCmdButton_Click receive the button's clicks; menuw fills this field and
	''' OnBeginShutdown deletes the button.
	''' </summary>
	Private WithEvents MyCmdButton As CommandBarButton
	''' <summary>
	''' The host application is held late-bound, so CommandBars and the form hand-off are resolved
	''' at run time.
	''' </summary>
	Private applicationObject As Object
	Private addInInstance As Object

	Private Const ProjectNameS As String = "Name_set_on_cell"
	''' <summary>
	''' Registry value names under ProjectNameR: pKey1 holds the trial marker or the text passed to
	''' UserCheck, pKey2 the encoded trial start date, and KeyStr the serial.
	''' </summary>
	Private Const pSection As String = "DATA628"
	Private Const pKey1 As String = "DOC949"  '試用log
	Private Const pKey2 As String = "DOC948"  '試用開始年月日8DIG
	Private Const KeyStr As String = "DOC2R43" 'シリアル番号

	Private Const TryUserStr As String = "PXDW&ES"
	Private Const EmptyStr As String = "empty"
	''' <summary>
	''' These paths end in a backslash, so RegWrite creates them as keys rather than as values.
	''' </summary>
	Private Const CompanyNameR As String = "HKCU\Software\LANLARO\"
	Private Const ProjectNameP As String = "HKCU\Software\LANLARO\Name_set_on_cell\DATA628\Name_set_on_cell\"
	Private Const ProjectNameR As String = "HKCU\Software\LANLARO\Name_set_on_cell\DATA628\"

	'切断時イベント
	Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
		' MyCmdButton is Nothing if menuw never assigned it, so errors from Delete are ignored
		' here.
		On Error Resume Next
		MyCmdButton.Delete()
		MyCmdButton = Nothing
	End Sub

	Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
	End Sub

	'起動時イベント
	Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
		Dim NameBoxform_form As Form4 = New Form4
		Dim SerialKey4 As String
		Dim DecryptStr As Boolean
		Dim tryname As String

		' Flags 2 to 5 are cleared on every start, so flag 4 is false when the checks below run.
		Set_MuxF(2, False)
		Set_MuxF(3, False)
		Set_MuxF(4, False)
		Set_MuxF(5, False)

		'レジストリチェック
		If RegiIni() Then
			' A True result from RegiIni means the trial values were only just written.
			If Not Get_MuxF(4) Then
				NameBoxform_form.send_appobj(applicationObject)
				NameBoxform_form.Show()
				Set_MuxF(4, True)
			End If
			DecryptStr = False
		Else
			' TryWho returns "tryover", "tryuser" or "ErrorUser", or otherwise the pKey1 value
			' itself; that last case sends startup to the serial branch.
			tryname = TryWho()
			If tryname = "tryover" Then
				If Not Get_MuxF(4) Then
					NameBoxform_form.send_appobj(applicationObject)
					NameBoxform_form.Show()
					Set_MuxF(4, True)
				End If
				DecryptStr = False
			ElseIf tryname = "tryuser" Then
				DecryptStr = False
			ElseIf tryname = "ErrorUser" Then
				DecryptStr = False
			Else
				DecryptStr = True
			End If
		End If

		' Only the last TryWho case reaches here. The serial is read, and if it differs from the
		' two-space value that RegiIni seeds, flag 19 is set and application events are hooked.
		If DecryptStr Then
			Try
				Dim WSH4 As Object = CreateObject("WScript.Shell")
				SerialKey4 = WSH4.RegRead(ProjectNameR & KeyStr)
				WSH4 = Nothing
			Catch ex As Exception
				MsgBox(ex.ToString)
			End Try

			If SerialKey4 <> "  " Then
				Set_MuxF(19, True)
				Setup_App_XEvent(applicationObject)
			End If
		Else
			' In every other case Form4 is shown. Flag 4 is read before showing it and set
			' afterwards, so a second pass does not open it again while the flag holds.
			If Not Get_MuxF(4) Then
				NameBoxform_form.send_appobj(applicationObject)
				NameBoxform_form.Show()
				Set_MuxF(4, True)
			End If
		End If
		' The menu is built whatever the licence outcome.
		menuw()

	End Sub
	Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
		On Error Resume Next
		' On host shutdown the host has already called OnBeginShutdown itself, so it is called
		' here only for other disconnect modes.
		If RemoveMode <> Extensibility.ext_DisconnectMode.ext_dm_HostShutdown Then
			OnBeginShutdown(custom)
		End If
		applicationObject = Nothing
	End Sub

	Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
		applicationObject = application
		addInInstance = addInInst
		' When the add-in is loaded after the host has started, OnStartupComplete is not raised,
		' so it is run from here.
		If connectMode <> Extensibility.ext_ConnectMode.ext_cm_Startup Then
			OnStartupComplete(custom)
		End If
	End Sub

	Private Function TryWho() As String
		Dim verifier As New LicenseVerifier
		Dim Form3_form As New Form3
		Dim UserNameX2, UserName2, FromDate3Abc, SerialKey4 As String
		' Both values start as EmptyStr, so a value that is never read keeps that sentinel.
		Dim D3 As Object = EmptyStr
		Dim D4 As Object = EmptyStr
		Dim SmallDate As Date
		UserName2 = Form3_form.TextBox4.Text
		Try
			Dim WSH As Object = CreateObject("WScript.Shell")
			D3 = EmptyStr
			D3 = WSH.RegRead(ProjectNameR & pKey1)
			D4 = EmptyStr
			D4 = WSH.RegRead(ProjectNameR & pKey2)
			WSH = Nothing
		Catch except As ApplicationException
			MsgBox(except.ToString())
		End Try

		If D3 = TryUserStr Then
			' The trial lasts 14 days from the decoded start. If the start is day 0, SmallDate is
			' day 14: on day 14 the result is "tryuser", and from day 15 it is "tryover".
			SmallDate = DateAdd(DateInterval.Day, 14, DecodeABCDate(D4))
			If SmallDate < Now.Date Then
				TryWho = "tryover"
			Else
				TryWho = "tryuser"
			End If
		Else
			FromDate3Abc = D4
			' MidD derives the signature text from the pKey2 value; an empty result means
			' "ErrorUser".
			SerialKey4 = MidD(FromDate3Abc)
			D4 = FromDate3Abc
			UserNameX2 = SerialKey4
			If UserNameX2.Length > 0 Then
				If verifier.UserCheck(D3, UserNameX2, UserName2) Then
					' Returning D3 itself rather than a label marks the user as verified to
					' OnStartupComplete.
					TryWho = D3
				Else
					TryWho = "ErrorUser"
				End If
			Else
				TryWho = "ErrorUser"
			End If
		End If
	End Function


	'Iniチェック
	Private Function RegiIni() As Boolean
		Dim ResInt2, ResStr2 As Object
		ResStr2 = EmptyStr
		ResInt2 = EmptyStr
		Dim WSH2 As Object = CreateObject("WScript.Shell")
		Try
			' The three keys are rewritten on every run so that the values below have existing
			' parent keys.
			WSH2.RegWrite(CompanyNameR, 1, "REG_BINARY")
			WSH2.RegWrite(ProjectNameP, 1, "REG_BINARY")
			WSH2.RegWrite(ProjectNameR, 1, "REG_BINARY")

			' RegRead throws for a missing value; the empty Catch leaves the EmptyStr sentinel in
			' place.
			ResStr2 = WSH2.RegRead(ProjectNameR & pKey1)

			ResInt2 = WSH2.RegRead(ProjectNameR & pKey2)
		Catch ex As Exception
		End Try

		' Both values missing means first run. The trial marker, today's encoded date and a
		' two-space serial are seeded, and True is returned.
		If ResStr2 = EmptyStr AndAlso ResInt2 = EmptyStr Then
			Try
				WSH2.RegWrite(ProjectNameR & pKey1, TryUserStr, "REG_SZ")
				WSH2.RegWrite(ProjectNameR & pKey2, EncodeDateABC(Now.Date), "REG_SZ")
				WSH2.RegWrite(ProjectNameR & KeyStr, "  ", "REG_SZ")
			Catch ex As Exception
			End Try
			RegiIni = True
		Else
			RegiIni = False
		End If

	End Function
	''' <summary>
	''' Finds the Insert &gt; Name submenu of the Worksheet Menu Bar by its captions, reuses the
	''' add-in's button if present, or else inserts it before the Quote item.
	''' </summary>
	Sub menuw()
		Dim pNameMenu As Object
		Dim pControl As Object
		Dim QuoteIndex, ButtonIndex As Integer

		Try
			pNameMenu = _
			  applicationObject.CommandBars("Worksheet Menu Bar"). _
				Controls("挿入(&I)").Controls("名前(&N)")

			QuoteIndex = -1
			ButtonIndex = -1
			For Each pControl In pNameMenu.Controls
				If pControl.Caption = "引用(&A)..." Then
					QuoteIndex = pControl.Index
				End If
				If pControl.Caption = "設定[セル上](&S)" Then
					ButtonIndex = pControl.Index
				End If
			Next
			' Reusing an existing button avoids adding a duplicate when one is already on the
			' menu.
			If ButtonIndex <> -1 Then
				MyCmdButton = pNameMenu.Controls("設定[セル上](&S)")
			ElseIf QuoteIndex <> -1 Then
				MyCmdButton = pNameMenu.Controls.Add(Type:=MsoControlType.msoControlButton, Before:=QuoteIndex)
				With MyCmdButton
					.Caption = "設定[セル上](&S)"
					' An OnAction of "!<ProgId>" routes the click to this COM add-in.
					.OnAction = "!<NameSetOnCell.Connect>"
				End With
			Else
				' Reached when neither caption is found in the submenu.
				MsgBox("メニューが追加できません(理由：メニューの構成が予想外)")
			End If
			pNameMenu = Nothing

		Catch excep As Exception
			MsgBox("メニューが追加できません(理由：メニューの構成が予想外)")
		End Try

	End Sub
	Private Sub MyCmdButton_Click(ByVal Ctrl As Microsoft.Office.Core.CommandBarButton, ByRef CancelDefault As Boolean) Handles MyCmdButton.Click
		If Not Get_MuxF(4) Then
			Dim NameBoxform_form As New Form4
			NameBoxform_form.send_appobj(applicationObject)
			NameBoxform_form.Show()
			Set_MuxF(4, True)
		End If
	End Sub

End Class

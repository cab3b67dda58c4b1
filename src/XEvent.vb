' Turns text typed into a worksheet cell into actions on the active workbook's defined names,
' using a marker string read from the current user's registry. The registry value is written by
' the Boolean overload of SetRegiKeyStr and read back on every SheetChange, which splits the
' cell's formula text around the first occurrence of the marker. The split result picks one of
' four cases: define a name, evaluate an expression, open the name list window, or delete a name.
' Module1 supplies the substring search, name helpers and a small table of open-window flags;
' Module2 attaches and detaches the Application and holds date-text helpers.
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms
Imports Office = Microsoft.Office.Core


''' <summary>
''' Holds the Excel Application whose SheetChange events are handled; the marker must already be in
''' the registry or every change ends in a message box.
''' </summary>
Public Class XEvent
    ''' <summary>
    ''' Because the field is declared WithEvents, assigning an Application subscribes the
    ''' SheetChange handler and assigning Nothing unsubscribes it.
    ''' </summary>
    Public WithEvents myAppQ As Excel.Application
    Const ProjectNameS As String = "Name_set_on_cell"
    Const pSection As String = "DATA628"
    Const KeyStr As String = "DOC2R43"

    ''' <summary>
    ''' Runs on every cell edit. The marker and the edited text are checked for length before any
    ''' workbook name is touched.
    ''' </summary>
    Private Sub myAppQ_SheetChange(ByVal Sh As Object, ByVal Target As Excel.Range) Handles myAppQ.SheetChange
        Dim strx As String
        Dim str0, str1, str0_p, str0_s As String
        Dim i As Integer
        Dim tmpname As String = "tmptmptmp"
        Dim shellx As Object
        Dim appx As Object
        'レジストリから取得
        Try
            'WScriptのインスタンスを取得
            shellx = CreateObject("WScript.Shell")
            'レジストリの値を取得
            strx = shellx.RegRead("HKCU\Software\LANLARO\Name_set_on_cell\DATA628\DOC2R43")
            shellx = Nothing
        Catch ex As Exception
            'エラー時
            MsgBox(ex.ToString)
            ' Without the registry value there is no marker to search for, so the change is
            ' ignored after showing the error.
            Exit Sub
        End Try

        'セルの数式を取得する
        Try
            ' A failed read leaves nothing to parse, so the edit is ignored.
            str0 = Target.FormulaLocal
        Catch ex As Exception
            str0 = "" '
            Exit Sub 'マージセルの内容
        End Try

        'チェック1　指定フォーマット。存在するか？
        If strx.Length = 0 Then
            Exit Sub '指定文字列がない
        End If
        If str0.Length = 0 Then
            Exit Sub 'セル内容長さ０
        End If
        'Search命令
        i = SearchX(strx, str0, 1)
        If (i > 0) Then
            'str0_p and str0_sに分割する
            str0_p = Mid(str0, 1, i - 1)
            ' Worked example with marker "==" and cell text "abc==A1": i = 4, prefix = "abc",
            ' suffix = Mid(text, 6, 7 - 4 - 2 + 1) = "A1".
            str0_s = Mid(str0, i + strx.Length, str0.Length - i - strx.Length + 1)
            If (str0_s.Length > 0) Then
                If (str0_p.Length > 0) Then
                    'Case A 名前設定をする 名前をシートに設定し入力フィールドを消去する
                    'Cellに数式を設定する
                    Try
                        ' Converts the suffix from A1 to R1C1 style because it is later passed as
                        ' the R1C1 reference of the name; on that specific return value or an
                        ' exception, the unconverted text is used instead.
                        str0 = myAppQ.Application.ConvertFormula("=" + str0_s, Excel.XlReferenceStyle.xlA1, Excel.XlReferenceStyle.xlR1C1)
                        If (str0 = "-2146826273") Then
                            str0 = "=" + str0_s
                        End If
                    Catch ex As Exception
                        str0 = "=" + str0_s
                    End Try

                    Try
                        ' The tenth argument of Names.Add is the R1C1 reference, so the name
                        ' refers to the converted formula.
                        myAppQ.ActiveWorkbook.Names.Add(str0_p, , , , , , , , , str0)
                    Catch ex As Exception
                        MsgBox("設定に失敗しました" + vbCr + str0_p + vbCr + str0)
                    End Try
                Else
                    'Case B
                    '名前を選択の上一時的に作る
                    '名前が存在していれば取得する
                    '入力フィールドの奥（右、下）に数式を挿入し、再計させる
                    '数式を削除し、一時的に作成した名前を消す
                    '元の名前を再設定
                    Try
                        appx = myAppQ
                        ' Remembers what the scratch name currently refers to so it can be put
                        ' back afterwards; an empty result means the name did not exist.
                        str1 = appx.ActiveWorkbook.Names(tmpname).value
                    Catch ex As Exception
                        str1 = ""
                    End Try
                    Try
                        ' The suffix is registered under the scratch name as an R1C1 reference, so
                        ' Evaluate below can compute it.
                        myAppQ.ActiveWorkbook.Names.Add(tmpname, , , , , , , , , "=" + str0_s)
                    Catch ex As Exception
                        MsgBox("設定に失敗しました")
                        Exit Sub
                    End Try
                    ' Decides where the result goes: into the active cell as its formula when
                    ' MoveAfterReturn is on, otherwise as the text of a new rectangle laid exactly
                    ' over the active cell.
                    If myAppQ.MoveAfterReturn Then
                        Try
                            myAppQ.ActiveCell.FormulaR1C1 = myAppQ.Evaluate(tmpname)
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try
                    Else
                        Try
                            myAppQ.ActiveSheet.Shapes.AddShape(Office.MsoAutoShapeType.msoShapeRectangle, myAppQ.ActiveCell.Left, myAppQ.ActiveCell.Top,
                            myAppQ.ActiveCell.Width, myAppQ.ActiveCell.Height).Select()
                            myAppQ.Selection.Characters.Text = myAppQ.Evaluate(tmpname)
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try
                    End If
                    ' Deletes the scratch name if it was new, otherwise restores its earlier
                    ' reference so an existing name of that spelling survives.
                    If (str1 = "") Then
                        appx.ActiveWorkbook.Names(tmpname).Delete()
                    Else
                        myAppQ.ActiveWorkbook.Names.Add(tmpname, str1)
                    End If
                End If
            Else
                '検索文字なし
                If (str0_p.Length = 0) Then
                    'Case C 設定されている定義名表示
                    ' Slot 4 marks the name list window as open, so another bare marker does not
                    ' open a second window.
                    If Not Get_MuxF(4) Then
                        Dim NameBoxform_form As New Form4
                        NameBoxform_form.send_appobj(myAppQ.Application)
                        NameBoxform_form.Show()
                        Set_MuxF(4, True)
                    End If

                Else
                    'Case D 指定された定義名設定
                    str0_s = get_nameFromApp(myAppQ, str0_p)
                    ' Case D deletes the named definition only when it currently resolves to a
                    ' non-empty value.
                    If (str0_s <> "") Then
                        erase_nameFromApp(myAppQ, str0_p)
                    End If
                End If
            End If
        End If
    End Sub
End Class

''' <summary>
''' Keeps one XEvent instance for the add-in and exposes helpers to attach the Application, a
''' Boolean setting, and date-text encoding.
''' </summary>
Module Module2
    Dim myXEvent As New XEvent
    Dim DoComponent As Boolean
    Public Sub Setup_App_XEvent(ByRef applicationObject As Object)
        myXEvent.myAppQ = applicationObject
    End Sub
    Public Sub Remove_App_XEvent()
        myXEvent.myAppQ = Nothing
    End Sub
    Public Sub ChangeAnswerComponent(ByVal inpd As Boolean)
        DoComponent = inpd
    End Sub

    Public Function ShowAnswerComponent()
        ShowAnswerComponent = DoComponent
    End Function
    ''' <summary>
    ''' Expects yyyy/mm/dd-shaped text: the digits at positions 1-4, 6-7 and 9-10 are mapped and two
    ''' random letters A-W are inserted at positions 5 and 8, giving ten characters.
    ''' </summary>
    Public Function EncodeDateABC(ByVal indata) 'As Object
        Dim method(10) As Integer
        Dim ar(10) As String
        Dim stz
        Dim code1, code2 As String
        Dim ix As Integer
        stz = ""
        For ix = 1 To 4
            ar(ix) = Mid(indata, ix, 1)
        Next
        ar(5) = Mid(indata, 6, 1)
        ar(6) = Mid(indata, 7, 1)
        ar(7) = Mid(indata, 9, 1)
        ar(8) = Mid(indata, 10, 1)
        code1 = Chr(Int(Rnd() * 23) + 65)
        code2 = Chr(Int(Rnd() * 23) + 65)
        For ix = 1 To 8
            ' Each digit d becomes character 89 - 2d, e.g. "2" (Asc 50) gives 85 "U" and "0" gives
            ' 89 "Y".
            method(ix) = 89 - (Asc(ar(ix)) - 48) * 2
        Next
        EncodeDateABC = Chr(method(1)) & Chr(method(2)) & Chr(method(3)) & Chr(method(4)) & code1 & Chr(method(5)) & Chr(method(6)) & code2 & Chr(method(7)) & Chr(method(8))
    End Function
    ''' <summary>
    ''' Inverse of EncodeDateABC: reads the same eight positions, ignores the two random letters and
    ''' puts "/" separators back.
    ''' </summary>
    Public Function DecodeABCDate(ByVal indata) ' As Object
        Dim method(10) As Integer
        Dim ar(10) As String
        Dim stz
        Dim ix As Integer
        stz = ""
        For ix = 1 To 4
            ar(ix) = Mid(indata, ix, 1)
        Next
        ar(5) = Mid(indata, 6, 1)
        ar(6) = Mid(indata, 7, 1)
        ar(7) = Mid(indata, 9, 1)
        ar(8) = Mid(indata, 10, 1)
        For ix = 1 To 8
            ' Undoes the mapping, e.g. "U" (85) gives (89 - 85) / 2 + 48 = 50, which is "2".
            method(ix) = (89 - Asc(ar(ix))) / 2 + 48
        Next
        DecodeABCDate = Chr(method(1)) & Chr(method(2)) & Chr(method(3)) & Chr(method(4)) & "/" & Chr(method(5)) & Chr(method(6)) & "/" & Chr(method(7)) & Chr(method(8))
    End Function
    ''' <summary>
    ''' For text longer than 29 characters, swaps characters 5 and 24 and drops the last five
    ''' characters; shorter text yields "".
    ''' </summary>
    Public Function MidD(ByRef str5 As String) As String
        Dim ix As Integer
        ix = Len(str5) - 5
        If (ix > 24) Then
            Dim y, z As String
            y = Mid(str5, 5, 1)
            z = Mid(str5, 24, 1)
            ' Length check: 4 + 1 + 18 + 1 + (Len - 29) = Len - 5, e.g. a 30-character input keeps
            ' character 25 and loses 26-30.
            MidD = Mid(str5, 1, 4) & z & Mid(str5, 6, 18) & y & Mid(str5, 25, ix - 24)
        Else
            MidD = ""
        End If
    End Function

    ''' <summary>
    ''' Builds the reversed text one character at a time from the end; empty input returns "".
    ''' </summary>
    Public Function ReverseString(ByRef str5 As String) As String
        Dim b As String
        Dim ix, ly As Integer
        Dim cn As String
        ly = Len(str5)
        If (ly > 0) Then
            cn = ""
            For ix = ly To 1 Step -1
                b = Mid(str5, ix, 1)
                cn = cn + b
            Next
            ReverseString = cn
        Else
            ReverseString = ""
        End If
    End Function
End Module
''' <summary>
''' Holds the marker-search routines, workbook name helpers, the open-window flags and the registry
''' writer for the marker.
''' </summary>
Module Module1
    Const ProjectNameS As String = "Name_set_on_cell"
    Const pSection As String = "DATA628"
    Const KeyStr As String = "DOC2R43"
    ''' <summary>
    ''' Marker text last chosen; SetRegiKeyStr copies it into the registry.
    ''' </summary>
    Dim vNameSetChrs As String
    Dim MyArray(50, 6) As Object
    Dim NameA(50, 2) As Object
    Dim NameB(50, 2) As Object
    Dim NameC(50, 2) As Object
    Dim NameD(50, 2) As Object

    Const MaxMuxx = 20
    ''' <summary>
    ''' Flag per slot; only indexes 1 to 19 are accepted, so slots 0 and 20 are never used.
    ''' </summary>
    Dim muxx(MaxMuxx) As Boolean


    ''' <summary>
    ''' Returns the smallest position at or after startp in str1 that holds any character of str0,
    ''' or 0 if none does, e.g. FindX("c", "abcabc", 4) = 6.
    ''' </summary>
    Public Function FindX(ByVal str0 As String, ByVal str1 As String, ByVal startp As Integer)
        Dim count As Object
        Dim ix, k, result As Object
        Dim ch1, len0, len1 As Object
        Dim Hitflg As Boolean
        count = 0
        len0 = Len(str0)
        len1 = Len(str1)
        For k = 1 To len0
            ch1 = Mid(str0, k, 1)
            ix = startp
            Do While ((ix <= len1) And (ch1 <> Mid(str1, ix, 1)))
                ix = ix + 1
            Loop
            ' The loop stops at len1 + 1 when nothing matched, so only real hits are recorded.
            If (ix <> (len1 + 1)) Then
                'Matchしたら、その位置の値を記録する
                If (count <> 0) Then
                    If (count > ix) Then
                        count = ix
                    End If
                Else
                    count = ix
                End If
            End If
        Next
        FindX = count
    End Function
    ''' <summary>
    ''' Returns the 1-based start of str1 within str2 searching from num1, or 0, e.g. SearchX("==",
    ''' "ab==c", 1) = 3.
    ''' </summary>
    Public Function SearchX(ByVal str1 As String, ByVal str2 As String, ByVal num1 As Long)
        Dim slen1, slen2, i As Integer
        Dim loc0, Loch0 As Object
        Dim ix, count, loc1 As Object
        Dim flg0 As Boolean
        slen1 = str1.Length
        slen2 = str2.Length
        Loch0 = num1
        flg0 = False
        ' Stops early when the pattern is longer than the text left from the start position.
        If (slen1 > (slen2 - Loch0 + 1)) Then
            SearchX = 0
            Exit Function
        End If

        For i = 1 To slen1
            ix = Mid(str1, i, 1)
            loc0 = FindX(ix, str2, Loch0)
            If (loc0 = 0) Then
                SearchX = 0 '見つからなかった
                Exit Function
            End If
            If (i = 1) Then
                loc1 = loc0
                Loch0 = loc0 + 1
            Else
                If ((loc0 > 0) And (flg0)) Then ' 連続か
                    Loch0 = loc0 + 1
                Else
                    If ((loc0 = Loch0) And (flg0 = False)) Then ' 連続か
                        Loch0 = loc0 + 1
                    Else
                        ' On a gap after a partial match, restarts one past where the first
                        ' character matched and begins the pattern again; e.g. "==" in "=a="
                        ' restarts at 2, then finds "=" at 3 with nothing after it and returns 0.
                        Loch0 = loc1 + 1
                        i = 0 'i=0だからloopで１になる
                        If (slen1) > (slen2 - Loch0 + 1) Then
                            SearchX = 0
                            Exit Function
                        End If
                    End If
                End If
            End If
            flg0 = False
        Next
        SearchX = loc1
    End Function
    ''' <summary>
    ''' Replaces non-overlapping occurrences left to right, e.g. SubstituteX("aaa", "aa", "b") =
    ''' "ba"; the tail shorter than str1 is copied unchanged.
    ''' </summary>
    Function SubstituteX(ByVal str0 As String, ByVal str1 As String, ByVal str2 As String) As String
        Dim i As Integer
        Dim siz0, siz1, siz2 As Integer
        Dim chx, strz As String
        siz0 = Len(str0)
        siz1 = Len(str1)
        siz2 = Len(str2)
        i = 1
        strz = ""
        Do While (i <= siz0 - siz1 + 1)
            chx = Mid(str0, i, siz1)
            If (String.Equals(chx, str1)) Then
                strz = strz + str2 '合致
                i = i + siz1
            Else
                strz = strz + Mid(str0, i, 1)
                i = i + 1
            End If
        Loop
        strz = strz + Mid(str0, i)
        SubstituteX = strz
    End Function

    ''' <summary>
    ''' Returns the name's value, or "" when the name is missing or the lookup fails.
    ''' </summary>
    Public Function get_nameFromApp(ByRef sender As Object, ByRef namep As String) As String
        Try
            get_nameFromApp = sender.ActiveWorkbook.Names(namep).Value
        Catch ex As Exception
            get_nameFromApp = ""
        End Try
    End Function
    ''' <summary>
    ''' Reports True only when the named definition was deleted.
    ''' </summary>
    Public Function erase_nameFromApp(ByRef sender As Object, ByRef namep As String) As Boolean
        Try
            sender.ActiveWorkbook.Names(namep).Delete()
            erase_nameFromApp = True
        Catch ex As Exception
            erase_nameFromApp = False
        End Try
    End Function
    '------------------------------------------------------------------------
    Public Sub Set_MuxF(ByRef Num As Integer, ByRef Dat As Boolean)
        ' Out-of-range slot numbers only raise a message box and change nothing.
        If ((Num > 0) AndAlso (Num < MaxMuxx)) Then
            muxx(Num) = Dat
        Else
            MsgBox("クリティカルエラー(19)")
        End If
    End Sub

    Public Function Get_MuxF(ByRef Num As Integer) As Boolean
        If ((Num > 0) AndAlso (Num < MaxMuxx)) Then
            Get_MuxF = muxx(Num)
        Else
            ' For an out-of-range slot the result stays at its default, False.
            MsgBox("クリティカルエラー(20)")
        End If
    End Function
    ''' <summary>
    ''' Resets the marker to "==" and stores it in the registry.
    ''' </summary>
    Public Sub InitRegi_SolVal()
        vNameSetChrs = "=="
        Call SetRegiKeyStr(True)
    End Sub
    ''' <summary>
    ''' Stores a new marker and writes it to the registry through the Boolean overload.
    ''' </summary>
    Public Sub SetRegiKeyStr(ByRef inp As String)
        vNameSetChrs = inp
        Call SetRegiKeyStr(True)
    End Sub
    ''' <summary>
    ''' Writes the stored marker when SetFlg is True, or an empty value when False, which makes the
    ''' sheet handler ignore every edit.
    ''' </summary>
    Public Sub SetRegiKeyStr(ByRef SetFlg As Boolean)
        Dim inp As String
        If SetFlg Then
            inp = vNameSetChrs
        Else
            inp = ""
        End If
        Dim shellx As Object
        shellx = CreateObject("WScript.Shell")
        shellx.RegWrite("HKCU\Software\LANLARO\Name_set_on_cell\DATA628\DOC2R43", inp, "REG_SZ")
        shellx = Nothing
    End Sub
End Module

Imports Microsoft.Win32
Imports Excel = Microsoft.Office.Interop.Excel

' Cell-entry handling sits behind the licence check: each test writes the marker as sign-in does
' and attaches the handling itself.
Public Class WindowAndCellTests
    Inherits AddInTest
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own Excel application.
    ''' </summary>
    Private ReadOnly app As New Excel.Application

    Public Sub New()
        InitRegi_SolVal()
        ' Handling is attached to this instance's application, so entries typed into it reach the
        ' add-in.
        Setup_App_XEvent(app)
    End Sub

    <Fact>
    Public Sub CellEntriesDefineComputeAndDeleteNames()
        app.TypeIntoActiveCell("abc==1+2")
        ' "name==formula" defines a workbook name that holds the formula with a single '='.
        Assert.Equal("=1+2", app.ActiveWorkbook.Names("abc").Value)
        app.TypeIntoActiveCell("==abc*2")
        ' "==expr" puts the computed result in the cell without adding a name, so the count stays
        ' at 1.
        Assert.Equal("6", CStr(app.ActiveCell.FormulaR1C1))
        Assert.Equal(1, app.ActiveWorkbook.Names.Count)
        ' Defining tmptmptmp beforehand lets the test check that evaluation leaves an existing
        ' name of that spelling unchanged.
        app.ActiveWorkbook.Names.Add("tmptmptmp", , , , , , , , , "=5")
        app.MoveAfterReturn = False
        app.TypeIntoActiveCell("==1+2")
        ' With MoveAfterReturn off, the result appears as selected text whose top lines up with
        ' the active cell.
        Assert.Equal("3", app.Selection.Characters.Text)
        Assert.Equal(CSng(app.ActiveCell.Top), app.Selection.Top)
        Assert.Equal("=5", app.ActiveWorkbook.Names("tmptmptmp").Value)
        app.TypeIntoActiveCell("==")
        ' Repeated "==" entries still leave only one name list window.
        app.TypeIntoActiveCell("==")
        Assert.Equal(1, NameListWindows())
        ' "name==" with nothing after it deletes that name.
        app.TypeIntoActiveCell("abc==")
        Assert.Null(app.ActiveWorkbook.Names.Cast(Of Excel.Name)().FirstOrDefault(Function(n) n.Name = "abc"))
        ' Once the marker is cleared, entries neither define nor delete names, so only tmptmptmp
        ' remains.
        SetRegiKeyStr(False)
        app.TypeIntoActiveCell("xyz==1")
        app.TypeIntoActiveCell("tmptmptmp==")
        Assert.Equal(1, app.ActiveWorkbook.Names.Count)
    End Sub

    <Fact>
    Public Sub NameListShowsNamesAndFreesItsSlotWhenClosed()
        app.TypeIntoActiveCell("abc==1+2")
        app.TypeIntoActiveCell("==")
        Dim window As Form4 = Application.OpenForms.OfType(Of Form4)().Single()
        ' Each list item is the name, a tab, then its formula.
        Assert.Equal({"abc" & vbTab & "=1+2"}, window.ListBox1.Items.Cast(Of String)())
        window.Close()
        ' Closing the window clears flag 4, so the next "==" can open the list again.
        Assert.False(Get_MuxF(4))
        app.TypeIntoActiveCell("==")
        Assert.Equal(1, NameListWindows())
    End Sub

    <Fact>
    Public Sub AuthenticationWindowButtonsAndClosing()
        Registry.SetValue(KeyPath, "DOC949", "PXDW&ES")
        Registry.SetValue(KeyPath, "DOC948", "")
        Dim window As New Form3
        window.Show()
        Assert.True(window.Button2.Enabled)
        Registry.SetValue(KeyPath, "DOC948", "x")
        ' With DOC948 now non-empty, rechecking disables Button2.
        window.ninsyo(True)
        Assert.False(window.Button2.Enabled)
        Set_MuxF(3, True)
        window.Button3.PerformClick()
        Assert.Equal("EXIT", window.TextBox3.Text)
        Assert.False(Get_MuxF(3))
        window = New Form3
        window.Show()
        Set_MuxF(3, True)
        ' Button5 writes "empty" to both values, shows EXIT, hides the window and clears flag 3.
        window.Button5.PerformClick()
        Assert.Equal({"empty", "EXIT"}, {Registry.GetValue(KeyPath, "DOC949", Nothing), window.TextBox3.Text})
        Assert.Equal("empty", Registry.GetValue(KeyPath, "DOC948", Nothing))
        Assert.False(window.Visible Or Get_MuxF(3))
    End Sub
End Class

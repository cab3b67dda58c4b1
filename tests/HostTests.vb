Imports Microsoft.Win32
Imports Excel = Microsoft.Office.Interop.Excel
Imports Extensibility

' Each test begins on a registry without the add-in's key and ends with the add-in's windows closed.
Public MustInherit Class AddInTest
    Implements IDisposable
    ''' <summary>
    ''' Full-hive form of the path, as Registry.GetValue and Registry.SetValue take it; the tests
    ''' read and write the add-in's stored values by name under this key.
    ''' </summary>
    Friend Const KeyPath As String = "HKEY_CURRENT_USER\Software\LANLARO\Name_set_on_cell\DATA628"

    Public Sub New()
        ' Passing False for throwOnMissingSubKey lets this succeed when the subtree is already
        ' absent, so every test begins as a first start.
        Registry.CurrentUser.DeleteSubKeyTree("Software\LANLARO", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToArray takes a copy first, because closing a form removes it from Application.OpenForms
        ' and would change the collection during the loop.
        For Each openForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            openForm.Close()
        Next
        Remove_App_XEvent()
    End Sub

    ''' <summary>
    ''' Counts only open Form4 instances, which these tests treat as the name list window.
    ''' </summary>
    Friend Shared Function NameListWindows() As Integer
        Return Application.OpenForms.OfType(Of Form4)().Count()
    End Function
End Class

' Tests through the add-in as the host joins it.
Public Class HostTests
    Inherits AddInTest
    ''' <summary>
    ''' Shared empty array passed as the custom argument to every IDTExtensibility2 call.
    ''' </summary>
    Private custom As Array = New Object() {}

    Private Function Start(ByVal app As Excel.Application) As IDTExtensibility2
        ' CreateObject resolves the ProgID through COM, and the calls then follow the host's
        ' startup order: OnConnection in startup mode, then OnStartupComplete.
        Dim addIn As IDTExtensibility2 = CreateObject("NameSetOnCell.Connect")
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        Return addIn
    End Function

    Private Shared Function NameMenu(ByVal app As Excel.Application) As Microsoft.Office.Core.CommandBarControls
        Dim bar As Object = app.CommandBars("Worksheet Menu Bar")
        ' Walks the worksheet menu bar by its captions, so the lookup fails on a host whose menus
        ' carry other captions.
        Return bar.Controls("挿入(&I)").Controls("名前(&N)").Controls
    End Function

    <Fact>
    Public Sub FirstStartWritesTheTrialAndOpensTheNameList()
        Start(New Excel.Application)
        ' A first start stores the trial user value, today's date in encoded form and a two-space
        ' value under DOC2R43.
        Assert.Equal("PXDW&ES", Registry.GetValue(KeyPath, "DOC949", Nothing))
        Assert.Equal(Today, CDate(DecodeABCDate(Registry.GetValue(KeyPath, "DOC948", Nothing))))
        ' WScript.Shell's RegRead takes the short HKCU hive name, hence the Replace.
        Assert.Equal("  ", CreateObject("WScript.Shell").RegRead(KeyPath.Replace("HKEY_CURRENT_USER", "HKCU") & "\DOC2R43"))
        Assert.True(Get_MuxF(4))
        Assert.Equal(1, NameListWindows())
    End Sub

    <Theory>
    <InlineData("PXDW&ES", 14)>
    <InlineData("PXDW&ES", 15)>
    <InlineData("user1", -1)>
    Public Sub LaterStartsWithoutALicenceOpenTheNameListOnly(ByVal user As String, ByVal daysAgo As Integer)
        ' Repeating the 16-character string six times gives a 96-character serial that these cases
        ' expect the licence check to reject.
        Dim serial As String = String.Concat(Enumerable.Repeat("0123456789ABCDEF", 6))
        Registry.SetValue(KeyPath, "DOC949", user)
        ' A negative daysAgo stores the serial for a named user; otherwise the trial user gets a
        ' start date 14 or 15 days back, and every case expects no licence.
        Registry.SetValue(KeyPath, "DOC948", If(daysAgo < 0, serial, EncodeDateABC(Today.AddDays(-daysAgo))))
        Registry.SetValue(KeyPath, "DOC2R43", "==")
        Dim app As New Excel.Application
        Start(app)
        Assert.Equal(1, NameListWindows())
        ' With cell-entry handling attached this entry would define a name, so a count of zero
        ' shows that it was not attached.
        app.TypeIntoActiveCell("abc==1")
        Assert.Equal(0, app.ActiveWorkbook.Names.Count)
    End Sub

    <Fact>
    Public Sub MenuButtonGoesBeforeQuoteAndIsReused()
        Dim app As New Excel.Application
        Start(app)
        Dim captions = NameMenu(app).Cast(Of Microsoft.Office.Core.CommandBarControl)().Select(Function(c) c.Caption).ToList()
        ' The button must sit directly before the quote item, so its index is one less.
        Assert.Equal(captions.IndexOf("引用(&A)...") - 1, captions.IndexOf("設定[セル上](&S)"))
        ' The "!<ProgID>" form of OnAction sends clicks on the button to the COM add-in.
        Assert.Equal("!<NameSetOnCell.Connect>", CType(NameMenu(app)("設定[セル上](&S)"), Microsoft.Office.Core.CommandBarButton).OnAction)
        Start(app)
        ' A second start on the same application must reuse the button, so the control count stays
        ' the same.
        Assert.Equal(captions.Count, NameMenu(app).Count)
    End Sub

    <Fact>
    Public Sub MenuButtonOpensOneNameList()
        Dim app As New Excel.Application
        Start(app)
        ' Closes the list opened at startup, so any window counted afterwards comes from the
        ' button.
        Application.OpenForms(0).Close()
        Dim button As Microsoft.Office.Core.CommandBarButton = NameMenu(app)("設定[セル上](&S)")
        button.Execute()
        ' A second press while the list is open must not open another window.
        button.Execute()
        Assert.Equal(1, NameListWindows())
    End Sub

    <Fact>
    Public Sub ShutdownAndUnloadRemoveTheMenuButton()
        Dim app As New Excel.Application
        Dim count As Integer = NameMenu(app).Count
        ' Start adds the button and OnBeginShutdown removes it, so the count returns to its value
        ' before the start.
        Start(app).OnBeginShutdown(custom)
        Assert.Equal(count, NameMenu(app).Count)
        Dim addIn As IDTExtensibility2 = Start(app)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
        ' A host-shutdown disconnection keeps the button, and only the user-closed one removes it.
        Assert.Equal(count + 1, NameMenu(app).Count)
        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
        Assert.Equal(count, NameMenu(app).Count)
    End Sub
End Class

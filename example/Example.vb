' The example host: does Excel's part for the add-in, with the stand-in Excel from stubs/.
Module Example
    ''' <summary>
    ''' The single-threaded apartment attribute is needed because the add-in's Windows Forms windows
    ''' are shown on this thread.
    ''' </summary>
    <STAThread>
    Sub Main(ByVal args As String())
        Dim app As New Microsoft.Office.Interop.Excel.Application
        Dim custom As System.Array = New Object() {}
        ' The add-in is created from its registered ProgID, so it must be registered for COM
        ' before this runs.
        Dim addIn As Extensibility.IDTExtensibility2 = CreateObject("NameSetOnCell.Connect")
        addIn.OnConnection(app, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        For Each text As String In args
            ' Each argument goes into the active cell as if typed and entered, raising SheetChange
            ' for the add-in.
            app.TypeIntoActiveCell(text)
        Next
        For Each nameX As Microsoft.Office.Interop.Excel.Name In app.ActiveWorkbook.Names
            Console.WriteLine(nameX.Name & " " & nameX.Value)
        Next
        ' Main waits here until every window the add-in opened is closed, pumping messages so
        ' those windows stay responsive.
        Do While System.Windows.Forms.Application.OpenForms.Count > 0
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(20)
        Loop
        addIn.OnBeginShutdown(custom)
        addIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, custom)
    End Sub
End Module

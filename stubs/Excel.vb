' Stand-in for the Excel host (Microsoft.Office.Interop.Excel), not on this machine: one workbook
' with one sheet, the menu that the add-in extends, and TypeIntoActiveCell for the user's typing.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Excel
    Public Enum XlReferenceStyle
        xlR1C1 = -4150
        xlA1 = 1
    End Enum

    Public Class Application
        Public Event SheetChange(ByVal Sh As Object, ByVal Target As Range)
        Public ReadOnly Property ActiveWorkbook As New Workbook
        Public ReadOnly Property ActiveSheet As Worksheet
        Public ReadOnly Property CommandBars As New CommandBars
        Public Property MoveAfterReturn As Boolean = True
        Public Property Selection As Object
        Private activeRow As Integer = 1

        Public Sub New()
            ActiveSheet = New Worksheet(Me)
            Dim insert As CommandBarPopup = CommandBars.Add("Worksheet Menu Bar").Controls.Add(MsoControlType.msoControlPopup)
            insert.Caption = "挿入(&I)"
            Dim names As CommandBarPopup = insert.Controls.Add(MsoControlType.msoControlPopup)
            names.Caption = "名前(&N)"
            For Each caption As String In {"定義(&D)...", "貼り付け(&P)...", "作成(&C)...", "引用(&A)...", "ラベル(&L)..."}
                names.Controls.Add().Caption = caption
            Next
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                ' ActiveCell here is always in column A and moves only one row down per Enter,
                ' unlike Excel, where it follows the selection and MoveAfterReturnDirection.
                Return ActiveSheet.Cell(activeRow, 1)
            End Get
        End Property

        ' The stand-in converts no references: the formula comes back as it is.
        Public Function ConvertFormula(ByVal Formula As Object, ByVal FromReferenceStyle As XlReferenceStyle,
                                       Optional ByVal ToReferenceStyle As Object = Nothing) As Object
            Return Formula
        End Function

        ' Computes the arithmetic of a defined name or a formula, defined names inside replaced by their formulas.
        Public Function Evaluate(ByVal Name As Object) As Object
            Dim text As String = CStr(Name), last As String = Nothing
            Do While text <> last
                last = text
                text = Regex.Replace(text, "[\p{L}_][\p{L}\p{N}_.]*",
                    Function(m)
                        Dim defined As Name = ActiveWorkbook.Names.Find(m.Value)
                        Return If(defined Is Nothing, m.Value, "(" & defined.Value.TrimStart("="c) & ")")
                    End Function)
            Loop
            ' Only arithmetic that DataTable.Compute understands works here, whereas Excel's
            ' Evaluate also handles worksheet functions and cell references.
            Return New DataTable().Compute(text.TrimStart("="c), "")
        End Function

        ' Host side: the user types text into the active cell and presses Enter.
        Public Sub TypeIntoActiveCell(ByVal text As String)
            Dim target As Range = ActiveCell
            target.FormulaLocal = text
            If MoveAfterReturn Then activeRow += 1
            RaiseEvent SheetChange(ActiveSheet, target)
        End Sub
    End Class

    Public Class Workbook
        Public ReadOnly Property Names As New Names
    End Class

    Public Class Names
        Inherits NamedItems(Of Name)

        Protected Overrides Function KeyOf(ByVal item As Name) As String
            Return item.Name
        End Function

        ' Stores or replaces the name, with the formula given as RefersTo or RefersToR1C1; the stand-in
        ' converts no references, so both are kept as given.
        Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal RefersTo As Object = Nothing, Optional ByVal Visible As Object = Nothing,
                            Optional ByVal MacroType As Object = Nothing, Optional ByVal ShortcutKey As Object = Nothing, Optional ByVal Category As Object = Nothing,
                            Optional ByVal NameLocal As Object = Nothing, Optional ByVal RefersToLocal As Object = Nothing, Optional ByVal CategoryLocal As Object = Nothing,
                            Optional ByVal RefersToR1C1 As Object = Nothing) As Name
            Dim added As Name = Find(CStr(Name))
            If added Is Nothing Then
                added = New Name With {.Name = CStr(Name), .Parent = Me}
                items.Add(added)
            End If
            added.Value = CStr(If(RefersTo, RefersToR1C1))
            Return added
        End Function
    End Class

    Public Class Name
        Public Property Name As String
        Public Property Value As String
        Friend Parent As Names

        Public Sub Delete()
            Parent.Remove(Me)
        End Sub
    End Class

    Public Class Worksheet
        Public ReadOnly Property Shapes As Shapes
        Private ReadOnly cells As New Dictionary(Of String, Range)

        Friend Sub New(ByVal app As Application)
            Shapes = New Shapes With {.App = app}
        End Sub

        Friend Function Cell(ByVal row As Integer, ByVal column As Integer) As Range
            Dim key As String = row & "," & column
            If Not cells.ContainsKey(key) Then cells(key) = New Range With {.Row = row, .Column = column}
            Return cells(key)
        End Function
    End Class

    Public Class Range
        Public Property Row As Integer
        Public Property Column As Integer
        Public Property FormulaLocal As Object = ""

        Public Property FormulaR1C1 As Object
            Get
                ' The same text is returned as FormulaLocal, with no conversion between A1 and
                ' R1C1 references, unlike Excel.
                Return FormulaLocal
            End Get
            Set(ByVal value As Object)
                FormulaLocal = value
            End Set
        End Property

        ' Every column 48 points wide and every row 13.5 points high.
        Public ReadOnly Property Left As Object
            Get
                Return (Column - 1) * 48.0
            End Get
        End Property

        Public ReadOnly Property Top As Object
            Get
                Return (Row - 1) * 13.5
            End Get
        End Property

        Public ReadOnly Property Width As Object
            Get
                Return 48.0
            End Get
        End Property

        Public ReadOnly Property Height As Object
            Get
                Return 13.5
            End Get
        End Property
    End Class

    Public Class Shapes
        Inherits List(Of Shape)
        Friend App As Application

        ''' <summary>
        ''' Type is ignored and every shape is a plain box holding text, unlike Excel, which draws
        ''' the requested autoshape.
        ''' </summary>
        Public Function AddShape(ByVal Type As MsoAutoShapeType, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Dim added As New Shape With {.App = App, .Left = Left, .Top = Top, .Width = Width, .Height = Height}
            Add(added)
            Return added
        End Function
    End Class

    Public Class Shape
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public ReadOnly Property Characters As New Characters
        Friend App As Application

        Public Sub [Select]()
            App.Selection = Me
        End Sub
    End Class

    Public Class Characters
        Public Property Text As String
    End Class
End Namespace

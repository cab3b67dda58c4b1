' Stand-in for Microsoft.Office.Core (Office's command bars), not on this machine: a tree of menus
' that the host fills, and buttons whose Execute stands for the user's click.
Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
        msoControlPopup = 10
    End Enum

    Public Enum MsoAutoShapeType
        msoShapeRectangle = 1
    End Enum

    Public Class CommandBars
        Private ReadOnly bars As New Dictionary(Of String, CommandBar)

        Default Public ReadOnly Property Item(ByVal Index As Object) As CommandBar
            Get
                ' A numeric index is looked up as a bar named by that number, unlike Office, which
                ' also accepts a 1-based position.
                Return bars(CStr(Index))
            End Get
        End Property

        Public Function Add(ByVal Name As String) As CommandBar
            bars(Name) = New CommandBar With {.Name = Name}
            Return bars(Name)
        End Function
    End Class

    Public Class CommandBar
        Public Property Name As String
        Public ReadOnly Property Controls As New CommandBarControls
    End Class

    ' Shared by the stand-ins' collections: items found by name, an unknown name throwing as in Office.
    Public MustInherit Class NamedItems(Of T As Class)
        Implements IEnumerable
        Protected ReadOnly items As New List(Of T)
        Protected MustOverride Function KeyOf(ByVal item As T) As String

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                ' Every index is turned into text and matched against the keys, so a number is
                ' never taken as a position, unlike Office collections, which accept 1-based
                ' indexes.
                Dim found As T = Find(CStr(Index))
                If found Is Nothing Then Throw New ArgumentException("No item """ & CStr(Index) & """")
                Return found
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Friend Function Find(ByVal text As String) As T
            Return items.Find(Function(i) String.Equals(KeyOf(i), text, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Sub Remove(ByVal item As T)
            items.Remove(item)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControls
        Inherits NamedItems(Of CommandBarControl)

        Protected Overrides Function KeyOf(ByVal item As CommandBarControl) As String
            Return item.Caption
        End Function

        ' Before is the 1-based index of the control that the new one goes in front of.
        Public Function Add(Optional ByVal Type As Object = MsoControlType.msoControlButton, Optional ByVal Id As Object = Nothing,
                            Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing,
                            Optional ByVal Temporary As Object = Nothing) As CommandBarControl
            Dim control As CommandBarControl
            If CType(Type, MsoControlType) = MsoControlType.msoControlPopup Then control = New CommandBarPopup Else control = New CommandBarButton
            control.Parent = Me
            items.Insert(If(Before Is Nothing, items.Count, CInt(Before) - 1), control)
            Return control
        End Function

        Friend Function IndexOf(ByVal control As CommandBarControl) As Integer
            Return items.IndexOf(control) + 1
        End Function
    End Class

    Public Class CommandBarControl
        Public Property Caption As String
        Friend Parent As CommandBarControls

        Public ReadOnly Property Index As Integer
            Get
                Return Parent.IndexOf(Me)
            End Get
        End Property

        Public Sub Delete()
            Parent.Remove(Me)
        End Sub
    End Class

    Public Class CommandBarPopup
        Inherits CommandBarControl
        Public ReadOnly Property Controls As New CommandBarControls
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Property OnAction As String
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

        ' Host side: the user clicks the button.
        Public Sub Execute()
            ' Only the Click event is raised, and OnAction is not run, unlike Office, where
            ' Execute runs the procedure assigned to the control.
            RaiseEvent Click(Me, False)
        End Sub
    End Class
End Namespace

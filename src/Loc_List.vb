' Keeps Loc objects in a binding list that owns them: insertion attaches the item and gives it a
' unique name, removal detaches it, and replacing or clearing items throws. Items report their own
' changes through OnItemChanged, which raises ListChanged at the item's index. The Engine passed
' to the constructor is what the items use to reach the server.
Imports System.ComponentModel

Public Class Loc_List : Inherits Util_BindingList(Of Loc)

    Public Sub New()
    End Sub

    Public Sub New(ByVal Engine As Engine)
        m_Engine = Engine
    End Sub

    Private m_Engine As Engine
    Public ReadOnly Property Engine() As Engine
        Get
            Return m_Engine
        End Get
    End Property


#Region "Overrides"
    Protected Overrides Sub OnAddingNew(ByVal e As System.ComponentModel.AddingNewEventArgs)
        ' AddNew therefore creates a blank Loc, which then passes through InsertItem like any
        ' other item.
        e.NewObject = New Loc()
        MyBase.OnAddingNew(e)
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
        Dim i As Loc = Me(index)
        MyBase.RemoveItem(index)
        ' Detaching after removal stops the item from raising notifications on this list.
        i.m_Loc_List = Nothing
        SetDirty()
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Loc)
        ' The item is attached before the base insert, so handlers of the insert notification
        ' already see it as belonging to this list.
        item.m_Loc_List = Me
        MyBase.InsertItem(index, item)
        ' Skipped during MoveItem within this list, so a moved item keeps its name.
        If Not Me.IsInMoving Then
            ' Nadanie unikalnej nazwy
            Dim ActName As String = item.Name
            Dim i As Int32 = 1
            Do While True
                Dim TestName As String
                ' E.g. inserting "Br" while "Br" and "Br2" exist tries "Br", then "Br2", then
                ' settles on "Br3".
                If i = 1 Then TestName = ActName Else TestName = ActName & i
                Dim Unique As Boolean = True
                For Each q As Loc In Me
                    If (Not q Is item) AndAlso TestName = q.Name Then Unique = False : Exit For
                Next
                If Unique Then
                    ' The item is already attached, so a rename here goes through SetDirty and
                    ' raises ItemChanged for it.
                    item.Name = TestName
                    Exit Do
                End If
                i += 1
            Loop
        End If
        SetDirty()
    End Sub

    Protected Overrides Sub ClearItems()
        ' Items can only be removed one at a time, for example with RemoveAt.
        Throw New NotSupportedException("ClearItems")
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As Loc)
        Throw New NotSupportedException("SetItem")
    End Sub
#End Region


    Public Sub SetDirty()

    End Sub

    Friend Sub OnItemChanged(ByVal Item As Loc)
        ' IndexOf is a linear search; an item no longer in the list raises nothing.
        Dim i As Int32 = Me.IndexOf(Item)
        If i >= 0 Then
            OnListChanged(New ListChangedEventArgs(ListChangedType.ItemChanged, i))
        End If
    End Sub

End Class

' Extends BindingList with MoveItem, which moves an element within this list or into another by
' removing it and then inserting it. IsInMoving is set while this happens, so overrides in derived
' lists can tell a move from a fresh insert. If the insertion throws, the element is put back at
' its old index and the exception still propagates.
Imports System.ComponentModel

Public Class Util_BindingList(Of T) : Inherits BindingList(Of T)

    Public Overridable Function MoveItem(ByVal oldIndex As Int32, ByVal InsertBeforeIndex As Int32, Optional ByVal NewList As Util_BindingList(Of T) = Nothing) As T
        ' Przeniesienie elemntu na indeksie oldIndex tak, aby był przed elementem InsertBeforeIndex
        ' InsertBeforeIndex - pozycja indeksu po przeniesieniu = stan początkowy
        If NewList Is Nothing Then NewList = Me
        If oldIndex < 0 OrElse oldIndex > Me.Count - 1 Then Throw New ArgumentException("oldIndex")
        ' Equal to Count is allowed and appends the element.
        If InsertBeforeIndex < 0 OrElse InsertBeforeIndex > NewList.Count Then Throw New ArgumentException("InsertBeforeIndex")
        Dim o As T = Me(oldIndex)
        If NewList Is Me AndAlso oldIndex = InsertBeforeIndex Then
            ' Nie ma zmiany
        Else
            Dim state As Boolean
            Try
                ' The flag is set only on this list, so inserting into a different NewList runs
                ' that list's overrides as a normal insert.
                Me.IsInMoving = True
                Me.RemoveAt(oldIndex)
                state = True
                ' Removal shifts later elements down by one: moving index 1 before index 4 removes
                ' it and then inserts it at 3, so it ends up just before the element that was at
                ' 4.
                If NewList Is Me AndAlso InsertBeforeIndex > oldIndex Then InsertBeforeIndex -= 1
                NewList.Insert(InsertBeforeIndex, o)
                state = False
            Finally
                ' state is True only when the removal succeeded and the insert threw, so the
                ' element is restored to its original position.
                If state Then Me.Insert(oldIndex, o)
                Me.IsInMoving = False
            End Try
        End If
        Return o
    End Function

    ' Blokowanie aktualizacji podczas przesuwania
    Protected IsInMoving As Boolean

End Class

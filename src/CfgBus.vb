' Holds the bus entries of a profile's configuration and keeps each bus tied to the list that owns
' it. A bus knows its list only through m_Bus_List, which CfgBus_List sets on insert and clears on
' removal. Profile and Engine are reached by walking from the list to its profile and on to that
' profile's list. Every real change to a bus property calls SetDirty, which marks the profile
' dirty (and from there the engine) and raises an ItemChanged list event so bound views refresh.
' Inserted buses get unique names, and clearing or replacing items wholesale is refused.
Option Strict On
Option Explicit On 
Option Infer Off

Public Class CfgBus
  Private m_Name As String = "Bus"
  Private m_BusNumber As Integer = 1

  Public Property Name() As String
    Get
      Return m_Name
    End Get
    Set(ByVal value As String)
      ' The setter only propagates when the value really changes, so assigning the same name
      ' raises no event and leaves the dirty flag as it is.
      If m_Name <> value Then
        m_Name = value
        SetDirty()
      End If
    End Set
  End Property

  Public Property Number() As Integer
    Get
      Return m_BusNumber
    End Get
    Set(ByVal value As Integer)
      If m_BusNumber <> value Then
        m_BusNumber = value
        SetDirty()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Set by CfgBus_List in InsertItem and cleared in RemoveItem; while it is Nothing, SetDirty does
  ''' nothing and Profile and Engine return Nothing.
  ''' </summary>
  Friend m_Bus_List As CfgBus_List
  Public ReadOnly Property Bus_List() As CfgBus_List
    Get
      Return m_Bus_List
    End Get
  End Property

  Public ReadOnly Property Profile() As CfgProfile
    Get
      If m_Bus_List IsNot Nothing Then
        Return m_Bus_List.Profile
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public ReadOnly Property Engine() As Engine
    Get
      If m_Bus_List IsNot Nothing AndAlso m_Bus_List.Profile IsNot Nothing Then
        Return m_Bus_List.Profile.Engine
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public Sub SetDirty()
    If m_Bus_List IsNot Nothing Then
      ' The dirty mark goes up to the profile first, then the list reports the change at this
      ' bus's current index.
      m_Bus_List.SetDirty()
      m_Bus_List.OnItemChanged(Me)
    End If
  End Sub

End Class


Public Class CfgBus_List
  Inherits PeltaDex.Util_BindingList(Of CfgBus)

  Private m_Profile As CfgProfile

  Public ReadOnly Property Profile() As CfgProfile
    Get
      Return m_Profile
    End Get
  End Property

  Public Sub New()
    ' do nothing
  End Sub

  Public Sub New(ByVal Profile As CfgProfile)
    m_Profile = Profile
  End Sub

  Protected Overrides Sub OnAddingNew(ByVal e As System.ComponentModel.AddingNewEventArgs)
    ' AddNew yields a bus with the defaults "Bus" and number 1; InsertItem then renames it if that
    ' name is already taken.
    e.NewObject = New CfgBus()
    MyBase.OnAddingNew(e)
  End Sub

  Protected Overrides Sub RemoveItem(ByVal index As Integer)
    ' The item is fetched before removal because the index no longer points to it afterwards;
    ' detaching it stops its later edits from marking this list's profile dirty.
    Dim Itm As CfgBus = Me(index)
    MyBase.RemoveItem(index)
    Itm.m_Bus_List = Nothing
    SetDirty()
  End Sub

  Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As CfgBus)
    ' The owner is set before the base insert and the rename comes after it, so the Name setter's
    ' SetDirty finds the item with IndexOf and raises ItemChanged at its new position.
    item.m_Bus_List = Me
    MyBase.InsertItem(index, item)


    ' Unless IsInMoving, the name gets the first free numeric suffix, checked against every other
    ' item. With "Bus" and "Bus2" present, a new "Bus" becomes "Bus3".
    If Not IsInMoving Then
      Dim itmno As Integer
      Dim itmNameTry As String
      Dim itmName As String = item.Name
      For itmno = 1 To Integer.MaxValue
        If itmno <> 1 Then
          itmNameTry = itmName & itmno
        Else
          itmNameTry = itmName
        End If

        Dim unique As Boolean = True
        For Each itm As CfgBus In Me
          If itm IsNot item Then
            If itmNameTry = itm.Name Then
              unique = False
              Exit For
            End If
          End If
        Next
        If unique Then
          Exit For
        End If
      Next
      item.Name = itmNameTry
    End If

    SetDirty()
  End Sub

  ''' <summary>
  ''' Clear and indexer assignment are refused, so items leave only through RemoveItem, which
  ''' detaches each one, and enter only through InsertItem, which attaches and renames them.
  ''' </summary>
  Protected Overrides Sub ClearItems()
    Throw New System.NotSupportedException("ClearItems")
  End Sub

  Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As CfgBus)
    Throw New System.NotSupportedException("SetItem")
  End Sub

  Public Sub SetDirty()
    If m_Profile IsNot Nothing Then
      m_Profile.SetDirty()
    End If
  End Sub

  Friend Sub OnItemChanged(ByVal Item As CfgBus)
    ' IndexOf gives -1 for an item that is not in this list, and no event is raised then.
    Dim v As Integer = Me.IndexOf(Item)
    If v >= 0 Then
      Me.OnListChanged(New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemChanged, v))
    End If
  End Sub

End Class

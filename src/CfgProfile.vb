' Describes the connection profiles the engine can use and stores them as XML. A CfgProfile keeps
' server and display settings. CfgProfile_List owns the profiles, sets each one's back-reference
' on insert, renames duplicates and forwards dirty marks to the Engine it was built with. Saving
' writes a Profiles element holding one attribute-only Profile element per item. Loading empties
' the list, rebuilds each Profile element with missing attributes left at their defaults, and adds
' it, so the insert rules apply to loaded data too.
Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Xml


Public Class CfgProfile
  Private m_Name As String = "Profile"
  Private m_ServerAddress As String
  ''' <summary>
  ''' These field defaults are what a profile keeps when loading finds no matching attribute.
  ''' </summary>
  Private m_ServerPort As Integer = 12346
  Private m_IgnoreLocGLInfoFromServer_InSeconds As Integer = 3
  Private m_BusNumber_GL As Integer
  Private m_UIForm As UIForms = UIForms.Form_BigButtons

  Public Property Name() As String
    Get
      Return m_Name
    End Get
    Set(ByVal value As String)
      If m_Name <> value Then
        m_Name = value
        SetDirty()
      End If
    End Set
  End Property

  Public Property ServerAddress() As String
    Get
      Return m_ServerAddress
    End Get
    Set(ByVal value As String)
      If m_ServerAddress <> value Then
        m_ServerAddress = value
        SetDirty()
      End If
    End Set
  End Property

  Public Property ServerPort() As Integer
    Get
      Return m_ServerPort
    End Get
    Set(ByVal value As Integer)
      If m_ServerPort <> value Then
        m_ServerPort = value
        SetDirty()
      End If
    End Set
  End Property

  Public Property IgnoreLocGLInfoFromServer_InSeconds() As Integer
    Get
      Return m_IgnoreLocGLInfoFromServer_InSeconds
    End Get
    Set(ByVal value As Integer)
      If m_IgnoreLocGLInfoFromServer_InSeconds <> value Then
        m_IgnoreLocGLInfoFromServer_InSeconds = value
        SetDirty()
      End If
    End Set
  End Property

  Public Property BusNumber_GL() As Integer
    Get
      Return m_BusNumber_GL
    End Get
    Set(ByVal value As Integer)
      If value <> m_BusNumber_GL Then
        m_BusNumber_GL = value
        SetDirty()
      End If
    End Set
  End Property

  Public Property UIForm() As UIForms
    Get
      Return m_UIForm
    End Get
    Set(ByVal value As UIForms)
      If value <> m_UIForm Then
        m_UIForm = value
        SetDirty()
      End If
    End Set
  End Property
  ''' <summary>
  ''' Saved as the underlying integer, so Form_List is 0 and Form_BigButtons is 1; reordering the
  ''' members changes what stored files mean.
  ''' </summary>
  Public Enum UIForms
    Form_List
    Form_BigButtons
  End Enum

  Friend m_Profile_List As CfgProfile_List
  Public ReadOnly Property Profile_List() As CfgProfile_List
    Get
      Return m_Profile_List
    End Get
  End Property

  ''' <summary>
  ''' Nothing until the profile is inserted into a list that was built with an engine.
  ''' </summary>
  Public ReadOnly Property Engine() As Engine
    Get
      If m_Profile_List IsNot Nothing Then
        Return m_Profile_List.Engine
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return Name
  End Function

  Public Sub SaveConfiguration(ByVal x As XmlWriter)
    ' The writer ends up after this element's end tag, so the list can write the next profile
    ' straight after it.
    x.WriteStartElement("Profile")
    x.WriteAttributeString("Version", "1")
    x.WriteAttributeString("Name", Name)
    x.WriteAttributeString("ServerAddress", ServerAddress)
    x.WriteAttributeString("ServerPort", CStr(ServerPort))
    x.WriteAttributeString("IgnoreLocGLInfoFromServer", XmlConvert.ToString(IgnoreLocGLInfoFromServer_InSeconds))
    x.WriteAttributeString("BusNumber_GL", XmlConvert.ToString(BusNumber_GL))
    x.WriteAttributeString("UIForm", XmlConvert.ToString(CInt(UIForm)))
    x.WriteEndElement()
  End Sub

  Public Shared Function LoadConfiguration(ByVal x As XmlReader) As CfgProfile
    ' Precondition: the reader sits on a Profile element. GetAttribute does not move the reader,
    ' so the caller must step past the element afterwards.
    If x.Name <> "Profile" Then
      Throw New ApplicationException("x.Name isn't 'profile'")
    End If

    ' The new profile has no list yet, so the setters below mark nothing dirty and raise no
    ' events.
    Dim r As CfgProfile = New CfgProfile

    Dim s As String
    s = x.GetAttribute("Name")
    If s IsNot Nothing Then
      r.Name = s
    End If

    s = x.GetAttribute("ServerAddress")
    If s IsNot Nothing Then
      r.ServerAddress = s
    End If

    s = x.GetAttribute("ServerPort")
    If s IsNot Nothing Then
      r.ServerPort = CInt(s)
    End If

    s = x.GetAttribute("IgnoreLocGLInfoFromServer")
    If s IsNot Nothing Then
      r.IgnoreLocGLInfoFromServer_InSeconds = XmlConvert.ToInt32(s)
    End If

    s = x.GetAttribute("BusNumber_GL")
    If s IsNot Nothing Then
      r.BusNumber_GL = XmlConvert.ToInt32(s)
    End If

    s = x.GetAttribute("UIForm")
    If s IsNot Nothing Then
      ' The stored integer is cast back to the enum as read, e.g. "0" gives Form_List.
      r.UIForm = CType(XmlConvert.ToInt32(s), UIForms)
    End If

    Return r
  End Function

  Public Sub SetDirty()
    ' Marks the engine dirty through the list, then reports the change at this profile's index so
    ' bound views refresh.
    If m_Profile_List IsNot Nothing Then
      m_Profile_List.SetDirty()
      m_Profile_List.OnItemChanged(Me)
    End If
  End Sub

End Class


Public Class CfgProfile_List
  Inherits Util_BindingList(Of CfgProfile)

  Private m_Engine As Engine

  Public ReadOnly Property Engine() As Engine
    Get
      Return m_Engine
    End Get
  End Property

  Public Sub New()
    ' do nothing
  End Sub

  Public Sub New(ByVal engine As Engine)
    m_Engine = engine
  End Sub

  Protected Overrides Sub OnAddingNew(ByVal e As System.ComponentModel.AddingNewEventArgs)
    e.NewObject = New CfgProfile()
    MyBase.OnAddingNew(e)
  End Sub

  Protected Overrides Sub RemoveItem(ByVal index As Integer)
    ' The item is fetched before removal because the index shifts afterwards; detaching it stops
    ' its later edits from reaching the engine.
    Dim Itm As CfgProfile = Me(index)
    MyBase.RemoveItem(index)
    Itm.m_Profile_List = Nothing
    SetDirty()
  End Sub

  Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As CfgProfile)
    ' The owner is set first so the possible rename below goes through SetDirty and finds the item
    ' with IndexOf.
    item.m_Profile_List = Me
    MyBase.InsertItem(index, item)


    ' For example, with "Profile" and "Profile3" present, a new "Profile" becomes "Profile2". The
    ' suffix is appended to the whole name, so a second "Profile3" becomes "Profile32".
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
        For Each itm As CfgProfile In Me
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
  ''' Clear is refused, which is why LoadConfiguration removes items one at a time.
  ''' </summary>
  Protected Overrides Sub ClearItems()
    Throw New System.NotSupportedException("ClearItems")
  End Sub

  Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As CfgProfile)
    Throw New System.NotSupportedException("SetItem")
  End Sub

  Public Sub SaveConfiguration(ByVal x As XmlWriter)
    ' Profiles are written in list order, each as its own Profile element.
    x.WriteStartElement("Profiles")

    Dim p As CfgProfile
    For Each p In Me
      p.SaveConfiguration(x)
    Next

    x.WriteEndElement()
  End Sub


  Public Sub LoadConfiguration(ByVal x As XmlReader)
    ' Items are removed one by one because ClearItems throws; each removal detaches the profile
    ' and marks the engine dirty. The list is emptied even when the reader turns out not to be on
    ' a Profiles element.
    Do While Me.Count > 0
      Me.RemoveAt(0)
    Loop

    If x.Name <> "Profiles" Then
      Throw New ApplicationException("x.Name isn't 'profiles'")
    End If

    ' A self-closing Profiles element leaves the list empty; otherwise ReadStartElement moves
    ' inside it.
    If Not x.IsEmptyElement Then
      x.ReadStartElement()
      ' The loop stops on the Profiles end tag without consuming it. Skip steps over each node,
      ' including a whole Profile element after it is read, since CfgProfile.LoadConfiguration
      ' does not advance the reader. Add goes through InsertItem, so a duplicated name in the file
      ' comes back with a suffix.
      Do While x.NodeType <> XmlNodeType.EndElement
        If x.NodeType = XmlNodeType.Element AndAlso x.Name = "Profile" Then
          Me.Add(CfgProfile.LoadConfiguration(x))
        End If
        x.Skip()
      Loop
    End If

  End Sub

  Public Sub SetDirty()
    ' Profiles in a list built without an engine mark nothing dirty.
    If m_Engine IsNot Nothing Then
      m_Engine.SetDirty()
    End If
  End Sub

  Friend Sub OnItemChanged(ByVal Item As CfgProfile)
    ' IndexOf gives -1 for a profile not in this list, and no event is raised then.
    Dim v As Integer = Me.IndexOf(Item)
    If v >= 0 Then
      Me.OnListChanged(New System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemChanged, v))
    End If
  End Sub

End Class

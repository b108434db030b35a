' Central object of the application: it owns the profile list, the loc list and the single
' connection to the server, and tracks whether the configuration needs saving. Connect builds an
' SRCPBus from the current profile and moves ConnectStatus through Connecting to Connected, or
' back to Disconnected on failure. Calls that talk to the server do nothing while no bus object
' exists. Every configuration change ends in SetDirty, which sets Dirty, and loading or saving the
' XML file clears it. The file's root Configuration element names the current profile and holds
' the Profiles element.
Option Strict On
Option Explicit On 
Option Infer Off

Imports System.Xml
Imports System.Net.Sockets
Imports System.IO
Imports System.Text
Imports System.ComponentModel


Public Class Engine
  Public Const CONFIGURATION_SUBDIR As String = "PeltaDex"
  Public Const CONFIGURATION_FILE As String = "PeltaDex.config"

  Private SRCPBus As SRCPBus

  Public Shared ActiveForm As Form

  Private Shared m_ActiveEngine As Engine
  ''' <summary>
  ''' Created on first access and reused afterwards; the constructor fills in two default profiles.
  ''' </summary>
  Public Shared ReadOnly Property ActiveEngine() As Engine
    Get
      If m_ActiveEngine Is Nothing Then
        m_ActiveEngine = New Engine()
      End If
      Return m_ActiveEngine
    End Get
  End Property

  Friend m_PowerOn As Boolean
  ''' <summary>
  ''' The setter only sends the request and leaves m_PowerOn unchanged. It sends nothing when the
  ''' value already matches or when not connected.
  ''' </summary>
  Public Property PowerOn() As Boolean
    Get
      Return m_PowerOn
    End Get
    Set(ByVal value As Boolean)
      If m_PowerOn <> value AndAlso SRCPBus IsNot Nothing Then
        SRCPBus.SendPowerOn(value)
      End If
    End Set
  End Property

  Public Event OnPowerOnChangedEvent(ByVal caller As Object, ByVal arg As System.EventArgs)
  ''' <summary>
  ''' Protected Friend, so code in this assembly can call it to raise OnPowerOnChangedEvent.
  ''' </summary>
  Protected Friend Overridable Sub OnPowerOnChanged(ByVal caller As Object, ByVal arg As System.EventArgs)
    RaiseEvent OnPowerOnChangedEvent(caller, arg)
  End Sub


  ' CONFIGURATION
  Private m_Profiles As New CfgProfile_List(Me)
  Private m_CurrentProfile As CfgProfile

  Public ReadOnly Property Profiles() As CfgProfile_List
    Get
      Return m_Profiles
    End Get
  End Property

  Public Property CurrentProfile() As CfgProfile
    Get
      Return m_CurrentProfile
    End Get
    Set(ByVal value As CfgProfile)
      ' References are compared, so assigning a different profile that has the same name still
      ' marks the configuration dirty.
      If m_CurrentProfile IsNot value Then
        m_CurrentProfile = value
        SetDirty()
      End If
    End Set
  End Property


  ' Locs
  Private m_Locs As New Loc_List(Me)
  Public ReadOnly Property Locs() As Loc_List
    Get
      Return m_Locs
    End Get
  End Property


  ' Connectstatus
  Public Enum ConnectStatuses
    Disconnected
    Connecting
    Connected
    Reconnecting
    Disconnecting
  End Enum
  Private m_ConnectStatus As ConnectStatuses

  ''' <summary>
  ''' Changed only by Connect and Disconnect, through the private setter.
  ''' </summary>
  Public Property ConnectStatus() As ConnectStatuses
    Get
      Return m_ConnectStatus
    End Get
    Private Set(ByVal value As ConnectStatuses)
      m_ConnectStatus = value
    End Set
  End Property

  ' Dirty
  Private m_Dirty As Boolean
  Public Property Dirty() As Boolean
    Get
      Return m_Dirty
    End Get
    Set(ByVal value As Boolean)
      m_Dirty = value
    End Set
  End Property

  ' ******************** METHODS ********************
  Public Sub New()
    ' The m_Profiles field initializer has already run here. Each Add runs InsertItem, which
    ' attaches the profile, renames it if needed and marks the engine dirty, so a new engine
    ' starts with Dirty set until a configuration is loaded or saved.
    Dim cfg As CfgProfile

    cfg = New CfgProfile
    cfg.Name = "VelvatorKolejka"
    cfg.ServerPort = 12346
    cfg.BusNumber_GL = 1
    Profiles.Add(cfg)
    CurrentProfile = cfg

    cfg = New CfgProfile
    cfg.Name = "DDW serwer"
    cfg.ServerPort = 12345
    cfg.BusNumber_GL = 3
    Profiles.Add(cfg)
  End Sub

  Public Sub Connect()
    If CurrentProfile Is Nothing Then
      Throw New ApplicationException("No current profile. First create profile and set it current!")
    End If

    ' A call while connecting, connected or disconnecting returns without doing anything; the
    ' profile check above still throws first.
    If ConnectStatus <> ConnectStatuses.Disconnected Then Exit Sub
    Try
      ConnectStatus = ConnectStatuses.Connecting
      SRCPBus = New SRCPBus(Me, CurrentProfile)
      SRCPBus.Connect()
      ConnectStatus = ConnectStatuses.Connected
    Catch ex As Exception
      ' On failure the partly built bus is disconnected and dropped, and the status ends at
      ' Disconnected even if that cleanup throws, in which case the cleanup exception propagates;
      ' otherwise Throw rethrows the original one.
      Try
        ConnectStatus = ConnectStatuses.Disconnecting
        If SRCPBus IsNot Nothing Then SRCPBus.Disconnect()
        SRCPBus = Nothing
      Finally
        ConnectStatus = ConnectStatuses.Disconnected
      End Try
      Throw
    End Try
  End Sub

  Public Sub Disconnect()
    ' Finally resets the status and drops the bus even when SRCPBus.Disconnect throws, so a later
    ' Connect can start again.
    If ConnectStatus = ConnectStatuses.Disconnected Then Exit Sub
    Try
      ConnectStatus = ConnectStatuses.Disconnecting
      SRCPBus.Disconnect()
    Finally
      ConnectStatus = ConnectStatuses.Disconnected
      SRCPBus = Nothing
    End Try
  End Sub

  Public Sub SendLocToServer(ByVal l As Loc)
    ' Does nothing while not connected.
    If SRCPBus IsNot Nothing Then
      SRCPBus.SendLocChanges(l)
    End If
  End Sub

  Public Sub LoadLocPicture(ByVal l As Loc, width As Integer, height As Integer)
    If SRCPBus IsNot Nothing Then
      SRCPBus.LoadLocPicture(l, width, height)
    End If
  End Sub

  ' ***************** Load&Save Configuration *****************
  Public Shared Function IsConfFilePresent() As Boolean
    Dim fn As String
    fn = GetConfigurationFileName()
    Return File.Exists(fn)
  End Function

  Public Sub LoadConfiguration()
    Dim rs As XmlReaderSettings = New XmlReaderSettings()

    Using r As XmlReader = XmlReader.Create(GetConfigurationFileName(), rs)
      ' MoveToContent skips the XML declaration and whitespace so the reader sits on the root
      ' element.
      r.MoveToContent()
      LoadConfiguration(r)
    End Using
  End Sub

  Public Sub LoadConfiguration(ByVal x As XmlReader)
    If x.Name <> "Configuration" Then
      Throw New ApplicationException("Root node isn't 'Configuration'")
    End If


    ' The attribute is read before ReadStartElement moves past the start tag and its attributes;
    ' MoveToContent then skips whitespace to reach the Profiles element.
    Dim currentprofilename As String = x.GetAttribute("CurrentProfile")
    x.ReadStartElement()
    x.MoveToContent()

    Me.Profiles.LoadConfiguration(x)

    Dim found As Boolean = False
    ' Matched by name; since duplicate names were renamed on insert, only the first profile with
    ' the stored name can match. If nothing matches, the first profile is used; with no profiles,
    ' CurrentProfile keeps its earlier value.
    For Each cp As CfgProfile In Me.Profiles
      If cp.Name = currentprofilename Then
        Me.CurrentProfile = cp
        found = True
        Exit For
      End If
    Next
    If Not found AndAlso Me.Profiles.Count > 0 Then
      Me.CurrentProfile = Me.Profiles(0)
    End If

    ' Loading adds profiles and sets CurrentProfile, and both mark the configuration dirty, so the
    ' flag is cleared only after all of it is done.
    Me.Dirty = False
  End Sub

  Public Sub SaveConfiguration()
    Dim ws As XmlWriterSettings = New XmlWriterSettings()
    ws.Indent = True
    ' CloseOutput makes disposing the writer close the file stream it opened.
    ws.CloseOutput = True
    ws.Encoding = System.Text.Encoding.Default
    Using w As XmlWriter = XmlWriter.Create(GetConfigurationFileName(), ws)
      w.WriteStartDocument()
      SaveConfiguration(w)
      w.WriteEndDocument()
      w.Close()
    End Using
  End Sub

  Public Sub SaveConfiguration(ByVal x As XmlWriter)
    x.WriteStartElement("Configuration")
    If CurrentProfile IsNot Nothing Then x.WriteAttributeString("CurrentProfile", CurrentProfile.Name)
    Me.Profiles.SaveConfiguration(x)
    x.WriteEndElement()
    ' Cleared here, so writing to any XmlWriter, not only the configuration file, counts as saved.
    Me.Dirty = False
  End Sub

  Public Shared Function GetConfigurationFileName() As String
    Dim ConfFileName As String
    ' Every call creates the PeltaDex folder under the user's documents folder, including the call
    ' from IsConfFilePresent.
    ConfFileName = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), CONFIGURATION_SUBDIR)
    System.IO.Directory.CreateDirectory(ConfFileName)
    ConfFileName = System.IO.Path.Combine(ConfFileName, CONFIGURATION_FILE)
    Return ConfFileName
  End Function

  Public Sub SetDirty()
    ' This is the end of the dirty chain from buses and profiles; nothing here raises an event.
    Me.Dirty = True
  End Sub

End Class

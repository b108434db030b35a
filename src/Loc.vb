' Holds one item's settings (address, name, picture, speed with its cap, direction, stop flag and
' thirteen function flags and types) and reports each real change to the Loc_List that owns it.
' Every setter except Image goes through SetDirty, which stamps LastUserChangeTime and has the
' list raise an ItemChanged notification. BeginChangesFromServer and EndChangesFromServer bracket
' a batch of server updates: inside it, notifications and the timestamp are held back, and a
' single notification follows at the end if anything changed. SendToServer and ImageLoad hand the
' object to the owning list's Engine and do nothing when it is detached.
Imports System.ComponentModel

Public Class Loc

    Private m_Address As Int32
    Public Property Address() As Int32
        Get
            Return m_Address
        End Get
        Set(ByVal Value As Int32)
            ' Like every setter here, assigning the current value does nothing; only a real change
            ' reaches SetDirty.
            If (m_Address <> Value) Then m_Address = Value : SetDirty()
        End Set
    End Property


    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal, so changing a Nothing name to
            ' "" is not a change.
            If (m_Name <> Value) Then m_Name = Value : SetDirty()
        End Set
    End Property

#Region "Obrazek"
    ''' <summary>
    ''' Unknown is the zero value, so a new object starts in this state until an image is set or the
    ''' status is assigned.
    ''' </summary>
    Public Enum ImageStatuses As Integer
        Unknown
        Present
        Absent
    End Enum

    Private m_ImageStatus As ImageStatuses
    Public Property ImageStatus() As ImageStatuses
        Get
            Return m_ImageStatus
        End Get
        Set(ByVal Value As ImageStatuses)
            If (m_ImageStatus <> Value) Then m_ImageStatus = Value : SetDirty()
        End Set
    End Property

    Private m_Image As Image
    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal Value As Image)
            ' This is a reference comparison: assigning the same Image object again does nothing,
            ' even if its pixels were altered.
            If Value IsNot m_Image Then
                m_Image = Value
                ' Clearing the picture marks it Absent, and any picture marks it Present.
                If Value Is Nothing Then
                    m_ImageStatus = ImageStatuses.Absent
                Else
                    m_ImageStatus = ImageStatuses.Present
                End If
                ' The list is told of every change. The picture comes from the server, so unlike
                ' SetDirty this leaves LastUserChangeTime, and the server's GL lines still count.
                m_WasChanges = True
                If (Not m_Loc_List Is Nothing) AndAlso Not m_BlockChangesInfo Then m_Loc_List.OnItemChanged(Me)
            End If
        End Set
    End Property
#End Region

#Region "Prędkość"
    Private m_Speed As Int32
    Public Property Speed() As Int32
        Get
            Return m_Speed
        End Get
        Set(ByVal Value As Int32)
            ' Only negatives are rejected here; Speed is brought down to SpeedMax when SpeedMax
            ' itself is lowered.
            If Value < 0 Then Throw New ArgumentException("value")
            If m_Speed <> Value Then m_Speed = Value : SetDirty()
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 28, and Speed starts at 0.
    ''' </summary>
    Private m_SpeedMax As Int32 = 28
    Public Property SpeedMax() As Int32
        Get
            Return m_SpeedMax
        End Get
        Set(ByVal Value As Int32)
            If Value < 1 Then Throw New ArgumentException("value")
            If m_SpeedMax <> Value Then
                ' Lowering the cap clamps the current speed, e.g. Speed 20 with SpeedMax set to 14
                ' leaves Speed 14; one SetDirty reports both changes.
                If m_Speed > Value Then m_Speed = Value
                m_SpeedMax = Value
                SetDirty()
            End If
        End Set
    End Property
#End Region

    Private m_DirectionForward As Boolean = True
    Public Property DirectionForward() As Boolean
        Get
            Return m_DirectionForward
        End Get
        Set(ByVal Value As Boolean)
            If m_DirectionForward <> Value Then m_DirectionForward = Value : SetDirty()
        End Set
    End Property

    Private m_LocStop As Boolean
    Public Property LocStop() As Boolean
        Get
            Return m_LocStop
        End Get
        Set(ByVal Value As Boolean)
            If m_LocStop <> Value Then m_LocStop = Value : SetDirty()
        End Set
    End Property

#Region "Funkcje"
    Public Const Funckje_MaxIlosc As Int32 = 12
    ''' <summary>
    ''' The arrays are declared with upper bound Funckje_MaxIlosc, so they hold indices 0 to 12,
    ''' which is FunCount slots.
    ''' </summary>
    Public Const FunCount As Int32 = Funckje_MaxIlosc + 1
    Public Enum FunctionTypes
        Off
        OnOff
        Momentary
    End Enum

    Private m_FunctionOn(Funckje_MaxIlosc) As Boolean
    ''' <summary>
    ''' As the default property, loc(3) reads function 3; any index outside 0 to 12 throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public Property FunctionIsOn(ByVal i As Int32) As Boolean
        Get
            Return m_FunctionOn(i)
        End Get
        Set(ByVal Value As Boolean)
            If m_FunctionOn(i) <> Value Then m_FunctionOn(i) = Value : SetDirty()
        End Set
    End Property

    Private m_FunctionType(Funckje_MaxIlosc) As FunctionTypes
    Public Property FunctionType(ByVal i As Int32) As FunctionTypes
        Get
            Return m_FunctionType(i)
        End Get
        Set(ByVal Value As FunctionTypes)
            If m_FunctionType(i) <> Value Then m_FunctionType(i) = Value : SetDirty()
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Friend so that Loc_List can set it on insert and clear it on remove; while it is Nothing,
    ''' notifications and server calls are skipped.
    ''' </summary>
    Friend m_Loc_List As Loc_List
    Public ReadOnly Property Loc_List() As Loc_List
        Get
            Return m_Loc_List
        End Get
    End Property


    Private m_LastUserChangeTime As DateTime
    ''' <summary>
    ''' Updated only by SetDirty, and only while the object is attached and outside a server batch.
    ''' </summary>
    Public ReadOnly Property LastUserChangeTime() As DateTime
        Get
            Return m_LastUserChangeTime
        End Get
    End Property


    ' Blokowanie aktualizacji przychodzącej info z serwera - stosowane podczas Load()
    Private m_BlockChangesInfo As Boolean
    Private m_WasChanges As Boolean
    ''' <summary>
    ''' Clearing m_WasChanges first means that only changes made inside this batch decide whether
    ''' EndChangesFromServer notifies.
    ''' </summary>
    Public Sub BeginChangesFromServer()
        m_WasChanges = False
        m_BlockChangesInfo = True
    End Sub
    Public Sub EndChangesFromServer()
        m_BlockChangesInfo = False
        ' One notification covers the whole batch; LastUserChangeTime is left unchanged because
        ' these changes came from the server.
        If (Not m_Loc_List Is Nothing) AndAlso m_WasChanges Then m_Loc_List.OnItemChanged(Me)
    End Sub

    ''' <summary>
    ''' Obiekt wysyła siebie na serwer
    ''' </summary>
    Public Sub SendToServer()
        ' Does nothing when the object is detached or the list was built without an Engine.
        If Not m_Loc_List Is Nothing AndAlso Not m_Loc_List.Engine Is Nothing Then
            m_Loc_List.Engine.SendLocToServer(Me)
        End If
    End Sub

    ''' <summary>
    ''' Wczytanie obrazka do właściwości Image
    ''' </summary>
    ''' <param name="width">Wymagana szerokość</param>
    ''' <param name="height">Wymagana wysokość</param>
    Public Sub ImageLoad(ByVal width As Int32, ByVal height As Int32)
        If Not m_Loc_List Is Nothing AndAlso Not m_Loc_List.Engine Is Nothing Then
            m_Loc_List.Engine.LoadLocPicture(Me, width, height)
        End If
    End Sub


    Public Sub SetDirty()
        ' The flag is set even while blocked or detached, so that a later EndChangesFromServer can
        ' still report the change.
        m_WasChanges = True
        If (Not m_Loc_List Is Nothing) AndAlso Not m_BlockChangesInfo Then
            ' Informacja dla wszystkich podpiętych kontrolek
            m_LastUserChangeTime = Now
            m_Loc_List.OnItemChanged(Me)
        End If
    End Sub

End Class

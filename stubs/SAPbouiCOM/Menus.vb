' Stand-in for the SAP Business One client UI API (SAPbouiCOM): the menu tree of the in-memory client.
' It starts with the client's own menus that add-ons use (see Application); the add-on's code (or a test) adds its menus. Menu unique IDs are unique in the whole tree.

Public Class Menus
    Private ReadOnly mApp As Application
    Private ReadOnly mList As New List(Of MenuItem)

    Friend Sub New(pApp As Application)
        mApp = pApp
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return mList.Count
        End Get
    End Property

    ''' <summary>A menu by its position in this list (number), or by its unique ID (string) anywhere below.</summary>
    Public Function Item(Index As Object) As MenuItem
        Dim m As MenuItem = If(TypeOf Index Is String, Find(CStr(Index)), If(CInt(Index) >= 0 AndAlso CInt(Index) < mList.Count, mList(CInt(Index)), Nothing))
        If m Is Nothing Then Throw New Exception("Menus.Item: no menu " & CStr(Index))
        Return m
    End Function

    ''' <summary>Whether a menu has this unique ID anywhere in the client.</summary>
    Public Function Exists(UniqueID As String) As Boolean
        Return mApp.Menus.Find(UniqueID) IsNot Nothing
    End Function

    Public Function Add(UniqueID As String, [String] As String, Type As BoMenuType, Position As Integer) As MenuItem
        Return AddEx(New MenuCreationParams With {.UniqueID = UniqueID, .String = [String], .Type = Type, .Position = Position})
    End Function

    ''' <summary>Adds a menu at Position (appended when Position is out of range).</summary>
    Public Function AddEx(CreationPackage As MenuCreationParams) As MenuItem
        If Exists(CreationPackage.UniqueID) Then Throw New Exception("Menus.AddEx: menu " & CreationPackage.UniqueID & " already exists")
        Dim m As New MenuItem(mApp, CreationPackage)
        Dim p As Integer = CreationPackage.Position
        If p >= 0 AndAlso p <= mList.Count Then mList.Insert(p, m) Else mList.Add(m)
        Return m
    End Function

    ''' <summary>Removes the menu with this unique ID wherever it is in the client.</summary>
    Public Sub RemoveEx(UniqueID As String)
        If Not mApp.Menus.Drop(UniqueID) Then Throw New Exception("Menus.RemoveEx: no menu " & UniqueID)
    End Sub

    Friend Function Find(UID As String) As MenuItem
        For Each m In mList
            If m.UID = UID Then Return m
            Dim s As MenuItem = If(m.SubMenus Is Nothing, Nothing, m.SubMenus.Find(UID))
            If s IsNot Nothing Then Return s
        Next
        Return Nothing
    End Function

    Private Function Drop(UID As String) As Boolean
        If mList.RemoveAll(Function(x) x.UID = UID) > 0 Then Return True
        Return mList.Exists(Function(m) m.SubMenus IsNot Nothing AndAlso m.SubMenus.Drop(UID))
    End Function
End Class

Public Class MenuItem
    Private ReadOnly mApp As Application

    Friend Sub New(pApp As Application, p As MenuCreationParams)
        mApp = pApp
        UID = p.UniqueID
        [String] = p.String
        Type = p.Type
        Enabled = True
        If p.Type = BoMenuType.mt_POPUP Then SubMenus = New Menus(pApp)
    End Sub

    Public ReadOnly Property UID As String
    Public ReadOnly Property Type As BoMenuType
    Public Property [String] As String
    Public Property Enabled As Boolean
    ''' <summary>The menus under a pop-up menu; Nothing for other menus.</summary>
    Public ReadOnly Property SubMenus As Menus

    Public Sub Activate()
        mApp.ActivateMenuItem(UID)
    End Sub
End Class

Public Class MenuCreationParams
    Public Property UniqueID As String = ""
    Public Property [String] As String = ""
    Public Property Type As BoMenuType = BoMenuType.mt_STRING
    Public Property Position As Integer = -1
    Public Property Image As String = ""
End Class

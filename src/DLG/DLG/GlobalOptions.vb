' Holds editor display options in shared fields and keeps them in a fixed subkey of the current
' user's registry. Until Init runs the fields hold type defaults, such as an empty GridSize; Init
' loads each stored value, or its default, through the property setters. Setting the grid,
' snapping or dotted-frame options stores the value, saves all four to the registry and raises
' StandardGlobalOptionChanged. WorkspaceDimensions lives only in memory and raises
' WorkspaceDimensionChanged.
Imports System.ComponentModel

Namespace DLG
Public Class GlobalOptions

#Region "Enums"
#End Region

#Region "Events"
    Public Shared Event StandardGlobalOptionChanged()
    Public Shared Event WorkspaceDimensionChanged()
#End Region

#Region "Data"
    ''' <summary>
    ''' True while Init loads values, so the setters it calls skip Save and do not write back what
    ''' was just read.
    ''' </summary>
    Private Shared Initializing As Boolean = False
    Private Shared _DrawDottedFrame As Boolean
    Private Shared _DrawGrid As Boolean
    Private Shared _SnapToGrid As Boolean
    Private Shared _GridSize As Size
    Private Shared _WorkspaceDimensions As Size
#End Region

#Region "Props"
    Public Shared Property DrawDottedFrame() As Boolean
        Get
            Return _DrawDottedFrame
        End Get
        Set(ByVal Value As Boolean)
            _DrawDottedFrame = Value
            Save()
            RaiseEvent StandardGlobalOptionChanged()
        End Set
    End Property
    Public Shared Property DrawGrid() As Boolean
        Get
            Return _DrawGrid
        End Get
        Set(ByVal Value As Boolean)
            _DrawGrid = Value
            Save()
            RaiseEvent StandardGlobalOptionChanged()
        End Set
    End Property
    Public Shared Property SnapToGrid() As Boolean
        Get
            Return _SnapToGrid
        End Get
        Set(ByVal Value As Boolean)
            _SnapToGrid = Value
            Save()
            RaiseEvent StandardGlobalOptionChanged()
        End Set
    End Property
    Public Shared Property GridSize() As Size
        Get
            Return _GridSize
        End Get
        Set(ByVal Value As Size)
            ' Both sides must be at least 2; ImageLib uses Height - 1 as the gap between grid
            ' dots, so the gap stays at least 1.
            If Value.Width < 2 Or Value.Height < 2 Then Throw New ArgumentException("Grid size must be greater than 1")
            _GridSize = Value
            Save()
            RaiseEvent StandardGlobalOptionChanged()
        End Set
    End Property
    Public Shared Property WorkspaceDimensions() As Size
        Get
            Return _WorkspaceDimensions
        End Get
        Set(ByVal Value As Size)
            ' Not persisted; it only raises its own event, separate from the other options.
            _WorkspaceDimensions = Value
            RaiseEvent WorkspaceDimensionChanged()
        End Set
    End Property
#End Region

#Region "Methods"

#Region "Save/Load"
    Private Shared Sub Save()
        If Initializing Then Return
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("TellaRo\GLEditor")
        ' The size is stored as the Size type converter's string and read back with the same
        ' converter in Init.
        key.SetValue("GridSize", TypeDescriptor.GetConverter(GetType(Size)).ConvertToString(GridSize))
        ' SnapToGrid is stored under the name UseGrid.
        key.SetValue("UseGrid", SnapToGrid)
        key.SetValue("DrawGrid", DrawGrid)
        key.SetValue("DrawDottedFrame", DrawDottedFrame)
        key.Close()
    End Sub

    Public Shared Sub Init()
        Initializing = True
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("TellaRo\GLEditor")
        ' The default is set first: if the stored string cannot be converted or fails the size
        ' check, the empty Catch leaves the grid at 8 by 8.
        GridSize = New Size(8, 8)
        Try
            GridSize = TypeDescriptor.GetConverter(GetType(Size)).ConvertFromString(key.GetValue("GridSize", "(8,8)"))
        Catch
        End Try
        ' Missing values fall back to snapping on, grid off and dotted frame on; each assignment
        ' still raises StandardGlobalOptionChanged.
        SnapToGrid = CType(key.GetValue("UseGrid", True), Boolean)
        DrawGrid = CType(key.GetValue("DrawGrid", False), Boolean)
        DrawDottedFrame = CType(key.GetValue("DrawDottedFrame", True), Boolean)
        key.Close()
        Initializing = False
    End Sub
#End Region
#End Region

End Class
End Namespace

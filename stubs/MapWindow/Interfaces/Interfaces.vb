' Stands in for MapWindow.Interfaces, the plug-in interfaces of the GIS host (MapWindow 4):
' IMapWin with its Layers, View, Menus and Project, Layer, eLayerType and IPlugin.
' Only what the LSPC plug-in (part 007), GisUtil (stubs/atc) and the host stand-in call.
Imports System.IO

Namespace MapWindow.Interfaces

    ''' <summary>Layer kinds, numbered as in the host.</summary>
    Public Enum eLayerType
        Invalid = -1
        Image = 0
        PointShapefile = 1
        LineShapefile = 2
        PolygonShapefile = 3
        Grid = 4
    End Enum

    ''' <summary>The host application object handed to a plug-in.</summary>
    Public Interface IMapWin
        ReadOnly Property Layers As Layers
        ReadOnly Property View As View
        ReadOnly Property Menus As Menus
        ReadOnly Property Project As Project
    End Interface

    ''' <summary>
    ''' A plug-in: any public class in an assembly under the host's Plugins folder that implements this.
    ''' The host creates it with its parameterless constructor, calls Initialize once after loading,
    ''' ItemClicked for every click on a menu item (any plug-in's; a plug-in sets handled = True when
    ''' the item is its own), and Terminate when the host closes.
    ''' </summary>
    Public Interface IPlugin
        ReadOnly Property Name As String
        Sub Initialize(ByVal mapWin As IMapWin, ByVal parentHandle As Integer)
        Sub Terminate()
        Sub ItemClicked(ByVal itemName As String, ByRef handled As Boolean)
    End Interface

    ''' <summary>The host's project: its file and the map projection (the first layer's .prj text).</summary>
    Public Class Project
        Private mFileName As String = ""
        Private mProjection As String = ""
        ''' <summary>Path of the project file (it need not exist).</summary>
        Public Property FileName As String
            Get
                Return mFileName
            End Get
            Set(value As String)
                mFileName = value
            End Set
        End Property
        ''' <summary>The map projection as the WKT text of a .prj file ("" when unknown).</summary>
        Public Property ProjectionWKT As String
            Get
                Return mProjection
            End Get
            Set(value As String)
                mProjection = value
            End Set
        End Property
    End Class

    ''' <summary>The host's menu bar. A plug-in adds items; clicks come back through IPlugin.ItemClicked.</summary>
    Public Class Menus
        Private ReadOnly mStrip As MenuStrip
        Private ReadOnly mItems As New Dictionary(Of String, ToolStripMenuItem)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Raised with the item's name when a menu item added through AddMenu is clicked.</summary>
        Public Event ItemClicked(ByVal itemName As String)

        Public Sub New(ByVal strip As MenuStrip)
            mStrip = strip
        End Sub

        ''' <summary>
        ''' Adds a menu item named itemName with caption text under the item parentName
        ''' ("" or Nothing = the menu bar itself) and returns it. An existing name returns the existing item.
        ''' </summary>
        Public Function AddMenu(ByVal itemName As String, ByVal parentName As String, ByVal text As String) As ToolStripMenuItem
            If mItems.ContainsKey(itemName) Then Return mItems(itemName)
            Dim item As New ToolStripMenuItem(text) With {.Name = itemName}
            AddHandler item.Click, Sub(s, e)
                                       Dim it As ToolStripMenuItem = DirectCast(s, ToolStripMenuItem)
                                       If it.DropDownItems.Count = 0 Then RaiseEvent ItemClicked(it.Name)
                                   End Sub
            If String.IsNullOrEmpty(parentName) OrElse Not mItems.ContainsKey(parentName) Then
                mStrip.Items.Add(item)
            Else
                mItems(parentName).DropDownItems.Add(item)
            End If
            mItems(itemName) = item
            Return item
        End Function

        ''' <summary>Removes the item (and the items under it); False if there is none of that name.</summary>
        Public Function Remove(ByVal itemName As String) As Boolean
            Dim item As ToolStripMenuItem = Nothing
            If Not mItems.TryGetValue(itemName, item) Then Return False
            For Each child As ToolStripItem In item.DropDownItems.Cast(Of ToolStripItem).ToList()
                If TypeOf child Is ToolStripMenuItem Then Remove(child.Name)
            Next
            If item.OwnerItem IsNot Nothing Then
                DirectCast(item.OwnerItem, ToolStripMenuItem).DropDownItems.Remove(item)
            Else
                mStrip.Items.Remove(item)
            End If
            mItems.Remove(itemName)
            Return True
        End Function
    End Class

    ''' <summary>The map view.</summary>
    Public Class View
        Private mCursor As MapWinGIS.tkCursor = MapWinGIS.tkCursor.crsrMapDefault
        Public Property MapCursor As MapWinGIS.tkCursor
            Get
                Return mCursor
            End Get
            Set(value As MapWinGIS.tkCursor)
                mCursor = value
            End Set
        End Property
    End Class

    ''' <summary>One map layer: a shapefile (its data in GetObject, a MapWinGIS.Shapefile) or a grid file.</summary>
    Public Class Layer
        Private mName As String
        Private mFileName As String
        Private mType As eLayerType
        Private mObject As Object
        Private mColor As Color = Color.LightGreen
        Private mOutline As Color = Color.Black
        Private mSize As Single = 1

        Public Sub New(ByVal fileName As String, ByVal name As String, ByVal type As eLayerType, ByVal data As Object)
            mFileName = fileName
            mName = name
            mType = type
            mObject = data
        End Sub

        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                mName = value
            End Set
        End Property
        Public ReadOnly Property FileName As String
            Get
                Return mFileName
            End Get
        End Property
        Public ReadOnly Property LayerType As eLayerType
            Get
                Return mType
            End Get
        End Property
        ''' <summary>The layer's data: a MapWinGIS.Shapefile for shapefile layers, Nothing for grids.</summary>
        Public Function GetObject() As Object
            Return mObject
        End Function
        Public Property Color As Color
            Get
                Return mColor
            End Get
            Set(value As Color)
                mColor = value
            End Set
        End Property
        Public Property OutlineColor As Color
            Get
                Return mOutline
            End Get
            Set(value As Color)
                mOutline = value
            End Set
        End Property
        Public Property LineOrPointSize As Single
            Get
                Return mSize
            End Get
            Set(value As Single)
                mSize = value
            End Set
        End Property
    End Class

    ''' <summary>The map's layers, in the order they were added (index 0 first).</summary>
    Public Class Layers
        Implements IEnumerable(Of Layer)

        Private ReadOnly mList As New List(Of Layer)
        Private mCurrent As Integer = -1

        ''' <summary>Raised after a layer is added or removed.</summary>
        Public Event LayersChanged()

        Public ReadOnly Property NumLayers As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Layer
            Get
                If index < 0 OrElse index >= mList.Count Then Return Nothing
                Return mList(index)
            End Get
        End Property

        ''' <summary>Index of the selected layer (-1 if none).</summary>
        Public Property CurrentLayer As Integer
            Get
                Return mCurrent
            End Get
            Set(value As Integer)
                mCurrent = value
            End Set
        End Property

        ''' <summary>
        ''' Opens a shapefile (.shp) or a GeoTIFF grid (.tif, .tiff) as a new layer named layerName
        ''' (the file name without extension when empty). Returns the layer, or Nothing when the file
        ''' can't be opened.
        ''' </summary>
        Public Function Add(ByVal fileName As String, Optional ByVal layerName As String = "") As Layer
            If String.IsNullOrEmpty(fileName) Then Return Nothing
            fileName = MapWinGIS.NativePath(fileName)
            If Not File.Exists(fileName) Then Return Nothing
            If String.IsNullOrEmpty(layerName) Then layerName = Path.GetFileNameWithoutExtension(fileName)
            Dim lyr As Layer
            Select Case Path.GetExtension(fileName).ToLowerInvariant()
                Case ".shp"
                    Dim sf As New MapWinGIS.Shapefile
                    If Not sf.Open(fileName) Then Return Nothing
                    Dim t As eLayerType
                    Select Case sf.ShapefileType
                        Case MapWinGIS.ShpfileType.SHP_POINT, MapWinGIS.ShpfileType.SHP_MULTIPOINT
                            t = eLayerType.PointShapefile
                        Case MapWinGIS.ShpfileType.SHP_POLYLINE
                            t = eLayerType.LineShapefile
                        Case MapWinGIS.ShpfileType.SHP_POLYGON
                            t = eLayerType.PolygonShapefile
                        Case Else
                            t = eLayerType.Invalid
                    End Select
                    lyr = New Layer(fileName, layerName, t, sf)
                Case ".tif", ".tiff"
                    lyr = New Layer(fileName, layerName, eLayerType.Grid, Nothing)
                Case Else
                    Return Nothing
            End Select
            mList.Add(lyr)
            mCurrent = mList.Count - 1
            RaiseEvent LayersChanged()
            Return lyr
        End Function

        Public Function Remove(ByVal index As Integer) As Boolean
            If index < 0 OrElse index >= mList.Count Then Return False
            mList.RemoveAt(index)
            If mCurrent >= mList.Count Then mCurrent = mList.Count - 1
            RaiseEvent LayersChanged()
            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Layer) Implements IEnumerable(Of Layer).GetEnumerator
            Return mList.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

End Namespace

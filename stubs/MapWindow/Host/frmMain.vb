' Stands in for the GIS host program (MapWindow 4) that the LSPC plug-in runs in: a main window with a
' menu, the list of map layers and a status line. Command line: files to open as layers (.shp
' shapefiles, .tif/.tiff GeoTIFF grids) and optionally the project file (.mwprj; by default
' <folder of the first layer>/<that folder's name>.mwprj). The map projection is the first layer's .prj.
' Every assembly under <exe folder>/Plugins/ (any depth) that has a public class implementing
' MapWindow.Interfaces.IPlugin is loaded: the plug-in gets the IMapWin, adds menu items and gets their
' clicks back. Logger's status and progress go to the status line.
Imports System.IO
Imports System.Reflection
Imports MapWindow.Interfaces
Imports MapWinUtility

Public Class frmMain
    Inherits Form

    Private ReadOnly mMenu As New MenuStrip
    ''' <summary>
    ''' The layers appear as rows of this list (name, kind, file) and are never drawn. The real
    ''' MapWindow 4 host draws them on a map control.
    ''' </summary>
    Private ReadOnly mList As New ListView
    Private ReadOnly mStatusStrip As New StatusStrip
    Private ReadOnly mStatus As New ToolStripStatusLabel
    Private ReadOnly mProgress As New ToolStripProgressBar
    Private mMapWin As clsMapWin
    Private ReadOnly mPlugins As New List(Of IPlugin)

    Public Sub New()
        Text = "MapWindow"
        Width = 800
        Height = 500
        StartPosition = FormStartPosition.CenterScreen

        mList.Dock = DockStyle.Fill
        mList.View = System.Windows.Forms.View.Details
        mList.FullRowSelect = True
        mList.HideSelection = False
        mList.MultiSelect = False
        mList.Columns.Add("Layer", 200)
        mList.Columns.Add("Type", 120)
        mList.Columns.Add("File", 440)
        AddHandler mList.SelectedIndexChanged, AddressOf List_SelectedIndexChanged

        mStatus.Spring = True
        mStatus.TextAlign = ContentAlignment.MiddleLeft
        mProgress.Visible = False
        mStatusStrip.Items.Add(mStatus)
        mStatusStrip.Items.Add(mProgress)

        Controls.Add(mList)
        Controls.Add(mStatusStrip)
        Controls.Add(mMenu)
        MainMenuStrip = mMenu

        mMapWin = New clsMapWin(mMenu)
        AddHandler mMapWin.Layers.LayersChanged, AddressOf RefreshLayers
        AddHandler mMapWin.Menus.ItemClicked, AddressOf Menu_ItemClicked

        mMapWin.Menus.AddMenu("mnuFile", "", "&File")
        mMapWin.Menus.AddMenu("mnuAddLayer", "mnuFile", "&Add Layer...")
        mMapWin.Menus.AddMenu("mnuRemoveLayer", "mnuFile", "&Remove Layer")
        mMapWin.Menus.AddMenu("mnuExit", "mnuFile", "E&xit")

        Logger.ProgressStatus = New clsStatusLine(mStatus, mProgress, mStatusStrip)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        Dim args() As String = Environment.GetCommandLineArgs()
        Dim projectFile As String = ""
        Dim failed As New List(Of String)
        For i As Integer = 1 To args.Length - 1
            Dim arg As String = args(i)
            If arg.EndsWith(".mwprj", StringComparison.OrdinalIgnoreCase) Then
                projectFile = Path.GetFullPath(arg)
            ElseIf mMapWin.Layers.Add(arg) Is Nothing Then
                failed.Add(arg)
            End If
        Next
        Dim first As Layer = mMapWin.Layers(0)
        If projectFile = "" Then
            Dim dir As String = If(first IsNot Nothing, Path.GetDirectoryName(first.FileName), Environment.CurrentDirectory)
            Dim name As String = Path.GetFileName(dir.TrimEnd(Path.DirectorySeparatorChar))
            projectFile = Path.Combine(dir, If(name = "", "untitled", name) & ".mwprj")
        End If
        mMapWin.Project.FileName = projectFile
        If first IsNot Nothing Then
            Dim prj As String = Path.ChangeExtension(first.FileName, ".prj")
            If File.Exists(prj) Then mMapWin.Project.ProjectionWKT = File.ReadAllText(prj).Trim()
        End If
        Text = "MapWindow - " & Path.GetFileName(projectFile)

        LoadPlugins()
        If failed.Count > 0 Then
            Logger.Status("Could not open: " & String.Join(", ", failed))
        Else
            Logger.Status(mMapWin.Layers.NumLayers & " layer(s), " & mPlugins.Count & " plug-in(s) loaded")
        End If
    End Sub

    Private Sub LoadPlugins()
        Dim pluginDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plugins")
        If Not Directory.Exists(pluginDir) Then Return
        For Each dll As String In Directory.GetFiles(pluginDir, "*.dll", SearchOption.AllDirectories)
            Try
                Dim an As AssemblyName = AssemblyName.GetAssemblyName(dll)
                Dim asm As Assembly = Assembly.LoadFrom(dll)
                If Not asm.GetReferencedAssemblies().Any(Function(r) r.Name = GetType(IPlugin).Assembly.GetName().Name) Then Continue For
                Dim types() As Type
                Try
                    types = asm.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                For Each t As Type In types
                    If t.IsClass AndAlso Not t.IsAbstract AndAlso t.IsPublic AndAlso GetType(IPlugin).IsAssignableFrom(t) Then
                        Dim plugin As IPlugin = DirectCast(Activator.CreateInstance(t), IPlugin)
                        plugin.Initialize(mMapWin, Handle.ToInt32())
                        mPlugins.Add(plugin)
                    End If
                Next
            Catch ex As BadImageFormatException
                ' not a .NET assembly (a native library beside a plug-in)
            Catch ex As Exception
                MessageBox.Show("Could not load plug-in " & dll & ":" & vbCrLf & ex.ToString(), "MapWindow", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Next
    End Sub

    ' A plug-in's dependencies: look in the exe folder and in every Plugins folder.
    Private Function ResolveAssembly(sender As Object, e As ResolveEventArgs) As Assembly
        Dim name As String = New AssemblyName(e.Name).Name
        For Each loaded In AppDomain.CurrentDomain.GetAssemblies()
            If loaded.GetName().Name = name Then Return loaded
        Next
        Dim baseDir As String = AppDomain.CurrentDomain.BaseDirectory
        Dim dirs As New List(Of String) From {baseDir}
        Dim pluginDir As String = Path.Combine(baseDir, "Plugins")
        If Directory.Exists(pluginDir) Then
            dirs.Add(pluginDir)
            dirs.AddRange(Directory.GetDirectories(pluginDir, "*", SearchOption.AllDirectories))
        End If
        For Each d In dirs
            For Each ext In {".dll", ".exe"}
                Dim f As String = Path.Combine(d, name & ext)
                If File.Exists(f) Then Return Assembly.LoadFrom(f)
            Next
        Next
        Return Nothing
    End Function

    Private Sub RefreshLayers()
        mList.BeginUpdate()
        mList.Items.Clear()
        For i As Integer = 0 To mMapWin.Layers.NumLayers - 1
            Dim lyr As Layer = mMapWin.Layers(i)
            Dim item As New ListViewItem(New String() {lyr.Name, lyr.LayerType.ToString(), lyr.FileName})
            mList.Items.Add(item)
        Next
        Dim cur As Integer = mMapWin.Layers.CurrentLayer
        If cur >= 0 AndAlso cur < mList.Items.Count Then mList.Items(cur).Selected = True
        mList.EndUpdate()
        If mMapWin.Project.ProjectionWKT = "" AndAlso mMapWin.Layers.NumLayers > 0 Then
            Dim prj As String = Path.ChangeExtension(mMapWin.Layers(0).FileName, ".prj")
            If File.Exists(prj) Then mMapWin.Project.ProjectionWKT = File.ReadAllText(prj).Trim()
        End If
    End Sub

    Private Sub List_SelectedIndexChanged(sender As Object, e As EventArgs)
        If mList.SelectedIndices.Count > 0 Then mMapWin.Layers.CurrentLayer = mList.SelectedIndices(0)
    End Sub

    Private Sub Menu_ItemClicked(itemName As String)
        Select Case itemName
            Case "mnuAddLayer"
                Using dlg As New OpenFileDialog
                    dlg.Title = "Add Layer"
                    ' Only shapefiles and GeoTIFF grids can be added. Any other file fails in
                    ' Layers.Add and only leaves a status message. The real MapWindow 4 host also
                    ' opens other grid and image formats as layers.
                    dlg.Filter = "Layers (*.shp;*.tif;*.tiff)|*.shp;*.tif;*.tiff|All files (*.*)|*.*"
                    If dlg.ShowDialog(Me) = DialogResult.OK Then
                        If mMapWin.Layers.Add(dlg.FileName) Is Nothing Then Logger.Status("Could not open " & dlg.FileName)
                    End If
                End Using
            Case "mnuRemoveLayer"
                If mMapWin.Layers.CurrentLayer >= 0 Then mMapWin.Layers.Remove(mMapWin.Layers.CurrentLayer)
            Case "mnuExit"
                Close()
            Case Else
                For Each plugin In mPlugins
                    Dim handled As Boolean = False
                    plugin.ItemClicked(itemName, handled)
                    If handled Then Exit For
                Next
        End Select
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        For Each plugin In mPlugins
            Try
                plugin.Terminate()
            Catch ex As Exception
            End Try
        Next
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>The host object handed to plug-ins.</summary>
    Private Class clsMapWin
        Implements IMapWin
        Private ReadOnly mLayers As New Layers
        Private ReadOnly mView As New MapWindow.Interfaces.View
        Private ReadOnly mMenus As Menus
        Private ReadOnly mProject As New Project

        Public Sub New(menu As MenuStrip)
            mMenus = New Menus(menu)
        End Sub
        Public ReadOnly Property Layers As Layers Implements IMapWin.Layers
            Get
                Return mLayers
            End Get
        End Property
        Public ReadOnly Property View As MapWindow.Interfaces.View Implements IMapWin.View
            Get
                Return mView
            End Get
        End Property
        Public ReadOnly Property Menus As Menus Implements IMapWin.Menus
            Get
                Return mMenus
            End Get
        End Property
        Public ReadOnly Property Project As Project Implements IMapWin.Project
            Get
                Return mProject
            End Get
        End Property
    End Class

    ''' <summary>Logger's status and progress shown in the status line.</summary>
    Private Class clsStatusLine
        Implements IProgressStatus
        Private ReadOnly mLabel As ToolStripStatusLabel
        Private ReadOnly mBar As ToolStripProgressBar
        Private ReadOnly mStrip As StatusStrip

        Public Sub New(label As ToolStripStatusLabel, bar As ToolStripProgressBar, strip As StatusStrip)
            mLabel = label
            mBar = bar
            mStrip = strip
        End Sub

        Public Sub Status(aStatusMessage As String) Implements IProgressStatus.Status
            mLabel.Text = If(aStatusMessage, "")
            mStrip.Refresh()
        End Sub

        Public Sub Progress(aCurrentLabel As String, aCurrent As Integer, aLast As Integer) Implements IProgressStatus.Progress
            If aLast <= 0 OrElse aCurrent >= aLast Then
                mBar.Visible = False
            Else
                mBar.Visible = True
                mBar.Maximum = aLast
                mBar.Value = Math.Max(0, Math.Min(aCurrent, aLast))
            End If
            If Not String.IsNullOrEmpty(aCurrentLabel) Then mLabel.Text = aCurrentLabel
            mStrip.Refresh()
        End Sub
    End Class
End Class

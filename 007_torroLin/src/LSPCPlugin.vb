Imports System.IO
Imports MapWindow.Interfaces

''' <summary>
''' The LSPC plug-in of the GIS host: adds the LSPC menu and opens the project form, the hydrology
''' and water-quality calibration forms and the run comparison form.
''' </summary>
Public Class LSPCPlugin
    Implements IPlugin

    Private pMapWin As IMapWin
    Private pHydroForm As frmCalib

    Public ReadOnly Property Name() As String Implements IPlugin.Name
        Get
            Return "LSPC"
        End Get
    End Property

    Public Sub Initialize(ByVal mapWin As IMapWin, ByVal parentHandle As Integer) Implements IPlugin.Initialize
        pMapWin = mapWin
        atcMwGisUtility.GisUtil.MappingObject = mapWin   ' the forms' file dialogs start beside the GIS project
        pMapWin.Menus.AddMenu("mnuLSPC", "", "&LSPC")
        pMapWin.Menus.AddMenu("mnuLSPCBasins", "mnuLSPC", "&Project Setup...")
        pMapWin.Menus.AddMenu("mnuLSPCCalib", "mnuLSPC", "&Hydrology Calibration...")
        pMapWin.Menus.AddMenu("mnuLSPCCalibWQ", "mnuLSPC", "&Water Quality Calibration...")
        pMapWin.Menus.AddMenu("mnuLSPCCompare", "mnuLSPC", "&Compare Model Runs...")
    End Sub

    Public Sub Terminate() Implements IPlugin.Terminate
        pMapWin.Menus.Remove("mnuLSPC")
    End Sub

    Public Sub ItemClicked(ByVal itemName As String, ByRef handled As Boolean) Implements IPlugin.ItemClicked
        Select Case itemName
            Case "mnuLSPCBasins"
                handled = True
                ' One project form at a time; it clears WCSForm when it closes.
                If WCSForm IsNot Nothing AndAlso Not WCSForm.IsDisposed Then
                    WCSForm.Activate()
                    Exit Sub
                End If
                Dim projectFile As String = PickProjectFile()
                If String.IsNullOrEmpty(projectFile) Then Exit Sub
                WCSForm = New frmLSPCBasins(pMapWin, projectFile, Not File.Exists(projectFile))
                WCSForm.Show()
            Case "mnuLSPCCalib"
                handled = True
                pHydroForm = New frmCalib(pMapWin)
                pHydroForm.Show()
            Case "mnuLSPCCalibWQ"
                handled = True
                Dim frmWQ As New frmCalibWQ(pMapWin, pHydroForm)
                frmWQ.Show()
            Case "mnuLSPCCompare"
                handled = True
                Dim frmCompare As New frmModelCompare()
                frmCompare.Show()
        End Select
    End Sub

    ''' <summary>
    ''' The user picks an existing project file or names a new one; "" when cancelled.
    ''' </summary>
    Private Function PickProjectFile() As String
        Using dlg As New SaveFileDialog()
            dlg.Title = "Open or create an LSPC project"
            dlg.Filter = "LSPC project (*.lpj)|*.lpj|All files (*.*)|*.*"
            dlg.DefaultExt = "lpj"
            dlg.OverwritePrompt = False
            dlg.CheckFileExists = False
            If Not String.IsNullOrEmpty(pMapWin.Project.FileName) Then dlg.InitialDirectory = Path.GetDirectoryName(pMapWin.Project.FileName)
            If dlg.ShowDialog() = DialogResult.OK Then Return dlg.FileName
        End Using
        Return String.Empty
    End Function
End Class

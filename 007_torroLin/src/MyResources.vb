Imports System.IO

Namespace My.Resources

    ''' <summary>
    ''' The plug-in's resources: the default data files written into Plugins\LSPC when they are
    ''' missing, and the button image. They are embedded from the Resources folder.
    ''' </summary>
    <HideModuleName()>
    Friend Module Resources

        Private Function GetStream(ByVal aName As String) As Stream
            Return GetType(Resources).Assembly.GetManifestResourceStream("torroLin.Resources." & aName)
        End Function

        Private Function GetText(ByVal aName As String) As String
            Using sr As New StreamReader(GetStream(aName))
                Return sr.ReadToEnd()
            End Using
        End Function

        ''' <summary>Land use codes and descriptions of NLCD, FLUCCS, GLUT and USER (Landuses.txt).</summary>
        Friend ReadOnly Property Landuses() As String
            Get
                Return GetText("Landuses.txt")
            End Get
        End Property

        ''' <summary>Soil codes, names and hydrologic groups (SoilNames.txt).</summary>
        Friend ReadOnly Property SoilNames() As String
            Get
                Return GetText("SoilNames.txt")
            End Get
        End Property

        ''' <summary>Land use codes mapped to model land uses (LanduseMap.txt).</summary>
        Friend ReadOnly Property LanduseMap() As String
            Get
                Return GetText("LanduseMap.txt")
            End Get
        End Property

        ''' <summary>Hydrologic index codes and descriptions (iha.txt).</summary>
        Friend ReadOnly Property iha() As String
            Get
                Return GetText("iha.txt")
            End Get
        End Property

        ''' <summary>Open-folder button image.</summary>
        Friend ReadOnly Property openfolderhs() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetStream("openfolderhs.png"))
            End Get
        End Property

    End Module

End Namespace

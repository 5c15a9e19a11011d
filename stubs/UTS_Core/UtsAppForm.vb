' Stand-in for the host application's UTS_Core framework (not the real one):
' the members that AUTSProductEntry calls, set by the host that creates them.
Namespace UTSModule
    Public Class UtsAppForm
        Public Property Account As New AccountInfo
        ''' <summary>The station that this application runs.</summary>
        Public Property ProcessStation As Station.ProcessStation
    End Class

    Public Class AccountInfo
        Public Property UserId As String
        Public Property UserName As String
    End Class
End Namespace

Namespace UTSModule.Station
    Public Class ProcessStation
        Public Property Name As String
        Public Property Description As String
        ''' <summary>The station's order in its project, 1 for the first station.</summary>
        Public Property SnListOrder As Integer
        Public Property ParentProject As Project.ProjectInfo
    End Class
End Namespace

Namespace UTSModule.Project
    Public Class ProjectInfo
        Public Enum InitializeModeEnum
            Mode_All
        End Enum

        ' The projects that the host has set up, by name; the real framework reads them from its database.
        Private Shared ReadOnly SetUpProjects As New Dictionary(Of String, ProjectInfo)

        Public Property Index As Integer
        Public Property Name As String
        Public Property Station As New List(Of Station.ProcessStation)

        ''' <summary>Sets up a project under its name, as the host does.</summary>
        Public Sub New(ByVal index As Integer, ByVal name As String)
            Me.Index = index
            Me.Name = name
            SyncLock SetUpProjects
                SetUpProjects(name) = Me
            End SyncLock
        End Sub

        ''' <summary>Loads the project set up under that name; one never set up has no stations.</summary>
        Public Sub New(ByVal userId As String, ByVal userName As String, ByVal projectName As String, ByVal mode As InitializeModeEnum)
            Dim setUp As ProjectInfo = Nothing
            SyncLock SetUpProjects
                SetUpProjects.TryGetValue(projectName, setUp)
            End SyncLock
            Name = projectName
            If setUp Is Nothing Then Return
            Index = setUp.Index
            Station = setUp.Station
        End Sub
    End Class
End Namespace

Imports System.IO

Namespace RAP
''' <summary>
''' Program state shared by the script program and the plot library. The settings file beside the
''' program holds KEY=VALUE lines: TITLE_BLOCK and TEMPLATE_PATH, and the last_selected_* choices,
''' which are written back as soon as they are set so the next start shows them again.
''' </summary>
Public Module PublicModule
    Public g_ADTApplication As IntelliCAD.Application
    Public g_ADTApplication2 As IntelliCAD.Application
    Public g_ActiveModelDocument As IntelliCAD.Document
    Public g_IniKeys As New DataMap
    Public ExcelData As DataSet
    Public PaperSizeDT As DataTable
    Public g_CurrentProjectPath As String
    Public g_Current_ctb As New List(Of String)
    Public g_ModelPath, g_CoordPath, g_KeyPlanPath, g_ModulntPath As String
    Public g_ExcelFileName, g_TEMPLATE_PATH_Var, g_ScriptPath As String
    Public g_ScriptFilePath As String = ""
    Public g_DatumRevDate, g_plotConfigFile, g_PlotPath, g_PlotDestPath As String
    Public g_plottingDialogClosed, g_plottingValidationFailed, g_StopPlotting As Boolean

    Private ReadOnly SettingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XREF_Automation.ini")

    ''' <summary>
    ''' Logs and Plot.fas are kept in the program's folder.
    ''' </summary>
    Public Sub LoadVariables()
        g_CurrentProjectPath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        g_Current_ctb = New List(Of String)
        For Each line As String In File.ReadAllLines(SettingsFile)
            If line.Contains("=") Then g_IniKeys(line.Split("="c)(0)) = line.Substring(line.IndexOf("=") + 1)
        Next
    End Sub

    Private Sub Remember(ByVal key As String, ByVal value As String)
        g_IniKeys(key) = value
        Dim lines = File.ReadAllLines(SettingsFile).Where(Function(l) Not l.StartsWith(key & "=")).ToList()
        lines.Add(key & "=" & value)
        File.WriteAllLines(SettingsFile, lines)
    End Sub

    Public Property last_selected_pc3 As String
        Get
            Return g_IniKeys("last_selected_pc3")
        End Get
        Set(ByVal value As String)
            Remember("last_selected_pc3", value)
        End Set
    End Property

    Public Property last_selected_template As String
        Get
            Return g_IniKeys("last_selected_template")
        End Get
        Set(ByVal value As String)
            Remember("last_selected_template", value)
        End Set
    End Property

    Public Property last_selected_xlsx As String
        Get
            Return g_IniKeys("last_selected_xlsx")
        End Get
        Set(ByVal value As String)
            Remember("last_selected_xlsx", value)
        End Set
    End Property

    Public Property last_selected_model As String
        Get
            Return g_IniKeys("last_selected_model")
        End Get
        Set(ByVal value As String)
            Remember("last_selected_model", value)
        End Set
    End Property
End Module
End Namespace

' Collects the inputs for an XREF automation run: an Excel workbook, a model folder, a template
' drawing folder, several drawing files and a plotter configuration. Each browse handler copies
' the chosen path into its text box and into shared globals, and the last_selected_* values let
' the load handler and later dialogs start from earlier choices. Loading the form gets the AutoCAD
' application and fills the .pc3 list from its printer configuration search path. Picking a
' workbook reads its sheet names with the Open XML SDK into two sheet lists. The plot and
' run-script buttons hide this form and open other forms.
Imports System.IO
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports XREF_AutomationScript.RAP

Namespace XREF_AutomationScript
Public Class frmMain

    ''' <summary>
    ''' The chosen .pc3 name is saved before any check runs, so it is kept even when validation
    ''' stops here. The checks run in order, and only the first failing one shows its message.
    ''' </summary>
    Private Sub OnProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnProcess.Click
        last_selected_pc3 = cmbPC3.Text

        If XlPath.Text = "" Then
            MsgBox("Please provide Excel File Path")
            Exit Sub

        ElseIf ModelPath.Text = "" Then
            MsgBox("Please provide Model Path")
            Exit Sub

        ElseIf txtTemplateDrawing.Text = "" Then
            MsgBox("Please provide Template Drawing File")
            Exit Sub
            ' check if sheet names are same
        ElseIf cmbFilesSheet.Text = cmbBasicDataSheet.Text Then
            MsgBox("Invalid Sheet Name")
            Exit Sub
        Else
            'if all validations OK then
            '' set the TB
            g_IniKeys("TITLE_BLOCK") = txtTitleBlockName.Text
        End If
    End Sub

    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Cleared on every load, so it stays empty until BrowseModulnt_Click sets it on this form.
        g_ModulntPath = ""

        LoadVariables()
        If (Not String.IsNullOrEmpty(last_selected_template)) Then
            txtTemplateDrawing.Text = last_selected_template
        End If
        If (Not String.IsNullOrEmpty(last_selected_xlsx)) Then
            XlPath.Text = last_selected_xlsx
        End If
        If (Not String.IsNullOrEmpty(last_selected_model)) Then
            ModelPath.Text = last_selected_model
        End If
        ' Called before the application preferences are read on the next line.
        AutoCADClass.GetCADApplication()
        ' The printer configuration search path can list several folders separated by semicolons,
        ' and each one that exists is scanned for .pc3 files.
        Dim printerConfigPath As String = g_ADTApplication.Application.Preferences.Files.PrinterConfigPath
        ' A value such as "C:\A;C:\B" yields two folders. An empty entry from a trailing semicolon
        ' fails Directory.Exists and is skipped.
        Dim pc3Folders As String() = printerConfigPath.Split(";".ToCharArray())

        cmbPC3.Items.Clear()
        Dim defaultPC3Exists As Boolean = False
        For Each pc3Folder As String In pc3Folders
            If Not Directory.Exists(pc3Folder) Then Continue For
            Dim folder As New DirectoryInfo(pc3Folder)
            Dim filesPC3 As FileInfo() = folder.GetFiles("*.pc3")
            For Each pc3File As FileInfo In filesPC3
                cmbPC3.Items.Add(pc3File.Name)
                ' Lower-casing the name lets the preferred file match in any letter case.
                If pc3File.Name.ToLower() = "ixdero automation.pc3" Then
                    defaultPC3Exists = True
                End If
            Next

        Next

        ' The first item is only a default. A saved name, or else the preferred file, is written
        ' to Text afterwards and replaces it.
        If cmbPC3.Items.Count > 0 Then
            cmbPC3.SelectedIndex = 0
        End If
        If Not String.IsNullOrEmpty(last_selected_pc3) Then
            cmbPC3.Text = last_selected_pc3
        Else
            If defaultPC3Exists = True Then
                cmbPC3.Text = "IxdeRo Automation.pc3"
            End If
        End If

    End Sub

    Private Sub pBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pBrowse.Click
        gOpenFileDialog.Filter = "Excel File (*.xlsx) |*.xlsx"
        ' The dialog opens in the folder of the workbook chosen last time.
        If (Not String.IsNullOrEmpty(last_selected_xlsx)) Then
            gOpenFileDialog.InitialDirectory = New FileInfo(last_selected_xlsx).Directory.FullName
        End If
        If (gOpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            g_ExcelFileName = gOpenFileDialog.FileName
            XlPath.Text = g_ExcelFileName
            last_selected_xlsx = XlPath.Text

            ' Both lists are cleared first so sheets from an earlier workbook do not remain, and
            ' they are then filled in the same order.
            cmbFilesSheet.Items.Clear()
            cmbBasicDataSheet.Items.Clear()

            If File.Exists(last_selected_xlsx) Then
                Dim sheetList = GetAllWorksheets(last_selected_xlsx)
                For Each sheetItem As Sheet In sheetList
                    cmbFilesSheet.Items.Add(sheetItem.Name)
                    cmbBasicDataSheet.Items.Add(sheetItem.Name)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the workbook read-only (False) and returns the Sheets element of its workbook part.
    ''' </summary>
    Public Function GetAllWorksheets(fileName As String) As Sheets
        Dim _sheets As Sheets
        Using document As SpreadsheetDocument = SpreadsheetDocument.Open(fileName, False)
            Dim wbPart As WorkbookPart = document.WorkbookPart
            _sheets = wbPart.Workbook.Sheets
        End Using
        Return _sheets
    End Function

    Private Sub OnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnExit.Click
        Me.Dispose()
        Me.Close()
    End Sub

    Private Sub BrowseModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseModel.Click
        FolderBrowserDialog1.SelectedPath = "D:\Share\IxdeRo\Nov2021\Xref Test\Xref Test\Original\A\Modell"
        ' A saved model folder replaces the fixed starting folder.
        If (Not String.IsNullOrEmpty(last_selected_model)) Then
            FolderBrowserDialog1.SelectedPath = last_selected_model
        End If
        If (FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            g_ModelPath = FolderBrowserDialog1.SelectedPath
            ModelPath.Text = g_ModelPath
            last_selected_model = ModelPath.Text
        End If

    End Sub

    Private Sub BrowseCoord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseCoord.Click
        ' gOpenFileDialog is shared with the Excel browse, so the filter is set again on each use.
        gOpenFileDialog.Filter = "Drawing File (*.dwg) |*.dwg"

        If (gOpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            g_CoordPath = gOpenFileDialog.FileName
            CoordniatePath.Text = g_CoordPath
        End If
    End Sub

    Private Sub BatchPlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BatchPlot.Click

        ' Only hides this form; it is not closed. The plot dialog opens on the folder whose
        ' subfolders hold the Ritdef folders of the sheets, and this form shows again when the
        ' dialog is closed.
        Me.Hide()
        Dim objPlot As XREF_AutomationPlot.frmPlotUtility = Nothing
        ' For a model path X\A\Modell, GetDirectoryName is applied twice and gives X. An empty
        ' model path passes an empty string. Of the two callbacks, the first does nothing and the
        ' second shows the plot form.
        objPlot = New XREF_AutomationPlot.frmPlotUtility(If(ModelPath.Text = "", "", Path.GetDirectoryName(Path.GetDirectoryName(ModelPath.Text))), XlPath.Text,
                                                         Sub()
                                                         End Sub, Sub() objPlot.Show())
        ' Reshows this hidden form once the plot form closes.
        AddHandler objPlot.FormClosed, Sub() Me.Show()
        objPlot.Show()
    End Sub

    Private Sub BrowseKeyPlan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseKeyPlan.Click
        ' The filter is reset here because the dialog is shared with the other browse buttons.
        gOpenFileDialog.Filter = "Drawing File (*.dwg) |*.dwg"

        If (gOpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            g_KeyPlanPath = gOpenFileDialog.FileName
            KeyPlanDrawingFileName.Text = g_KeyPlanPath
        End If
    End Sub

    Private Sub OnRunScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OnRunScript.Click
        ' A new frmRunScript is created on every click, and nothing here shows this form again.
        Me.Hide()
        Dim objRunScript As New frmRunScript
        objRunScript.Show()
    End Sub

    Private Sub BrowseModulnt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseModulnt.Click

        ' The filter is reset here for the same shared dialog.
        gOpenFileDialog.Filter = "Drawing File (*.dwg) |*.dwg"

        If (gOpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            g_ModulntPath = gOpenFileDialog.FileName
            ModulntFileName.Text = g_ModulntPath
        End If

    End Sub

    Private Sub FolderBrowserDialog1_HelpRequest(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderBrowserDialog1.HelpRequest

    End Sub

    Private Sub XlPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XlPath.TextChanged

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    ''' <summary>
    ''' The template is chosen as a folder, not as a single file.
    ''' </summary>
    Private Sub btnBrowseTemplateDrawing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseTemplateDrawing.Click
        FolderBrowserDialog1.SelectedPath = "D:\Share\IxdeRo\Nov2021\Xref Test\Xref Test\Original\A\Modell"
        If (Not String.IsNullOrEmpty(last_selected_template)) Then
            FolderBrowserDialog1.SelectedPath = last_selected_template
        End If
        If (FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
            g_TEMPLATE_PATH_Var = FolderBrowserDialog1.SelectedPath
            ' For a folder C:\T the key becomes "C:\T\", while the text box and
            ' last_selected_template keep "C:\T".
            g_IniKeys("TEMPLATE_PATH") = g_TEMPLATE_PATH_Var & "\"
            txtTemplateDrawing.Text = g_TEMPLATE_PATH_Var
            last_selected_template = txtTemplateDrawing.Text
        End If

    End Sub
End Class
End Namespace

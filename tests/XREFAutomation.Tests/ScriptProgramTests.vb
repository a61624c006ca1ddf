' Works the script program's main window frmMain and its runner frmRunScript as a user would. A
' test fills boxes, presses buttons by name, and lets Dialogs answer the file dialogs and message
' boxes in turn. Remembered choices go through the last_selected_* properties, which write to the
' settings file beside the program at once. Those choices therefore carry from one test to the
' next, so a test that depends on them sets them first. Results are read from the boxes, from
' module globals such as g_ADTApplication and g_ScriptFilePath, and from the lines the session
' writes into the drawings.
Imports XREF_AutomationScript

''' <summary>
''' The script program (001) as its user works it: the main window, and the script runner.
''' </summary>
<Collection("Program")>
Public Class ScriptProgramTests
    <Fact>
    Public Sub Start_lists_the_printer_configurations_and_shows_the_remembered_choices()
        ' Each configuration file gets a folder of its own, and ICAD_PLOTTERS lists the folders in
        ' that order.
        Dim a = SearchPath("ICAD_PLOTTERS", "Plot 1.pc3", "IxdeRo Automation.pc3")(0), b = Folder()
        ' The list must still hold only the two files.
        Environment.SetEnvironmentVariable("ICAD_PLOTTERS", Environment.GetEnvironmentVariable("ICAD_PLOTTERS") & ";" & Path.Combine(b, "saknas") & ";") ' a missing folder and an empty entry are passed over
        Try
            ' With nothing remembered, the form selects the automation configuration, here the
            ' second entry, rather than the first.
            last_selected_pc3 = ""
            Using form As New frmMain
                form.Show()
                Assert.Equal({"Plot 1.pc3", "IxdeRo Automation.pc3"}, Find(Of ComboBox)(form, "cmbPC3").Items.Cast(Of String)())
                Assert.Equal("IxdeRo Automation.pc3", Find(Of ComboBox)(form, "cmbPC3").Text)
            End Using

            ' Each assignment also rewrites its own line in the settings file.
            last_selected_pc3 = "Plot 1.pc3"
            last_selected_xlsx = Path.Combine(a, "Ritningar.xlsx")
            last_selected_model = a
            last_selected_template = b
            ' From here on only the file holds the four values, so the next form must load them
            ' from it.
            g_IniKeys = New DataMap ' a new start reads the settings file again
            Using form As New frmMain
                form.Show()
                Assert.Equal("Plot 1.pc3", Find(Of ComboBox)(form, "cmbPC3").Text)
                Assert.Equal(Path.Combine(a, "Ritningar.xlsx"), Find(Of TextBox)(form, "XlPath").Text)
                Assert.Equal(a, Find(Of TextBox)(form, "ModelPath").Text)
                Assert.Equal(b, Find(Of TextBox)(form, "txtTemplateDrawing").Text)
            End Using
        Finally
            Environment.SetEnvironmentVariable("ICAD_PLOTTERS", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Browse_workbook_lists_its_sheets_in_both_lists()
        ' The Files sheet holds only a header row, since listing sheets needs no data.
        Dim book = Workbook(Path.Combine(Folder(), "Ritningar.xlsx"), {"Basic", "Tag|Settings|Value"}, {"Files", "PlotStyle"})
        Using form As New frmMain, dialogs As New Dialogs(book)
            form.Show()
            Find(Of Button)(form, "pBrowse").PerformClick()
            Assert.Equal(book, Find(Of TextBox)(form, "XlPath").Text)
            ' Both lists get every sheet name in workbook order, so either list can be set to
            ' either sheet.
            Assert.Equal({"Basic", "Files"}, Find(Of ComboBox)(form, "cmbFilesSheet").Items.Cast(Of Object)().Select(Function(s) s.ToString()))
            Assert.Equal({"Basic", "Files"}, Find(Of ComboBox)(form, "cmbBasicDataSheet").Items.Cast(Of Object)().Select(Function(s) s.ToString()))
            ' The pick is remembered as soon as it is made.
            Assert.Equal(book, last_selected_xlsx)
        End Using
    End Sub

    <Fact>
    Public Sub Browse_puts_the_chosen_folders_and_drawings_in_their_boxes_and_globals()
        Dim model = Folder("Modell"), template = Folder("Mallar")
        Dim coord = Drawing(Path.Combine(model, "K01.dwg")), keyPlan = Drawing(Path.Combine(model, "Nyckelplan.dwg")), modulnt = Drawing(Path.Combine(model, "Modul.dwg"))
        ' Paths are queued only for the three drawings. The model and template folders expected in
        ' the boxes are the remembered ones set here.
        last_selected_model = model
        last_selected_template = template
        Using form As New frmMain, dialogs As New Dialogs(coord, keyPlan, modulnt)
            form.Show()
            Find(Of Button)(form, "BrowseModel").PerformClick()
            Find(Of Button)(form, "btnBrowseTemplateDrawing").PerformClick()
            ' These handlers are reached by name through reflection, as their controls would call
            ' them.
            Click(form, "BrowseCoord_Click")
            Click(form, "BrowseKeyPlan_Click")
            Click(form, "BrowseModulnt_Click")
            Assert.Equal({model, template, coord, keyPlan, modulnt}, {"ModelPath", "txtTemplateDrawing", "CoordniatePath", "KeyPlanDrawingFileName", "ModulntFileName"}.Select(Function(box) Find(Of TextBox)(form, box).Text))
        End Using
        Assert.Equal({model, template, coord, keyPlan, modulnt}, {g_ModelPath, g_TEMPLATE_PATH_Var, g_CoordPath, g_KeyPlanPath, g_ModulntPath})
        ' The template folder is also kept as TEMPLATE_PATH with a trailing backslash, so
        ' .../Mallar becomes .../Mallar\.
        Assert.Equal(template & "\", g_IniKeys("TEMPLATE_PATH"))
    End Sub

    <Fact>
    Public Sub Start_Processing_checks_each_input_then_sets_the_title_block()
        Using form As New frmMain, dialogs As New Dialogs()
            form.Show()
            ' The checks run in order, and the first empty box stops the press. Each press after
            ' filling one more box therefore shows the next message.
            For Each box In {"XlPath", "ModelPath", "txtTemplateDrawing"}
                Find(Of TextBox)(form, box).Text = ""
            Next
            Find(Of TextBox)(form, "txtTitleBlockName").Text = "Namnruta_B1"
            Dim process = Find(Of Button)(form, "OnProcess")
            process.PerformClick()
            ' The chosen printer configuration is remembered before the checks run.
            Assert.Equal(Find(Of ComboBox)(form, "cmbPC3").Text, last_selected_pc3) ' kept although the check stops the run
            Find(Of TextBox)(form, "XlPath").Text = "Ritningar.xlsx"
            process.PerformClick()
            Find(Of TextBox)(form, "ModelPath").Text = "Modell"
            process.PerformClick()
            Find(Of TextBox)(form, "txtTemplateDrawing").Text = "Mallar"
            ' All three boxes now hold text, but neither sheet list has a selection, so the sheet
            ' check stops the run. No message asks for the typed paths to exist.
            process.PerformClick()
            Assert.Equal({"Please provide Excel File Path", "Please provide Model Path", "Please provide Template Drawing File", "Invalid Sheet Name"}, dialogs.Messages)
            ' TITLE_BLOCK is written only once every check has passed.
            Assert.NotEqual("Namnruta_B1", g_IniKeys("TITLE_BLOCK"))

            For Each list In {"cmbFilesSheet", "cmbBasicDataSheet"}
                Find(Of ComboBox)(form, list).Items.AddRange({"Basic", "Files"})
            Next
            ' With Files on the Files list and Basic on the Basic list, the sheet check passes.
            ' The message count stays at four.
            Find(Of ComboBox)(form, "cmbFilesSheet").SelectedIndex = 1
            Find(Of ComboBox)(form, "cmbBasicDataSheet").SelectedIndex = 0
            process.PerformClick()
            Assert.Equal(4, dialogs.Messages.Count)
            Assert.Equal("Namnruta_B1", g_IniKeys("TITLE_BLOCK"))
        End Using
    End Sub

    <Fact>
    Public Sub Run_Script_runs_the_script_on_every_drawing_of_the_folder()
        ' The script lies outside the drawing folder. Drawing is used here only to write the
        ' script's single line.
        Dim dir = Folder("Ritdef"), script = Drawing(Path.Combine(Folder(), "fix.scr"), "zoom e")
        Dim drawings = {Drawing(Path.Combine(dir, "A.dwg"), "layout A"), Drawing(Path.Combine(dir, "B.dwg"), "layout B")}
        Using main As New frmMain, dialogs As New Dialogs(script)
            main.Show()
            Find(Of Button)(main, "OnRunScript").PerformClick()
            ' The main window stays hidden while the runner is open.
            Assert.False(main.Visible)
            Dim runner = Application.OpenForms.OfType(Of frmRunScript)().Single()
            Find(Of Button)(runner, "pBrowseScr").PerformClick()
            ' The drawing folder is typed into ScriptPath after the script has been browsed to.
            Find(Of TextBox)(runner, "ScriptPath").Text = dir
            Find(Of Button)(runner, "RunScript").PerformClick()
            Assert.Equal({"Script Executed successfully!"}, dialogs.Messages)
            For Each dwg In drawings
                ' Each drawing records a command that runs the script through vl-cmdf, with the
                ' path's backslashes turned into slashes. A run over every drawing gives a single
                ' success message.
                Assert.Contains("command (vl-load-com) (vl-cmdf ""_.script"" """ & script.Replace("\", "/") & """) ", IO.File.ReadAllLines(dwg))
            Next
            Dim typed = Drawing(Path.Combine(Folder(), "typed.scr"))
            ' The next run uses a path typed into ScriptFilePath, with no browse needed.
            Find(Of TextBox)(runner, "ScriptFilePath").Text = typed ' a script path typed in, not browsed to
            Find(Of Button)(runner, "RunScript").PerformClick()
            Assert.Contains("command (vl-load-com) (vl-cmdf ""_.script"" """ & typed.Replace("\", "/") & """) ", IO.File.ReadAllLines(drawings(0)))
            Find(Of Button)(runner, "ButtonClose").PerformClick()
            Assert.True(runner.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub RunScript_with_a_program_id_scripts_the_drawings_in_a_new_session_and_quits_it()
        Dim script = Path.Combine(Folder(), "fix.scr"), dwg = Drawing(Path.Combine(Folder(), "A.dwg"), "layout A")
        g_ADTApplication = Nothing
        Using runner As New frmRunScript
            ' Passing a program id makes the run work in a new session of that program rather than
            ' the global one.
            runner.RunScript_Click(New List(Of String) From {dwg}, script, "ICAD.Application")
        End Using
        Dim saved = IO.File.ReadAllLines(dwg)
        ' Command echo and file dialogs are both set to 0 before the script command is sent.
        Assert.Contains("var cmdecho=0", saved)
        Assert.Contains("var filedia=0", saved)
        Assert.Contains("command (command ""script"" """ & script.Replace("\", "/") & """) ", saved)
        ' The new session is never stored in g_ADTApplication, which stays Nothing.
        Assert.Null(g_ADTApplication)
    End Sub

    <Fact>
    Public Sub RunScript_same_session_opens_the_drawings_in_the_running_program()
        Dim dir = Folder()
        Dim drawings = {Drawing(Path.Combine(dir, "A.dwg")), Drawing(Path.Combine(dir, "B.dwg"))}
        ' Puts the running session into g_ADTApplication if there is one, and a new session
        ' otherwise.
        AutoCADClass.GetCADApplication()
        Dim running = g_ADTApplication
        Using runner As New frmRunScript
            runner.RunScript_Click_same_session(drawings.ToList(), "C:\Skript\fix.scr")
        End Using
        Assert.Same(running, g_ADTApplication)
        ' The session already holds one document, which Skip(1) passes over. The two drawings
        ' follow in list order, and the last one opened is active.
        Assert.Equal({"A.dwg", "B.dwg"}, running.Documents.Cast(Of IntelliCAD.Document)().Skip(1).Select(Function(d) d.Name))
        Assert.Equal("B.dwg", running.ActiveDocument.Name)
        ' The script path is only recorded, with backslashes turned into slashes, so it need not
        ' exist.
        Assert.Equal("C:/Skript/fix.scr", g_ScriptFilePath)
    End Sub

    <Fact>
    Public Sub Batch_Plot_opens_the_plot_dialog_on_the_sheets_project_folder_and_Close_ends_it()
        Dim project = Folder("Original")
        Using form As New frmMain
            form.Show()
            ' The model path lies two levels below the project folder, so .../Original/A/Modell
            ' gives .../Original as the plot path.
            Find(Of TextBox)(form, "ModelPath").Text = Path.Combine(project, "A", "Modell")
            Find(Of Button)(form, "BatchPlot").PerformClick()
            ' The main window hides while the plot dialog is open and shows again when that dialog
            ' closes.
            Assert.False(form.Visible)
            Dim plot = Application.OpenForms.OfType(Of XREF_AutomationPlot.frmPlotUtility)().Single()
            Assert.Equal(project, Find(Of TextBox)(plot, "PlotPath").Text)
            Find(Of Button)(plot, "OnClose").PerformClick()
            Assert.True(form.Visible)
            Find(Of Button)(form, "OnExit").PerformClick()
            Assert.True(form.IsDisposed)
        End Using
    End Sub
End Class

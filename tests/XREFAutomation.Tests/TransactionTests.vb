' Builds a small project for each test: a template with a title block, the model, construction,
' module and key plan drawings, and a workbook. The workbook's Basic sheet holds the FORMAT map
' and the title block values. StartTrans is then called, so the workbook is loaded and the log
' opened before any other TransactionClass call. Sheet() runs the sheet build into Ritdef. The
' tests read back the saved drawing's xref, layer, layout, insert, var and command lines, or the
' error log. Module globals carry the paths, the open document and the application from one call
' to the next.
Imports XREF_AutomationPlot
''' <summary>
''' TransactionClass (002): the sheet drawing built from the model, construction, module and key
''' plan drawings, and its layers and title block.
''' </summary>
<Collection("Program")>
Public Class TransactionTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own project folder and log.
    ''' </summary>
    Private ReadOnly project As String = Folder()
    Private ReadOnly book As String

    ''' <summary>The program takes Windows paths, as its dialogs give them there.</summary>
    Public Sub New()
        ' LoadVariables reads the settings file first, and the lines below override the values
        ' these tests need.
        LoadVariables()
        g_CurrentProjectPath = project
        g_IniKeys("TITLE_BLOCK") = "Namnruta_A9"
        ' The template path ends in a backslash because the template's file name is appended to it
        ' directly.
        g_IniKeys("TEMPLATE_PATH") = Path.Combine(project, "Mallar") & "\"
        ' The title block carries tags that the arguments and the workbook fill, plus OKAND, which
        ' no call sets.
        Drawing(Path.Combine(project, "Mallar", "A1.dwg"), "layout Layout1", "insert Namnruta_A9|DOKUMENTNUMMER=|DATUM=|VANINGSPLAN=|PLUSHOJD=|FORMAT=|PROJEKT=|OKAND=x")
        g_ModelPath = Path.Combine(project, "Modell").Replace("/", "\")
        ' Layer 0 and V-------K are the model layers the layer test never expects frozen.
        Drawing(Path.Combine(project, "Modell", "PLAN_1_A01.dwg"), "layer 0|0", "layer P------F2-|0", "layer A-------I-N|0", "layer P-------Q--|0", "layer V-------K|0")
        ' The xref takes its name from the file name up to its first dot, so K01.v2.dwg becomes
        ' K01.
        g_CoordPath = Drawing(Path.Combine(project, "Konstr", "K01.v2.dwg"), "layer K|0").Replace("/", "\")
        g_ModulntPath = Drawing(Path.Combine(project, "Modul", "M01.dwg"), "layer M|0").Replace("/", "\")
        g_KeyPlanPath = Drawing(Path.Combine(project, "Nyckel", "Nyckelplan.dwg"),
            {"PLAN-1", "PLAN-2", "DEL1", "DEL2", "DEL1_100", "DEL2_100", "TEXT50", "TEXT100"}.Select(Function(l) "layer " & l & "|0").ToArray()).Replace("/", "\")
        ' FORMAT maps each plan and part to a paper size, as in PLAN2_DEL2=A3. The other rows keep
        ' their value in the third column and leave Settings empty.
        book = Workbook(Path.Combine(project, "Ritningar.xlsx"),
            {"Basic", "Tag|Settings|Value", "FORMAT|PLAN1_DEL1=A1;PLAN2_DEL2=A3|", "Projekt||Nya huset", "DOKUMENTGRUPP||ARKITEKT", "DATUM||2026-01-05", "REV||B", "RITN_STATUS||BYGGHANDLING"},
            {"Files", "Summery of file name RDF and PDF|Summery of file name|PaperSize|PlotStyle"})
        AutoCADClass.GetCADApplication()
        ' Reads both sheets into ExcelData and opens the ErrorLog file in the project folder.
        TransactionClass.StartTrans(book)
    End Sub

    Private Function Sheet() As String
        ' Builds the sheet for part 1 of model PLAN_1_A01 at scale 0.01 from template A1.dwg,
        ' saved under Ritdef by the sheet's name.
        TransactionClass.AttachDwgAndDel06No2021("PLAN_1_A01", "A01_del_1", "A1.dwg", 0.01)
        Return Path.Combine(project, "Ritdef", "A01_del_1.dwg")
    End Function

    Private Function Log() As String
        ' Single fails if the build wrote no log or more than one.
        Return IO.File.ReadAllText(Directory.GetFiles(project, "ErrorLog*.txt").Single())
    End Function

    <Fact>
    Public Sub StartTrans_reads_the_workbook_and_opens_the_log_for_the_calls_after_it()
        ' The header row supplies the column names, so row 1 is the Projekt row that follows
        ' FORMAT.
        Assert.Equal("Nya huset", ExcelData.Tables(0).Rows(1)("Value"))
        Assert.Equal(2, ExcelData.Tables.Count)
        TransactionClass.AttachFiles()
        ' Splitting on both line endings lets the check hold on either platform.
        Assert.Equal({"Excel Started, Opened Workbook", "Entered AttachFiles sub", "Ends AttachFiles sub"}, Log().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact>
    Public Sub AttachDwgAndDel06No2021_builds_the_sheet_drawing_in_Ritdef_from_the_template_and_references()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture, saved As String()
        ' sv-SE writes 0.01 as 0,01, yet the zoom command must still read 0.01xp.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("sv-SE") ' a decimal comma
        Try
            saved = IO.File.ReadAllLines(Sheet())
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' The model is found as ModelPath\PLAN_1_A01.dwg, and the other three by their full paths.
        ' Construction and module get 1 in the last field, while model and key plan get 0.
        Assert.Equal({"xref PLAN_1_A01|" & g_ModelPath & "\PLAN_1_A01.dwg|0", "xref K01|" & g_CoordPath & "|1",
                      "xref M01|" & g_ModulntPath & "|1", "xref Nyckelplan|" & g_KeyPlanPath & "|0"}, saved.Where(Function(l) l.StartsWith("xref ")))
        Assert.Contains("layer PLAN_1_A01|P------F2-|0", saved)
        Assert.Contains("layer Nyckelplan|PLAN-2|0", saved)
        ' The template's Layout1 is renamed after the sheet.
        Assert.Equal({"layout A01_del_1"}, saved.Where(Function(l) l.StartsWith("layout ")))
        Assert.Contains("insert Namnruta_A9|DOKUMENTNUMMER=|DATUM=|VANINGSPLAN=|PLUSHOJD=|FORMAT=|PROJEKT=|OKAND=x", saved)
        Assert.Contains("var TILEMODE=0", saved)
        Assert.Contains("command (command ""MSPACE"") ", saved)
        Assert.Contains("command (command ""zoom"" ""e"") ", saved)
        Assert.Contains("command (command ""zoom"" ""0.01xp"") ", saved)
        Assert.Contains("Created New Drawing using Template From :" & g_IniKeys("TEMPLATE_PATH") & "A1.dwg", Log())

        ' Pointing at a file that does not exist makes attaching the construction drawing fail.
        g_CoordPath = Path.Combine(project, "Konstr", "Saknas.dwg").Replace("/", "\") ' a construction drawing that cannot be attached
        Using dialogs As New Dialogs()
            saved = IO.File.ReadAllLines(Sheet())
            ' The build carries on after the failure. It shows one message, saves the sheet with
            ' the other three xrefs, and logs the unload of the failed one.
            Assert.StartsWith("Error in Attaching Coordinates Drawing :", dialogs.Messages.Single())
        End Using
        Assert.Equal({"xref PLAN_1_A01", "xref M01", "xref Nyckelplan"}, saved.Where(Function(l) l.StartsWith("xref ")).Select(Function(l) l.Split("|"c)(0)))
        Assert.Contains("Error: Unloading Xref Saknas", Log())
    End Sub

    Private Function FrozenAt(scale As Double) As IEnumerable(Of String)
        ' Sheet() rebuilds the drawing on each call, so each scale starts with no layers frozen.
        g_ActiveModelDocument = g_ADTApplication.Documents.Open(Sheet(), False)
        TransactionClass.CallUpdateLayers("PLAN_1_A01", "A01_del_1", scale)
        Return g_ActiveModelDocument.Layers.Cast(Of IntelliCAD.Layer)().Where(Function(l) l.Freeze).Select(Function(l) l.Name)
    End Function

    <Fact>
    Public Sub CallUpdateLayers_freezes_the_layers_that_do_not_belong_to_the_sheet_at_its_scale()
        ' At both scales, the sheet for plan 1 part 1 freezes every model layer except 0 and
        ' V-------K, along with the key plan layers for plan 2 and part 2.
        Dim always = {"PLAN_1_A01|P------F2-", "PLAN_1_A01|A-------I-N", "PLAN_1_A01|P-------Q--", "Nyckelplan|PLAN-2", "Nyckelplan|DEL2"}
        ' Scale 0.01 also freezes DEL1_100 and TEXT50, while 0.02 freezes TEXT100 instead.
        Assert.Equal(always.Concat({"Nyckelplan|DEL1_100", "Nyckelplan|TEXT50"}), FrozenAt(0.01))
        Assert.Equal(always.Concat({"Nyckelplan|TEXT100"}), FrozenAt(0.02))
    End Sub

    Private Function TitleBlock() As String
        ' Saving writes the attribute changes to the file before it is read.
        g_ActiveModelDocument.Save()
        Return IO.File.ReadAllLines(Path.Combine(project, "Ritdef", "A01_del_1.dwg")).Single(Function(l) l.StartsWith("insert "))
    End Function

    <Fact>
    Public Sub CallUpdateAttribute23Jul2022_fills_the_title_block_from_the_arguments_and_the_workbook()
        g_ActiveModelDocument = g_ADTApplication.Documents.Open(Sheet(), False)
        TransactionClass.CallUpdateAttribute23Jul2022("PLAN_1_A01", "A01_del_1", 0.01, "Plan 1", "+12.30", "A1")
        ' DOKUMENTNUMMER gets the sheet name and DATUM gets today's date. The floor, height and
        ' format come from the arguments and PROJEKT from the workbook, while OKAND keeps its
        ' value.
        Assert.Equal("insert Namnruta_A9|DOKUMENTNUMMER=A01_del_1|DATUM=" & Date.Now.ToString("yyyy-MM-dd") & "|VANINGSPLAN=Plan 1|PLUSHOJD=+12.30|FORMAT=A1|PROJEKT=Nya huset|OKAND=x", TitleBlock())
    End Sub

    <Fact>
    Public Sub CallUpdateAttribute_and_CallUpdateAttributeRev_send_the_title_block_and_revision_values_to_Plot_fas()
        g_ActiveModelDocument = g_ADTApplication.Documents.Open(Sheet(), False)
        TransactionClass.CallUpdateAttribute("PLAN_1_A01", "A01_del_1", 0.01)
        TransactionClass.CallUpdateAttributeRev()
        g_ActiveModelDocument.Save()
        ' "command " is 8 characters long, so Substring(8) leaves the expression that was sent.
        ' SkipWhile then drops the sheet build's commands that precede the loading of Plot.fas.
        Dim sent = IO.File.ReadAllLines(Path.Combine(project, "Ritdef", "A01_del_1.dwg")).Where(Function(l) l.StartsWith("command (")).Select(Function(l) l.Substring(8)).SkipWhile(Function(c) Not c.StartsWith("(load")).ToList()
        Dim attribute = Function(tag As String, value As String) "(updateAttribute (list """ & tag & """ """ & value & """)) "
        ' Plot.fas is loaded from the project path, written with slashes.
        Assert.Equal("(load """ & project.Replace("\", "/") & "/Plot.fas"") ", sent(0))
        Assert.Equal("(updateAttribute ""LSU_ST"") ", sent(1))
        Dim modelDate = IO.File.GetLastWriteTime(Path.Combine(project, "Modell", "PLAN_1_A01.dwg")).ToString("yyyy-MM-dd")
        ' Scale 0.01 gives SKALA 1:100 and HALVSKALA 1:200, and del_1 gives DEL 1. DATUM is the
        ' model drawing's last write date, not today's.
        For Each value In {attribute("SKALA", "1:100"), attribute("HALVSKALA", "1:200"), attribute("RITN_NR", "A01_del_1"), attribute("DELTXT", "DEL 1"),
                           attribute("DOKUMENTTYP", "RITNING"), attribute("DOKUMENTGRUPP", "ARKITEKT"), attribute("PROJEKT", "Nya huset"), attribute("DATUM", modelDate)}
            Assert.Contains(value, sent)
        Next
        ' The last nine commands end the title block update and then carry the revision update.
        ' The revision update resets the list twice, names the revision block, and sends date,
        ' revision and status from the DATUM, REV and RITN_STATUS rows. A fixed sign value
        ' follows, then a final updateAttribute1.
        Assert.Equal({"(updateAttribute1) ", "(setq attvallst(list)) ", "(setq attvallst(list)) ", "(updateAttribute ""LSU_REV_"") ",
                      attribute("ANDRDAT", "2026-01-05"), attribute("ANDRBET", "B"), attribute("ANDRAVS", "BYGGHANDLING"), attribute("ANDRSIGN", "MI2"), "(updateAttribute1) "}, sent.Skip(sent.Count - 9))
    End Sub

    <Fact>
    Public Sub CloseAllDocuments_keeps_only_the_active_drawing_and_15aug2022_closes_them_all()
        Dim dir = Folder()
        ' Both sessions get A and B, but the close calls never receive the second one.
        ' g_ADTApplication2 is a third, new session.
        For Each app In {g_ADTApplication, CreateObject("ICAD.Application")}
            app.Documents.Open(Drawing(Path.Combine(dir, "A.dwg")), False)
            app.Documents.Open(Drawing(Path.Combine(dir, "B.dwg")), False)
        Next
        g_ADTApplication2 = CreateObject("ICAD.Application")
        TransactionClass.CloseAllDocuments()
        ' CloseAllDocuments closes every document of g_ADTApplication except the active one, B,
        ' which was opened last.
        Assert.Equal({"B.dwg"}, g_ADTApplication.Documents.Cast(Of IntelliCAD.Document)().Select(Function(d) d.Name))
        g_ADTApplication2.Documents.Open(Path.Combine(dir, "A.dwg"), False)
        ' The next variant works on g_ADTApplication2 and leaves only its active A. The last
        ' variant closes every document, leaving a count of zero.
        TransactionClass.CloseAllDocuments14aug2022()
        Assert.Equal({"A.dwg"}, g_ADTApplication2.Documents.Cast(Of IntelliCAD.Document)().Select(Function(d) d.Name))
        TransactionClass.CloseAllDocuments15aug2022()
        Assert.Equal(0, g_ADTApplication2.Documents.Count)
    End Sub

    <Fact>
    Public Sub Paper_sizes_come_from_the_FORMAT_setting_and_the_title_block_else_A1x2x2()
        Dim paperSizes = GetType(TransactionClass).GetMethod("GetPaperSizeHT", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim table As DataTable = paperSizes.Invoke(Nothing, Nothing)
        ' Both classes split FORMAT the same way, so PLAN1_DEL1=A1 becomes the row PLAN1, DEL1,
        ' A1.
        Assert.Equal({"PLAN1 DEL1 A1", "PLAN2 DEL2 A3"}, table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)))
        table = GetType(frmPlotUtility).GetMethod("GetPaperSizeHT", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing)
        Assert.Equal({"PLAN1 DEL1 A1", "PLAN2 DEL2 A3"}, table.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)))

        Dim paperSize = GetType(TransactionClass).GetMethod("GetPaperSize", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        g_ActiveModelDocument = g_ADTApplication.Documents.Open(Drawing(Path.Combine(Folder(), "S.dwg"), "insert Namnruta_A9|FORMAT=A3"), False)
        ' The size is read from the FORMAT attribute of the insert that TITLE_BLOCK names in the
        ' active document.
        Assert.Equal("A3", paperSize.Invoke(Nothing, Nothing))
        g_IniKeys("TITLE_BLOCK") = "Namnruta_B1"
        ' With no insert of that name, the fallback A1x2x2 is returned.
        Assert.Equal("A1x2x2", paperSize.Invoke(Nothing, Nothing))
    End Sub
End Class

' Drives the plot dialog frmPlotUtility as a calling program does. Tests either show the dialog
' and press its buttons, with Dialogs answering the file dialogs and message boxes it opens, or
' they call OnPlot_Click and GetPlotSetting directly. Each plot run is judged by the files it
' leaves behind. The second line of each PDF holds the plot record: device, media, rotation, area,
' window, centering, origin, scale and style. Each plotted drawing keeps a plotconfig line. Two
' counters count the calls of the start and stop delegates, so a test can tell whether a run began
' at all.
Imports XREF_AutomationPlot
Imports PlotSettingsDto

''' <summary>
''' The plot dialog (002) as a calling program opens it, and its plot run for given settings.
''' </summary>
<Collection("Program")>
Public Class PlotUtilityTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so both counters start at zero in
    ''' every test.
    ''' </summary>
    Private started, stopped As Integer

    Private Function Dialog(folder As String) As frmPlotUtility
        ' No workbook path is passed, so the workbook box stays empty until pBrowse picks a
        ' workbook.
        Return New frmPlotUtility(folder, "", Sub() started += 1, Sub() stopped += 1)
    End Function

    Private Shared Function Book(folder As String, style As String, ParamArray rows() As String) As String
        ' The Basic sheet maps PLAN1_DEL1 to A1 through its FORMAT row. The Files sheet lists
        ' Plan01 with A3 paper and the given style, then any extra rows. Cells are split on "|",
        ' so an empty cell, as in "Plan03|PLAN3||monochrome.ctb", is left out of the sheet.
        Return Workbook(Path.Combine(folder, "Ritningar.xlsx"), {"Basic", "Tag|Settings|Value", "FORMAT|PLAN1_DEL1=A1|"},
                        {"Files", "Summery of file name RDF and PDF|Summery of file name|PaperSize|PlotStyle", "Plan01|PLAN1|A3|" & style}.Concat(rows).ToArray())
    End Function

    <Fact>
    Public Sub Load_offers_the_plot_styles_of_every_style_folder_and_the_PDF_writer()
        ' Each style file lands in a new folder of its own, and the setting joins the folders with
        ' ";". The style list therefore has to merge both folders, in the order the setting gives
        ' them.
        SearchPath("ICAD_PLOTSTYLES", "one.ctb", "two.ctb")
        Try
            Using form = Dialog(Folder())
                form.Show()
                Assert.Equal({"one.ctb", "two.ctb"}, Find(Of ComboBox)(form, "cmbPlotStyle").Items.Cast(Of String)())
                Assert.Equal("one.ctb", Find(Of ComboBox)(form, "cmbPlotStyle").Text)
                Assert.Equal({"one.ctb", "two.ctb"}, g_Current_ctb)
                Assert.Equal({"IxdeRo PDF Writer"}, Find(Of ComboBox)(form, "PlotType").Items.Cast(Of String)())
                Assert.Equal("IxdeRo PDF Writer", Find(Of ComboBox)(form, "PlotType").Text)
            End Using
        Finally
            ' This runs in Finally, so no later test sees these style folders, even when an
            ' assertion fails.
            Environment.SetEnvironmentVariable("ICAD_PLOTSTYLES", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Browse_workbook_refuses_each_unfit_workbook_with_its_message()
        Dim dir = Folder()
        Dim locked = Book(Folder(), "acad.ctb")
        Dim oneSheet = Workbook(Path.Combine(dir, "one.xlsx"), {"Files", "PlotStyle|PaperSize"})
        Dim columns = Function(name As String, header As String) Workbook(Path.Combine(dir, name & ".xlsx"), {"Basic", "Tag"}, {"Files", header})
        Dim noStyle = columns("noStyle", "PaperSize|Summery of file name RDF and PDF")
        Dim noPaper = columns("noPaper", "PlotStyle|Summery of file name RDF and PDF")
        Dim noName = columns("noName", "PlotStyle|PaperSize")
        Dim good = Book(dir, "acad.ctb")
        ' The six queued paths answer the six file dialogs in order. The first workbook sits in a
        ' folder of its own, and inUse keeps it open for reading, shared for reading only, for the
        ' whole test, so the first pick is reported as in use.
        Using form = Dialog(dir), dialogs As New Dialogs(locked, oneSheet, noStyle, noPaper, noName, good), inUse = IO.File.Open(locked, FileMode.Open, FileAccess.Read, FileShare.Read)
            form.Show()
            ' Each of the first five picks is refused with a message and leaves XlPath empty, so a
            ' rejected pick never replaces the box's text.
            For i = 1 To 5
                Find(Of Button)(form, "pBrowse").PerformClick()
                Assert.Equal("", Find(Of TextBox)(form, "XlPath").Text)
            Next
            Find(Of Button)(form, "pBrowse").PerformClick()
            Assert.Equal(good, Find(Of TextBox)(form, "XlPath").Text)
            ' The messages arrive in pick order: the open file, the workbook with one sheet, then
            ' one for each missing column, named as the header spells it.
            Assert.Equal({"Selected Excel file is in use by another process", "Please select valid Excel",
                          "PlotStyle column is missing, Please select valid Excel", "PaperSize column is missing, Please select valid Excel",
                          "Summery of file name RDF and PDF column is missing, Please select valid Excel"}, dialogs.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Print_plots_each_listed_Ritdef_drawing_to_PDF_with_the_workbooks_style_and_paper()
        ' Only drawings under a Ritdef folder are plotted: the copy of Plan01 under B gets no PDF,
        ' and no PDF folder is made for it.
        Dim project = Folder()
        Drawing(Path.Combine(project, "A", "Ritdef", "Plan01.dwg"), "layout Plan01")
        Drawing(Path.Combine(project, "A", "Ritdef", "Plan02.dwg"), "layout Plan02")
        Drawing(Path.Combine(project, "A", "Ritdef", "Plan03.dwg"), "layout Plan03")
        Drawing(Path.Combine(project, "B", "Plan01.dwg"), "layout Plan01")
        ' Plan02 is not listed in the workbook, so it gets no PDF. Plan03's row leaves PaperSize
        ' empty.
        Dim workbook = Book(Folder(), "monochrome.ctb", "Plan03|PLAN3||monochrome.ctb") ' no paper size: the fallback paper
        Using form = Dialog(project), dialogs As New Dialogs(workbook)
            form.Show()
            Find(Of Button)(form, "pBrowse").PerformClick()
            ' Each PDF lands in a PDF folder beside Ritdef, named after its drawing. For example,
            ' A/Ritdef/Plan01.dwg gives A/PDF/Plan01.pdf.
            Find(Of Button)(form, "OnPlot").PerformClick()
            Assert.Equal("Plot Completed Sucessfully", Find(Of Label)(form, "lblMessage").Text)
            ' The message label must lie within its container's client height, so the result can
            ' be seen.
            Assert.InRange(Find(Of Label)(form, "lblMessage").Bottom, 0, Find(Of Label)(form, "lblMessage").Parent.ClientSize.Height)
        End Using
        ' A run calls each delegate once, however many drawings it plots.
        Assert.Equal({1, 1}, {started, stopped})
        Dim pdf = IO.File.ReadAllLines(Path.Combine(project, "A", "PDF", "Plan01.pdf"))
        ' A3 from the workbook becomes 420 x 297 mm media. Rotation, area and scale take their
        ' defaults: 0 degrees, extents and 1:1. The style comes from the row.
        Assert.Equal("plot Plan01.dwg|device=IxdeRo PDF Writer;media=UserDefinedMetric (420.00 x 297.00MM);rotation=vic0degrees;area=vicExtents;window=;center=True;origin=0,0;scale=vic1_1;style=monochrome.ctb", pdf(1))
        Assert.False(IO.File.Exists(Path.Combine(project, "A", "PDF", "Plan02.pdf")))
        ' An empty paper size falls back to 1682 x 1188 mm.
        Assert.Contains("media=UserDefinedMetric (1682.00 x 1188.00MM)", IO.File.ReadAllLines(Path.Combine(project, "A", "PDF", "Plan03.pdf"))(1))
        Assert.False(Directory.Exists(Path.Combine(project, "B", "PDF")))
    End Sub

    <Fact>
    Public Sub Print_stops_without_a_workbook_or_with_a_plot_style_that_is_not_installed()
        Dim project = Folder()
        Drawing(Path.Combine(project, "A", "Ritdef", "Plan01.dwg"))
        ' The workbook names a style that no style folder holds.
        Dim workbook = Book(Folder(), "missing.ctb")
        Using form = Dialog(project), dialogs As New Dialogs(workbook)
            form.Show()
            ' This first press comes before any workbook is chosen.
            Find(Of Button)(form, "OnPlot").PerformClick()
            Assert.True(form.Visible)
            Find(Of Button)(form, "pBrowse").PerformClick()
            Find(Of Button)(form, "OnPlot").PerformClick()
            Assert.True(form.Visible)
            Assert.Equal({"Please provide Excel file path", "Plot Style missing in ProgeCAD support path"}, dialogs.Messages)
        End Using
        ' Each check shows its message and returns before the start delegate is called. That
        ' leaves both counters at zero and creates no PDF folder.
        Assert.Equal({0, 0}, {started, stopped})
        Assert.False(Directory.Exists(Path.Combine(project, "A", "PDF")))
    End Sub

    <Fact>
    Public Sub OnPlot_Click_plots_each_drawing_with_its_settings_and_keeps_them_in_the_drawing()
        Dim dir = Folder()
        Drawing(Path.Combine(dir, "D1.dwg"), "layout Layout1")
        Drawing(Path.Combine(dir, "D2.dwg"), "layout Layout1", "layout Plan")
        ' For this model-space setting, the window "0,0;420,297" is written as "0,0 420,297" and
        ' the offset 10,5 becomes the origin. The paper "a3" with portrait orientation becomes 420
        ' x 297 mm turned 90 degrees, and the 1:5 scale is passed on as typed.
        Dim model As New PlotSetting With {.full_path = dir, .file_name = "D1.dwg", .layout_name = "MODEL", .plot_area = "window", .plot_window = "0,0;420,297",
            .plot_offset = "10,5", .scale = "1:5", .plot_style = "monochrome.ctb", .paper_size = "a3", .orientation = "portrait"}
        ' The layout name "plan" matches the drawing's "Plan" regardless of case. A1 landscape
        ' gives 841 x 594 mm at 0 degrees, and 1:50 becomes vic1_50.
        Dim plan As New PlotSetting With {.full_path = dir, .file_name = "D2.dwg", .layout_name = "plan", .plot_area = "extents", .center_on_page = True,
            .scale = "1:50", .plot_style = "acad.ctb", .paper_size = "A1", .orientation = "landscape"}
        ' D3.dwg does not exist, so it is passed over with no PDF and no message.
        Dim missing As New PlotSetting With {.full_path = dir, .file_name = "D3.dwg"}
        ' D4.dwg has no layout named Plan, so it is skipped with a message and no PDF.
        Dim noLayout As New PlotSetting With {.full_path = dir, .file_name = Path.GetFileName(Drawing(Path.Combine(dir, "D4.dwg"), "layout Layout1")), .layout_name = "Plan",
            .plot_area = "extents", .center_on_page = True, .scale = "1:50", .plot_style = "acad.ctb", .paper_size = "A1", .orientation = "landscape"}
        Using form = Dialog(dir), dialogs As New Dialogs()
            ' The form is never shown, and every value in the output comes from this list.
            form.OnPlot_Click(New List(Of PlotSetting) From {model, plan, missing, noLayout})
            Assert.Equal({"Layout Plan missing in D4.dwg"}, dialogs.Messages)
            Assert.Equal("plot D2.dwg|device=IxdeRo PDF Writer;media=UserDefinedMetric (841.00 x 594.00MM);rotation=vic0degrees;area=vicExtents;window=;center=True;origin=0,0;scale=vic1_50;style=acad.ctb",
                         IO.File.ReadAllLines(Path.Combine(dir, "PDF", "D2.pdf"))(1))
            ' Plotted again: a paper the device lacks falls back to 1682 x 1188 mm, and the
            ' drawing keeps one configuration of the layout's name.
            plan.fit_plot = True
            ' fit_plot, set just above, replaces the 1:50 scale with vicToFit, and the layout area
            ' gives vicLayout.
            plan.plot_area = "layout"
            plan.paper_size = "Letter"
            form.OnPlot_Click(New List(Of PlotSetting) From {plan})
        End Using
        Assert.Equal("plot D1.dwg|device=IxdeRo PDF Writer;media=UserDefinedMetric (420.00 x 297.00MM);rotation=vic90degrees;area=vicWindow;window=0,0 420,297;center=False;origin=10,5;scale=1:5;style=monochrome.ctb",
                     IO.File.ReadAllLines(Path.Combine(dir, "PDF", "D1.pdf"))(1))
        Assert.Equal("plot D2.dwg|device=IxdeRo PDF Writer;media=UserDefinedMetric (1682.00 x 1188.00MM);rotation=vic0degrees;area=vicLayout;window=;center=True;origin=0,0;scale=vicToFit;style=acad.ctb",
                     IO.File.ReadAllLines(Path.Combine(dir, "PDF", "D2.pdf"))(1))
        Assert.False(IO.File.Exists(Path.Combine(dir, "PDF", "D3.pdf")))
        Assert.False(IO.File.Exists(Path.Combine(dir, "PDF", "D4.pdf")))
        ' The model-space window plot is kept in D1 as a plotconfig named Model.
        Assert.Contains("plotconfig Model|device=IxdeRo PDF Writer;media=UserDefinedMetric (420.00 x 297.00MM);rotation=vic90degrees;area=vicWindow;window=0,0 420,297;center=False;origin=10,5;scale=1:5;style=monochrome.ctb",
                        IO.File.ReadAllLines(Path.Combine(dir, "D1.dwg")))
        ' After two runs, D2 holds a single plotconfig with the second run's values. It is named
        ' Plan, as the drawing spells the layout, not plan as the setting does.
        Assert.Equal({"plotconfig Plan|device=IxdeRo PDF Writer;media=UserDefinedMetric (1682.00 x 1188.00MM);rotation=vic0degrees;area=vicLayout;window=;center=True;origin=0,0;scale=vicToFit;style=acad.ctb"},
                     IO.File.ReadAllLines(Path.Combine(dir, "D2.dwg")).Where(Function(l) l.StartsWith("plotconfig")))
    End Sub

    <Fact>
    Public Sub GetPlotSetting_gives_the_named_configurations_paper()
        Dim dwg = Drawing(Path.Combine(Folder(), "D1.dwg"), "plotconfig A3 liggande|device=IxdeRo PDF Writer;media=UserDefinedMetric (420.00 x 297.00MM);rotation=vic0degrees;area=vicLayout;center=False;style=;scale=vic1_1")
        Dim app As IntelliCAD.Application = CreateObject("ICAD.Application")
        Dim width, height As Double
        Using form = Dialog(Folder())
            ' A name that differs only in case still finds "A3 liggande". The result is "A3", and
            ' width and height come from its media: 420 x 297 mm.
            Assert.Equal("A3", form.GetPlotSetting(app.Documents.Open(dwg, False), "a3 LIGGANDE", width, height))
            Assert.Equal({420.0, 297.0}, {width, height})
            ' No configuration is named A4, so the result is empty and width and height keep the
            ' values from the previous call.
            Assert.Equal("", form.GetPlotSetting(app.ActiveDocument, "A4", width, height))
            Assert.Equal({420.0, 297.0}, {width, height})
        End Using
    End Sub

    <Fact>
    Public Sub Close_tells_the_caller_the_dialog_was_closed()
        Using form = Dialog(Folder())
            form.Show()
            ' Showing the dialog leaves this module flag false. The Batch Plot test's close of the
            ' same dialog also sets it.
            Assert.False(g_plottingDialogClosed)
            Find(Of Button)(form, "OnClose").PerformClick()
            Assert.True(g_plottingDialogClosed)
            Assert.True(form.IsDisposed)
        End Using
    End Sub
End Class

Imports IntelliCAD
Imports System.IO
Imports IniFile
Imports Microsoft.Win32
Imports PlotSettingsDto

Public Class frmPlotUtility

    ''' <summary>
    ''' Source folder handed to the constructor; it seeds both the source and destination path
    ''' boxes.
    ''' </summary>
    Private InitialPath As String
    Private ExcelPath As String
    Public Current_Plot_Path As String
    ''' <summary>
    ''' Both callbacks take no arguments. The plot handlers invoke the start one right after hiding
    ''' the form and the stop one after the completion message is shown.
    ''' </summary>
    Public objStartSlider As delStartSlider
    Public objStopSlider As delStopSlider
    Public ProgId As String
    ''' <summary>
    ''' Shared across all instances of the form. Each plot routine closes any writer still open and
    ''' then reopens PlotLog.txt in overwrite mode.
    ''' </summary>
    Private Shared _fs As StreamWriter
    ''' <summary>
    ''' Filled on load with the names of .pc3 files found in the folders listed by PLOTTERPATH.
    ''' </summary>
    Private pc3List As List(Of String)
    Public Delegate Sub delStartSlider()
    Public Delegate Sub delStopSlider()
    ''' <summary>
    ''' Both path boxes start at srcPath; the Browse buttons can change them later.
    ''' </summary>
    Public Sub New(ByVal srcPath As String, ByVal _excelpath As String, ByVal startSlider As delStartSlider, ByVal stopSlider As delStopSlider)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitialPath = srcPath
        PlotPath.Text = InitialPath
        PlotDestPath.Text() = InitialPath
        ExcelPath = _excelpath
        Me.objStartSlider = startSlider
        Me.objStopSlider = stopSlider
    End Sub

    ''' <summary>
    ''' Get the settings of passed plot setting
    ''' </summary>
    ''' <param name="acadDoc"></param>
    ''' <param name="psetting"></param>
    ''' <param name="w"></param>
    ''' <param name="h"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPlotSetting(ByVal acadDoc As Object, ByVal psetting As String, ByRef w As Double, ByRef h As Double) As String
        Dim objPlotSet As IntelliCAD.PlotConfiguration
        Dim found As Boolean
        Dim _acadDoc As IntelliCAD.Document = acadDoc

        ' Case-insensitive name match against the document's stored plot configurations. After
        ' Exit For, objPlotSet still refers to the matched item, and found guards its use below.
        For Each objPlotSet In _acadDoc.PlotConfigurations
            If objPlotSet.Name.ToLower = psetting.ToLower Then
                found = True
                Exit For
            End If
        Next

        ' On a match, w and h are filled by reference from the configuration's paper size. With no
        ' match they keep the caller's values and an empty string is returned.
        If found Then
            objPlotSet.GetPaperSize(w, h)
            Return objPlotSet.GetLocaleMediaName(objPlotSet.CanonicalMediaName)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Caller-driven overload: each setting names one drawing by folder and file name. Unlike the
    ''' button handler, it reads no workbook and checks no plot styles.
    ''' </summary>
    Public Sub OnPlot_Click(ByVal settings As List(Of PlotSettingsDto.PlotSetting))


        Me.Hide()
        objStartSlider.Invoke()
        RAP.AutoCADClass.GetCADApplication14aug2022()
        RAP.TransactionClass.CloseAllDocuments14aug2022()
        RAP.PublicModule.LoadVariables()
        RAP.PublicModule.g_plotConfigFile = "IxdeRo PDF Writer"

        For Each setting In settings

            ' Folder and file name are joined with "/", e.g. "C:\Jobs\P1" and "A101.dwg" give
            ' "C:\Jobs\P1/A101.dwg". Windows accepts this mixed form.
            Dim filePath = setting.full_path + "/" + setting.file_name

            ' A setting whose drawing does not exist is skipped without any message.
            If Not IO.File.Exists(filePath) Then
                Continue For
            End If

            ' The plot routine is called once per setting and truncates PlotLog.txt each time, so
            ' after the run the log only describes the last drawing.
            PlotToFile20feb2023(New IO.DirectoryInfo(setting.full_path), setting.file_name, setting)
        Next

        ' Runs only after every setting has been handled. The application is then quit, so a later
        ' run must connect to it again.
        RAP.TransactionClass.CloseAllDocuments15aug2022()
        RAP.PublicModule.g_ADTApplication2.Quit()
        lblMessage.Visible = True
        lblMessage.Text = "Plot Completed Sucessfully"
        objStopSlider.Invoke()
    End Sub

    Private Sub OnPlot_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OnPlot.Click
        ' Guards against an empty box, which is also the state pBrowse_Click leaves when the
        ' chosen workbook fails its checks.
        If XlPath.Text Is String.Empty Then
            MsgBox("Please provide Excel file path")
            Exit Sub
        End If
        ' The workbook is read again here rather than reused from the browse check. Its DataSet
        ' goes into shared state, where the lookup functions below read Tables(0) and Tables(1).
        Dim xlData = ExcelClass_Plugin.ReadAsDataTable(XlPath.Text)
        RAP.PublicModule.ExcelData = xlData
        ' The device name picked in the form becomes the shared config file name. The per-folder
        ' routine, however, sets its own fixed device name on each layout.
        RAP.PublicModule.g_plotConfigFile = PlotType.Text

        ' Only the immediate subfolders of the source path are plotted. They are listed before the
        ' style check, so a missing source folder raises an exception here, before any message
        ' appears.
        Dim ParentDir As DirectoryInfo = New DirectoryInfo(PlotPath.Text)
        Dim sDirInfo() As DirectoryInfo = ParentDir.GetDirectories()
        ' Stops the run before the form is hidden when any style named in the workbook was not
        ' found among the .ctb files on load.
        If Not ValidatePlotStyle() Then
            MessageBox.Show("Plot Style missing in ProgeCAD support path")
            Exit Sub
        End If
        Me.Hide()
        objStartSlider.Invoke()
        RAP.AutoCADClass.GetCADApplication14aug2022()
        ' Blocks this thread for ten seconds between connecting to the application and closing its
        ' open documents.
        Threading.Thread.Sleep(10000)
        RAP.TransactionClass.CloseAllDocuments14aug2022()

        For Each DirInfo As DirectoryInfo In sDirInfo
            ' A subfolder takes part only when it has a Ritdef folder. Its PDFs are written to a
            ' PDF folder beside Ritdef, not inside it.
            If Not Directory.Exists(DirInfo.FullName & "\Ritdef") Then Continue For
            PlotToFile14aug2022(DirInfo)
        Next

        RAP.TransactionClass.CloseAllDocuments15aug2022()
        RAP.PublicModule.g_ADTApplication2.Quit()
        lblMessage.Visible = True
        lblMessage.Text = "Plot Completed Sucessfully"
        objStopSlider.Invoke()
    End Sub
    Private Sub frmPlot_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim outputPath As String
        Dim PlotStylepath As String

        ' Both shared flags are cleared each time the form loads; OnClose_Click sets the closed
        ' flag.
        RAP.PublicModule.g_plottingDialogClosed = False
        RAP.PublicModule.g_plottingValidationFailed = False

        lblMessage.Visible = False
        PlotType.SelectedIndex = 0
        RAP.PublicModule.LoadVariables()
        ' This load path reads preferences through g_ADTApplication, while both plot runs work
        ' through g_ADTApplication2.
        RAP.AutoCADClass.GetCADApplication()

        outputPath = RAP.PublicModule.g_ADTApplication.Preferences.Files.PrintOutputPath
        PlotStylepath = RAP.PublicModule.g_ADTApplication.Preferences.Files.PrintStylePath

        ' PrintStylePath may list several folders separated by ";". The .ctb files found in all
        ' that exist fill the style list that ValidatePlotStyle checks against.
        Dim stylePaths() As String = PlotStylepath.Split(";")

        ' Only this combo is cleared. g_Current_ctb receives the same names again on every load.
        cmbPlotStyle.Items.Clear()

        For Each item As String In stylePaths
            If Not Directory.Exists(item) Then Continue For
            Dim folder As New DirectoryInfo(item)
            Dim ctbFiles As FileInfo() = folder.GetFiles("*.ctb")
            For Each ctbFile As FileInfo In ctbFiles
                RAP.PublicModule.g_Current_ctb.Add(ctbFile.Name)
                cmbPlotStyle.Items.Add(ctbFile.Name)
            Next

        Next

        ' Needs at least one .ctb file on the style path; with an empty list, selecting index 0
        ' throws ArgumentOutOfRangeException.
        cmbPlotStyle.SelectedIndex = 0


        ' Reads PLOTTERPATH from the active document, so an active document must exist when the
        ' form loads. Folders that do not exist are skipped, as with the style path.
        Dim plotterPaths() As String = RAP.PublicModule.g_ADTApplication.ActiveDocument.GetVariable("PLOTTERPATH").ToString().Split(";")

        PlotType.Items.Clear()

        pc3List = New List(Of String)

        For Each item As String In plotterPaths
            If Not Directory.Exists(item) Then Continue For
            Dim folder As New DirectoryInfo(item)
            Dim pc3Files As FileInfo() = folder.GetFiles("*.pc3")
            For Each pc3File As FileInfo In pc3Files
                pc3List.Add(pc3File.Name)
            Next

        Next

        ' The device list holds this single fixed entry, which is then selected. Its text becomes
        ' g_plotConfigFile in the Excel handler.
        PlotType.Items.Add("IxdeRo PDF Writer")
        PlotType.Text = "IxdeRo PDF Writer"

    End Sub
    Private Sub BrowsePlotPath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowsePlotPath.Click

        ' Picking a source folder also resets the destination box to the same folder.
        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
            RAP.PublicModule.g_PlotPath = FolderBrowserDialog1.SelectedPath
            PlotPath.Text = RAP.PublicModule.g_PlotPath
            PlotDestPath.Text() = RAP.PublicModule.g_PlotPath
        End If

    End Sub
    Private Sub BrowseDestPlotPath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BrowseDestPlotPath.Click

        ' Changes only the destination box and its shared path; the source is left as it was.
        If FolderBrowserDialog1.ShowDialog = DialogResult.OK Then
            RAP.PublicModule.g_PlotDestPath = FolderBrowserDialog1.SelectedPath
            PlotDestPath.Text() = RAP.PublicModule.g_PlotDestPath
        End If

    End Sub
    Private Sub OnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OnClose.Click
        ' Signals through shared state that the dialog was dismissed without plotting;
        ' frmPlot_Load clears this flag again.
        RAP.PublicModule.g_plottingDialogClosed = True
        Me.Close()
    End Sub
    Private Shared Function GetPaperSizeHT() As DataTable

        ' Uses the first sheet and the first row whose Tag column equals FORMAT, in any case. If
        ' there is no such row, indexing formatRow throws.
        Dim formatRows = From r In RAP.PublicModule.ExcelData.Tables(0).Rows.Cast(Of DataRow)
                         Where Convert.ToString(r.Item("Tag")).ToUpper = "FORMAT"
                         Select r

        Dim formatRow = formatRows.FirstOrDefault()
        Dim formatSettings = CStr(formatRow("Settings"))

        ' Rebuilds the shared table on every call and returns that same instance.
        RAP.PublicModule.PaperSizeDT = New DataTable
        RAP.PublicModule.PaperSizeDT.Columns.Add("plan_name")
        RAP.PublicModule.PaperSizeDT.Columns.Add("dwg_name")
        RAP.PublicModule.PaperSizeDT.Columns.Add("paper_size")
        ' Settings holds ";"-separated entries shaped "plan_dwg=size".
        Dim entries = formatSettings.Split(";")

        For Each entry In entries

            ' Example: "P1_D2=A1" gives plan_name "P1", dwg_name "D2" and paper_size "A1". An
            ' entry with no "_" or "=" throws IndexOutOfRangeException, and a trailing ";" yields
            ' an empty entry that does the same.
            Dim planAndDwg = entry.Split("=")(0)
            Dim planName As String = planAndDwg.Split("_")(0)
            Dim DwgName As String = planAndDwg.Split("_")(1)

            Dim row = RAP.PublicModule.PaperSizeDT.NewRow()
            row("plan_name") = planName
            row("dwg_name") = DwgName
            row("paper_size") = entry.Split("=")(1)
            RAP.PublicModule.PaperSizeDT.Rows.Add(row)

        Next

        Return RAP.PublicModule.PaperSizeDT

    End Function

    ''' <summary>
    ''' Plots one drawing from a caller-supplied setting. It then saves those plot values into the
    ''' drawing as a configuration named after the layout, and saves and closes the file.
    ''' </summary>
    Private Sub PlotToFile20feb2023(dir As DirectoryInfo, filename As String, setting As PlotSettingsDto.PlotSetting)
        If _fs IsNot Nothing Then _fs.Close() ' a run stopped by an error left it open
        ' False overwrites the log, so each call starts an empty PlotLog.txt.
        _fs = New StreamWriter(RAP.PublicModule.g_CurrentProjectPath & "\PlotLog.txt", False)
        Dim pdfFileName, drawingName As String
        Dim strMediaName As String


        Dim ObjLayout As IntelliCAD.Layout
        Dim objLay As IntelliCAD.Layout
        Dim dblLayoutHeight, dblLayoutWidth As Double
        Dim numerator As Double
        Dim denominator As Double

        ' A one-element array: the loop body runs once, and each Continue For below simply
        ' abandons this drawing.
        For Each CurrentFile In {dir.FullName + "/" + filename}

            Dim currentFileInfo As New FileInfo(CurrentFile)

            If setting Is Nothing Then
                Continue For
            End If

            'Open the current document
            RAP.PublicModule.g_ActiveModelDocument = RAP.PublicModule.g_ADTApplication2.Documents.Open(CurrentFile, False)
            ' Drops the last four characters of the document name, e.g. "A101.dwg" becomes "A101".
            drawingName = RAP.PublicModule.g_ActiveModelDocument.Name.Substring(0, (RAP.PublicModule.g_ActiveModelDocument.Name.Length - 4))

            ' The check uses "/" and the create uses "\"; on Windows both name the same PDF folder
            ' inside dir.
            If Not Directory.Exists(dir.FullName & "/PDF") Then
                Directory.CreateDirectory(dir.FullName & "\PDF")
            End If

            ' Example: dir "C:\Jobs\P1" and drawing "A101" give "C:/Jobs/P1/PDF/A101.pdf". This
            ' forward-slash path is what goes to the registry below.
            pdfFileName = (dir.FullName & "/PDF/" & drawingName).Replace("\", "/")
            pdfFileName = pdfFileName & ".pdf"

            'set layout
            With setting

                ' "model", in any case, plots the model space layout; any other value must name a
                ' paper layout.
                If .layout_name.ToLower = "model" Then

                    RAP.PublicModule.g_ActiveModelDocument.ActiveSpace = IntelliCAD.PMSpace.vicModelSpace
                    objLay = RAP.PublicModule.g_ActiveModelDocument.ModelSpace.Layout
                Else

                    ' Switches to paper space before the layout search. Any failure from setting
                    ' MSpace here is ignored.
                    If RAP.PublicModule.g_ActiveModelDocument.ActiveSpace = IntelliCAD.PMSpace.vicModelSpace Then
                        RAP.PublicModule.g_ActiveModelDocument.ActiveSpace = IntelliCAD.PMSpace.vicPaperSpace

                        Try
                            RAP.PublicModule.g_ActiveModelDocument.MSpace = False
                        Catch ex As Exception

                        End Try

                    End If

                    Dim layoutFound As Boolean = False
                    ' Case-insensitive match. objLay keeps the matched layout after Exit For and
                    ' is used as the plot layout.
                    For Each objLay In RAP.PublicModule.g_ActiveModelDocument.Layouts

                        If (objLay.Name.ToLower = .layout_name.ToLower) Then
                            layoutFound = True
                            Exit For

                        End If

                    Next
                    ' A drawing without the named layout is reported and closed unplotted.
                    If Not layoutFound Then
                        MsgBox("Layout " & .layout_name & " missing in " & currentFileInfo.Name)
                        RAP.PublicModule.g_ActiveModelDocument.Close(False)
                        Continue For
                    End If

                    ' Makes the found layout current and leaves viewport model space, so the
                    ' layout itself is plotted.
                    RAP.PublicModule.g_ActiveModelDocument.ActiveLayout = objLay
                    RAP.PublicModule.g_ActiveModelDocument.MSpace = False

                End If

            End With

            'Get the object of the Layout

            ObjLayout = objLay

            With setting

                ' "extend", "extends" and "extents" all mean extents. A value matching none of the
                ' three branches leaves the layout's plot type as it was.
                If .plot_area.ToLower = "extend" Or .plot_area.ToLower = "extends" Or .plot_area.ToLower = "extents" Then
                    ObjLayout.PlotType = IntelliCAD.IcPlotType.vicExtents
                ElseIf .plot_area.ToLower = "layout" Then
                    ObjLayout.PlotType = IntelliCAD.IcPlotType.vicLayout
                ElseIf .plot_area.ToLower = "window" Then

                    ObjLayout.PlotType = IntelliCAD.IcPlotType.vicWindow

                    ' plot_window is "x1,y1;x2,y2". For example, "0,0;420,297" gives corners (0,0)
                    ' and (420,297).
                    Dim pwin() As String = .plot_window.Split(";")
                    Dim pwin1() As String = pwin(0).Split(",")
                    Dim pwin2() As String = pwin(1).Split(",")

                    Dim x1 As Double = Convert.ToDouble(pwin1(0))
                    Dim y1 As Double = Convert.ToDouble(pwin1(1))

                    Dim x2 As Double = Convert.ToDouble(pwin2(0))
                    Dim y2 As Double = Convert.ToDouble(pwin2(1))

                    Dim Pt1 As IntelliCAD.Point = New IntelliCAD.Point
                    Pt1.x = x1
                    Pt1.y = y1

                    Dim Pt2 As IntelliCAD.Point = New IntelliCAD.Point
                    Pt2.x = x2
                    Pt2.y = y2

                    ObjLayout.SetWindowToPlot(Pt1, Pt2)


                End If

                ' Centered plots get a zero origin. Otherwise plot_offset "x,y", e.g. "10,5",
                ' becomes the origin (10,5).
                If .center_on_page Then
                    Dim pt0 As New IntelliCAD.Point
                    pt0.x = 0.0
                    pt0.y = 0.0
                    ObjLayout.PlotOrigin = pt0
                    ObjLayout.CenterPlot = True
                Else
                    ObjLayout.CenterPlot = False
                    Dim offsets As String = .plot_offset
                    Dim x As Double = Convert.ToDouble(offsets.Split(",")(0))
                    Dim y As Double = Convert.ToDouble(offsets.Split(",")(1))
                    Dim ptoffset As New IntelliCAD.Point
                    ptoffset.x = x
                    ptoffset.y = y
                    ObjLayout.PlotOrigin = ptoffset

                End If

                ' Standard scale is switched on first; only the Case Else branch below turns it
                ' off again for a custom ratio.
                ObjLayout.UseStandardScale = True

                If .fit_plot Then
                    ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vicToFit
                Else


                    ' Scale is "n:d" with whole numbers, e.g. "1:75" gives numerator 1 and
                    ' denominator 75. A value such as "1:2.5" makes Convert.ToInt32 throw.
                    If Not (String.IsNullOrEmpty(.scale)) Then
                        numerator = Convert.ToInt32(.scale.Split(":")(0))
                        denominator = Convert.ToInt32(.scale.Split(":")(1))
                    End If

                    ' The sixteen listed ratios map to built-in scales. Any other text, e.g.
                    ' "1:75", becomes a custom scale from the parsed numbers.
                    Select Case .scale

                        Case "1:1"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_1
                        Case "1:2"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_2
                        Case "1:4"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_4
                        Case "1:8"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_8
                        Case "1:10"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_10
                        Case "1:16"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_16
                        Case "1:20"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_20
                        Case "1:30"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_30
                        Case "1:40"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_40
                        Case "1:50"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_50
                        Case "1:100"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_100
                        Case "2:1"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic2_1
                        Case "4:1"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic4_1
                        Case "8:1"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic8_1
                        Case "10:1"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic10_1
                        Case "100:1"
                            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic100_1
                        Case Else
                            ObjLayout.UseStandardScale = False
                            ObjLayout.SetCustomScale(numerator, denominator)
                    End Select

                End If

                ObjLayout.PlotWithPlotStyles = True
                ' The style sheet name is taken from the setting as is; this path does not check
                ' it against the .ctb list.
                ObjLayout.StyleSheet = .plot_style

                'change the current plot device
                '09-03-2012 Add Paper size to layout
                strMediaName = "UserDefinedMetric (1682.00 x 1188.00MM)"
                Dim sPaperSz As String

                _fs.WriteLine("getting paper size DataTable")
                Try
                    ' sPaperSz is compared in the media search below, so it must not be Nothing at
                    ' that point.
                    sPaperSz = .paper_size
                Catch ex As Exception

                End Try

                ' The device comes from shared state; the caller overload sets it to the fixed
                ' device name before its loop.
                ObjLayout.ConfigName = RAP.PublicModule.g_plotConfigFile

                Dim mediaNames() As String = ObjLayout.GetCanonicalMediaNames()

                ' The device info is refreshed after ConfigName changes, and before the canonical
                ' names are read for matching.
                ObjLayout.RefreshPlotDeviceInfo()
                Dim canonicalNames As Object = ObjLayout.GetCanonicalMediaNames
                ' Finds the first canonical media whose localized name equals the requested paper
                ' size, ignoring case. With no match, the literal assigned to strMediaName above
                ' is kept.
                For Each canonicalName As String In canonicalNames

                    If ObjLayout.GetLocaleMediaName(canonicalName).ToUpper = sPaperSz.ToUpper Then
                        strMediaName = canonicalName
                        Exit For
                    End If

                Next

                ObjLayout.CanonicalMediaName = strMediaName

                ' The paper size is read after the media is set. Example: landscape with a paper
                ' 297 wide and 420 tall falls to the Else branch and rotates 90 degrees; portrait
                ' on the same paper stays at 0.
                ObjLayout.GetPaperSize(dblLayoutWidth, dblLayoutHeight)

                'Plot Rotation 0 for landscape 90 for portrait
                If .orientation.ToLower = "landscape" Then
                    If dblLayoutWidth > dblLayoutHeight Then
                        ObjLayout.PlotRotation = IntelliCAD.IcPlotRotation.vic0degrees
                    Else
                        ObjLayout.PlotRotation = IntelliCAD.IcPlotRotation.vic90degrees
                    End If
                Else
                    If dblLayoutWidth > dblLayoutHeight Then
                        ObjLayout.PlotRotation = IntelliCAD.IcPlotRotation.vic90degrees
                    Else
                        ObjLayout.PlotRotation = IntelliCAD.IcPlotRotation.vic0degrees
                    End If
                End If

            End With

            'Get the object of PlotManager
            Dim ObjPlotManager As IntelliCAD.PlotManager = RAP.PublicModule.g_ADTApplication2.PlotManager
            _fs.WriteLine("Plotting: " & pdfFileName)

            Try
                ObjPlotManager.NumberOfCopies = 1 ' Before changes 04-02-2013
                ' Limits the plot to the one prepared layout.
                ObjPlotManager.SetLayoutsToPlot(New String() {ObjLayout.Name})

                ' The writer's output target is set through current-user registry values before
                ' printing; BypassSaveAs is written as the string "1".
                WriteValue(Registry.CurrentUser, "SOFTWARE\IxdeRo PDF Writer", "BypassSaveAs", "1")
                WriteValue(Registry.CurrentUser, "SOFTWARE\IxdeRo PDF Writer", "OutputFile", pdfFileName)

                ' Removes a PDF left by an earlier run at the same path. A failed delete is
                ' ignored and plotting continues.
                If System.IO.File.Exists(pdfFileName) Then
                    Try
                        System.IO.File.Delete(pdfFileName)
                    Catch ex As Exception

                    End Try
                End If

                ' Ends every running process whose name exactly equals either of the two listed
                ' names before printing.
                Dim AllProcess As Process()
                AllProcess = System.Diagnostics.Process.GetProcesses()

                For Each p As Process In AllProcess
                    If p.ProcessName = "Acrobat" Then
                        p.Kill()
                    End If

                    If p.ProcessName = "AcroRd32" Then
                        p.Kill()
                    End If
                Next

                ObjPlotManager.PrintToDevice()


                Dim objplotsetting As IntelliCAD.PlotConfiguration
                Dim plotsettingfound As Boolean
                ' Looks for a stored plot configuration with the layout's name, ignoring case, and
                ' adds one if none exists.
                For Each objplotsetting In RAP.PublicModule.g_ActiveModelDocument.PlotConfigurations
                    If objplotsetting.Name.ToLower = ObjLayout.Name.ToLower Then
                        plotsettingfound = True
                        Exit For
                    End If
                Next

                Dim NewPlotsetting As IntelliCAD.PlotConfiguration

                If plotsettingfound Then
                    NewPlotsetting = objplotsetting
                Else

                    NewPlotsetting = RAP.PublicModule.g_ActiveModelDocument.PlotConfigurations.Add(ObjLayout.Name)

                End If

                ' The stored configuration gets the same device, media and rotation as the printed
                ' layout.
                NewPlotsetting.ConfigName = RAP.PublicModule.g_plotConfigFile
                NewPlotsetting.RefreshPlotDeviceInfo()
                NewPlotsetting.CanonicalMediaName = strMediaName
                NewPlotsetting.PlotRotation = ObjLayout.PlotRotation

                ' Repeats the layout's area, origin, scale and style rules on the stored
                ' configuration, so any change to the rules above must be made here too.
                With setting

                    If .plot_area.ToLower = "extend" Or .plot_area.ToLower = "extends" Or .plot_area.ToLower = "extents" Then
                        NewPlotsetting.PlotType = IntelliCAD.IcPlotType.vicExtents
                    ElseIf .plot_area.ToLower = "layout" Then
                        NewPlotsetting.PlotType = IntelliCAD.IcPlotType.vicLayout
                    ElseIf .plot_area.ToLower = "window" Then

                        NewPlotsetting.PlotType = IntelliCAD.IcPlotType.vicWindow

                        Dim pwin() As String = .plot_window.Split(";")
                        Dim pwin1() As String = pwin(0).Split(",")
                        Dim pwin2() As String = pwin(1).Split(",")

                        Dim x1 As Double = Convert.ToDouble(pwin1(0))
                        Dim y1 As Double = Convert.ToDouble(pwin1(1))

                        Dim x2 As Double = Convert.ToDouble(pwin2(0))
                        Dim y2 As Double = Convert.ToDouble(pwin2(1))

                        Dim Pt1 As IntelliCAD.Point = New IntelliCAD.Point
                        Pt1.x = x1
                        Pt1.y = y1

                        Dim Pt2 As IntelliCAD.Point = New IntelliCAD.Point
                        Pt2.x = x2
                        Pt2.y = y2

                        NewPlotsetting.SetWindowToPlot(Pt1, Pt2)


                    End If

                    If .center_on_page Then
                        Dim pt0 As New IntelliCAD.Point
                        pt0.x = 0.0
                        pt0.y = 0.0
                        NewPlotsetting.PlotOrigin = pt0
                        NewPlotsetting.CenterPlot = True
                    Else
                        NewPlotsetting.CenterPlot = False
                        Dim offsets As String = .plot_offset
                        Dim x As Double = Convert.ToDouble(offsets.Split(",")(0))
                        Dim y As Double = Convert.ToDouble(offsets.Split(",")(1))
                        Dim ptoffset As New IntelliCAD.Point
                        ptoffset.x = x
                        ptoffset.y = y
                        NewPlotsetting.PlotOrigin = ptoffset

                    End If


                    NewPlotsetting.UseStandardScale = True

                    If .fit_plot Then

                        NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vicToFit

                    Else

                        If Not (String.IsNullOrEmpty(.scale)) Then
                            numerator = Convert.ToInt32(.scale.Split(":")(0))
                            denominator = Convert.ToInt32(.scale.Split(":")(1))
                        End If

                        Select Case .scale
                            Case "1:1"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_1
                            Case "1:2"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_2
                            Case "1:4"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_4
                            Case "1:8"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_8
                            Case "1:10"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_10
                            Case "1:16"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_16
                            Case "1:20"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_20
                            Case "1:30"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_30
                            Case "1:40"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_40
                            Case "1:50"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_50
                            Case "1:100"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic1_100
                            Case "2:1"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic2_1
                            Case "4:1"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic4_1
                            Case "8:1"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic8_1
                            Case "10:1"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic10_1
                            Case "100:1"
                                NewPlotsetting.StandardScale = IntelliCAD.IcPlotScale.vic100_1
                            Case Else
                                NewPlotsetting.UseStandardScale = False
                                NewPlotsetting.SetCustomScale(numerator, denominator)
                        End Select
                    End If

                    NewPlotsetting.PlotWithPlotStyles = True
                    NewPlotsetting.StyleSheet = .plot_style
                End With

            Catch ex As Exception
                ' Any failure from print setup, printing or the configuration write-back is shown
                ' in a message box, and the drawing is still saved and closed below.
                MsgBox(ex.Message)

            End Try
            ' FILEDIA is set to 1 before saving, so the saved drawing keeps that value.
            RAP.PublicModule.g_ActiveModelDocument.SetVariable("FILEDIA", 1)
            ' Saving keeps the stored plot configuration in the drawing.
            RAP.PublicModule.g_ActiveModelDocument.Save()
            RAP.PublicModule.g_ActiveModelDocument.Close(True, "")

        Next

        ' Closes the log after the single drawing; the next call reopens it in overwrite mode.
        _fs.Close()
    End Sub

    ''' <summary>
    ''' Plots every .dwg in dir's Ritdef folder that has a matching workbook row, with fixed
    ''' extents, centered, 1:1 settings and no stored configuration.
    ''' </summary>
    Private Sub PlotToFile14aug2022(dir As DirectoryInfo)

        If _fs IsNot Nothing Then _fs.Close() ' a run stopped by an error left it open
        _fs = New StreamWriter(RAP.PublicModule.g_CurrentProjectPath & "\PlotLog.txt", False)

        ' Only the top level of Ritdef is searched.
        Dim Files() As String = Directory.GetFiles(dir.FullName + "\Ritdef", "*.dwg")
        Dim pdfFileName, drawingName As String

        Dim ObjLayout As IntelliCAD.Layout
        Dim dblLayoutHeight, dblLayoutWidth As Double

        For Each CurrentFile In Files

            Dim currentFileInfo As New FileInfo(CurrentFile)
            ' Matches the file name up to its first dot against the second sheet's file-name
            ' column, ignoring case. For example, "A101.dwg" and "A101.rev.dwg" both look for
            ' "A101".
            Dim setting = (From r In RAP.PublicModule.ExcelData.Tables(1).Rows.Cast(Of DataRow)
                     Where Convert.ToString(r.Item("Summery of file name RDF and PDF")).ToUpper = currentFileInfo.Name.Split(".")(0).ToUpper
                     Select r).FirstOrDefault()

            ' Files with no workbook row are skipped before they are opened.
            If setting Is Nothing Then
                Continue For
            End If

            ' The shared stop flag is checked before each drawing is opened, and it ends the whole
            ' folder.
            If RAP.PublicModule.g_StopPlotting Then
                Exit For
            End If

            'Open the current document
            RAP.PublicModule.g_ActiveModelDocument = RAP.PublicModule.g_ADTApplication2.Documents.Open(CurrentFile, False)
            drawingName = RAP.PublicModule.g_ActiveModelDocument.Name.Substring(0, (RAP.PublicModule.g_ActiveModelDocument.Name.Length - 4))

            ' The PDF folder is created next to Ritdef, in dir itself.
            If Not Directory.Exists(dir.FullName & "/PDF") Then
                Directory.CreateDirectory(dir.FullName & "\PDF")
            End If

            pdfFileName = (dir.FullName & "/PDF/" & drawingName).Replace("\", "/")
            pdfFileName = pdfFileName & ".pdf"

            'Get the object of the Layout
            If RAP.PublicModule.g_ActiveModelDocument.ActiveSpace = IntelliCAD.PMSpace.vicModelSpace Then
                ' Only a drawing currently in model space is switched; one already in paper space
                ' is left as it is.
                RAP.PublicModule.g_ActiveModelDocument.ActiveSpace = IntelliCAD.PMSpace.vicPaperSpace
                RAP.PublicModule.g_ActiveModelDocument.MSpace = False
            End If

            ' Always plots the paper space layout, whatever layout names the drawing has.
            ObjLayout = RAP.PublicModule.g_ActiveModelDocument.PaperSpace.Layout

            'Set the Paper setup
            ObjLayout.PlotType = IntelliCAD.IcPlotType.vicExtents
            ' Extents, centered and the built-in 1:1 scale apply to every drawing in this path.
            ObjLayout.CenterPlot = True
            ObjLayout.StandardScale = IntelliCAD.IcPlotScale.vic1_1
            ObjLayout.PlotWithPlotStyles = True


            ' Style and paper size are looked up by the document name minus its last four
            ' characters. A missing row gives the fallback literals in the lookup functions.
            Dim PlotStyle = GetPlotStyleFormatDrawingName(drawingName)
            ObjLayout.StyleSheet = PlotStyle
            'change the current plot device
            'Add Paper size to layout
            Dim strMediaName As String = "UserDefinedMetric (1682.00 x 1188.00MM)"
            Dim sPaperSz As String

            _fs.WriteLine("getting paper size DataTable")
            Try
                ' Any failure in the lookup is ignored.
                sPaperSz = GetPaperSizeFormatDrawingName(drawingName)
            Catch ex As Exception

            End Try

            ' This path always sets the fixed device name and does not use g_plotConfigFile.
            ObjLayout.ConfigName = "IxdeRo PDF Writer"

            Dim mediaNames() As String = ObjLayout.GetCanonicalMediaNames()

            ObjLayout.RefreshPlotDeviceInfo()
            Dim canonicalNames As Object = ObjLayout.GetCanonicalMediaNames
            For Each canonicalName As String In canonicalNames

                ' The same media search as in the caller-driven routine. A paper name that matches
                ' nothing keeps the literal assigned to strMediaName above.
                If ObjLayout.GetLocaleMediaName(canonicalName).ToUpper = sPaperSz.ToUpper Then
                    strMediaName = canonicalName
                    Exit For
                End If

            Next

            ObjLayout.CanonicalMediaName = strMediaName

            ObjLayout.GetPaperSize(dblLayoutWidth, dblLayoutHeight)

            'Plot Rotation 0 for landscape 90 for portrait

            If dblLayoutWidth > dblLayoutHeight Then
                ' With no orientation in the workbook, rotation follows the paper shape alone:
                ' wider than tall gives 0 degrees, otherwise 90.
                ObjLayout.PlotRotation = IntelliCAD.IcPlotRotation.vic0degrees
            Else
                ObjLayout.PlotRotation = IntelliCAD.IcPlotRotation.vic90degrees
            End If


            'Get the object of PlotManager
            Dim ObjPlotManager As IntelliCAD.PlotManager = RAP.PublicModule.g_ADTApplication2.PlotManager
            _fs.WriteLine("Plotting: " & pdfFileName)
            'Plot the DWG to PDF
            Try
                ObjPlotManager.NumberOfCopies = 1 ' Before changes 04-02-2013
                ObjPlotManager.SetLayoutsToPlot(New String() {ObjLayout.Name})

                ' Output file and save-as bypass go to the registry just as in the caller-driven
                ' routine.
                WriteValue(Registry.CurrentUser, "SOFTWARE\IxdeRo PDF Writer", "BypassSaveAs", "1")
                WriteValue(Registry.CurrentUser, "SOFTWARE\IxdeRo PDF Writer", "OutputFile", pdfFileName)

                If System.IO.File.Exists(pdfFileName) Then
                    Try
                        System.IO.File.Delete(pdfFileName)
                    Catch ex As Exception

                    End Try
                End If

                ' No processes are ended before printing in this path.
                ObjPlotManager.PrintToDevice()

            Catch ex As Exception
                MsgBox(ex.Message)

            End Try
            RAP.PublicModule.g_ActiveModelDocument.SetVariable("FILEDIA", 1)
            ' Closes with the save flag set but without a separate Save call.
            RAP.PublicModule.g_ActiveModelDocument.Close(True, "")

        Next

        _fs.Close()
    End Sub

    ''' <summary>
    ''' CreateSubKey opens the key, or creates it when it is missing, under regGroup.
    ''' </summary>
    Public Shared Sub WriteValue(ByVal regGroup As RegistryKey, ByVal subKey As String, ByVal KeyName As String, ByVal Value As Object)
        Dim regKey As RegistryKey
        regKey = regGroup.CreateSubKey(subKey)
        ' Returns without writing when the key cannot be obtained as Nothing.
        If regKey Is Nothing Then Return
        Try
            ' Any error while writing the value is swallowed, so the caller cannot tell whether
            ' the write succeeded.
            regKey.SetValue(KeyName, Value)
            regKey.Close()
        Catch
        End Try
    End Sub

    Private Sub BeginPlotHandler(ByVal n As String)
    End Sub

    Private Function GetModelDrawingName(ByVal cDwgFileName As String) As String

        Dim DrawingName As String
        ' Returns the "Summery of file name" cell of the first second-sheet row matching
        ' cDwgFileName, ignoring case. With no match, indexing fileRow throws.
        Dim fileRow = (From r In RAP.PublicModule.ExcelData.Tables(1).Rows.Cast(Of DataRow)
                  Where Convert.ToString(r.Item("Summery of file name RDF and PDF")).ToUpper = cDwgFileName.ToUpper
                  Select r).FirstOrDefault()

        DrawingName = fileRow("Summery of file name")

        Return DrawingName

    End Function
    Private Function GetPaperSizeFormatDrawingName(ByVal cDwgFileName As String) As String

        Dim paperSize As String
        ' Case-insensitive match on the second sheet's file-name column; the first matching row
        ' wins.
        Dim fileRow = (From r In RAP.PublicModule.ExcelData.Tables(1).Rows.Cast(Of DataRow)
                 Where Convert.ToString(r.Item("Summery of file name RDF and PDF")).ToUpper = cDwgFileName.ToUpper
                 Select r).FirstOrDefault()

        ' No row gives the fallback literal; a row with an empty or DBNull cell gives an empty
        ' string.
        If fileRow Is Nothing Then

            paperSize = "A1x2x2"

        Else

            paperSize = Convert.ToString(fileRow("PaperSize"))

        End If


        Return paperSize

    End Function
    Private Function GetPlotStyleFormatDrawingName(ByVal cDwgFileName As String) As String

        Dim PlotStyle As String
        ' Same lookup as for the paper size, reading the PlotStyle column instead.
        Dim fileRow = (From r In RAP.PublicModule.ExcelData.Tables(1).Rows.Cast(Of DataRow)
                 Where Convert.ToString(r.Item("Summery of file name RDF and PDF")).ToUpper = cDwgFileName.ToUpper
                 Select r).FirstOrDefault()

        If fileRow Is Nothing Then

            ' Without a workbook row the style falls back to acad.ctb.
            PlotStyle = "acad.ctb"

        Else

            PlotStyle = Convert.ToString(fileRow("PlotStyle"))

        End If

        Return PlotStyle

    End Function

    Private Function ValidatePlotStyle() As Boolean
        ' Collects the distinct PlotStyle values of the second sheet; DBNull cells become empty
        ' strings.
        Dim plotstyles = (From r In RAP.PublicModule.ExcelData.Tables(1).Rows.Cast(Of DataRow) Select Convert.ToString(r.Item("PlotStyle"))).Distinct().ToArray()

        For Each plotStyle In plotstyles
            ' Rows with an empty style are not checked; the per-folder routine's lookup then
            ' passes an empty style name to the layout.
            If String.IsNullOrEmpty(plotStyle) Then Continue For

            ' Items.Contains compares strings exactly, so a workbook value must match a .ctb file
            ' name in case as well as spelling.
            Dim found = cmbPlotStyle.Items.Contains(plotStyle)

            If Not found Then Return False

        Next

        Return True
    End Function

    ''' <summary>
    ''' Scans paper space for block references whose name equals the TITLE_BLOCK key in g_IniKeys.
    ''' It returns the text of the first attribute tagged "format", in any case, or the fallback
    ''' literal when none is found.
    ''' </summary>
    Private Function GetPaperSize() As String

        Dim paperSize As String = "A1x2x2"
        Dim objEntity As IntelliCAD.Entity
        Dim objBlkInsert As IntelliCAD.BlockInsert
        Dim objAttribute As IntelliCAD.Attribute

        For Each objEntity In RAP.PublicModule.g_ActiveModelDocument.PaperSpace
            ' Only entities of object name AcDbBlockReference are cast to BlockInsert and checked.
            If (objEntity.ObjectName = "AcDbBlockReference") Then
                objBlkInsert = CType(objEntity, IntelliCAD.BlockInsert)


                If objBlkInsert.Name = RAP.PublicModule.g_IniKeys("TITLE_BLOCK") Then
                    If objBlkInsert.HasAttributes Then

                        For Each objAttribute In objBlkInsert.GetAttributes()

                            If (objAttribute.TagString.ToLower = "format") Then
                                Return objAttribute.TextString
                            End If

                        Next

                    End If
                End If
            End If
        Next

        Return paperSize

    End Function

    Private Sub PlotType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PlotType.SelectedIndexChanged

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

    Private Sub PlotPath_TextChanged(sender As Object, e As EventArgs) Handles PlotPath.TextChanged

    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub pBrowse_Click(sender As Object, e As EventArgs) Handles pBrowse.Click
        ' Restricts the picker to .xlsx files and clears any earlier file name.
        gOpenFileDialog.Filter = "Excel File (*.xlsx) |*.xlsx"
        gOpenFileDialog.FileName = ""
        If gOpenFileDialog.ShowDialog = DialogResult.OK Then
            ' The shared file name is stored before validation and stays set even when the checks
            ' below reject the file.
            RAP.PublicModule.g_ExcelFileName = gOpenFileDialog.FileName
            XlPath.Text() = RAP.PublicModule.g_ExcelFileName

            Dim objFile As FileInfo = New FileInfo(RAP.PublicModule.g_ExcelFileName)

            ' A file held open by another process is rejected before it is read.
            If IsFileLocked(objFile) Then
                XlPath.Text = String.Empty
                MessageBox.Show("Selected Excel file is in use by another process")
                Exit Sub
            End If

            Dim xlData = ExcelClass_Plugin.ReadAsDataTable(XlPath.Text)

            ' The workbook must produce exactly two tables; the per-file lookups all read the
            ' second one.
            If xlData.Tables.Count <> 2 Then
                XlPath.Text = String.Empty
                MessageBox.Show("Please select valid Excel")
                Exit Sub
            End If

            ' The three column checks cover every column name the second-sheet lookups read, apart
            ' from "Summery of file name".
            If Not xlData.Tables(1).Columns.Contains("PlotStyle") Then
                XlPath.Text = String.Empty
                MessageBox.Show("PlotStyle column is missing, Please select valid Excel")
                Exit Sub
            End If

            If Not xlData.Tables(1).Columns.Contains("PaperSize") Then
                XlPath.Text = String.Empty
                MessageBox.Show("PaperSize column is missing, Please select valid Excel")
                Exit Sub
            End If

            If Not xlData.Tables(1).Columns.Contains("Summery of file name RDF and PDF") Then
                XlPath.Text = String.Empty
                MessageBox.Show("Summery of file name RDF and PDF column is missing, Please select valid Excel")
                Exit Sub
            End If

            ' Only a workbook that passes every check leaves its path in XlPath.
            XlPath.Text = RAP.PublicModule.g_ExcelFileName
        End If
    End Sub

    ''' <summary>
    ''' Opening with FileShare.None fails whenever another handle is open. Any other failure, such
    ''' as a missing file or denied access, is also reported as locked.
    ''' </summary>
    Function IsFileLocked(ByVal f As FileInfo) As Boolean

        Try
            ' The stream is closed at once; the open only tests for exclusive access.
            Dim S As System.IO.FileStream = f.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            S.Close()
            Return False

        Catch ex As Exception

            Return True

        End Try

    End Function
End Class

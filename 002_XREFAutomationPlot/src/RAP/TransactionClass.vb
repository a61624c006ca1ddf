' Builds plotting sheets in IntelliCAD from a workbook and a set of drawing files, and writes
' progress to a shared log. StartTrans must run first, since it opens the log `_fs` and loads the
' workbook into ExcelData, and every later step reads one or both of them. AttachDwgAndDel06No2021
' creates a sheet drawing from a template, attaches the model, coordinate, module and key plan
' drawings as external references, zooms to the scale and saves the sheet. It leaves the key plan
' name in `_keyPlandwg` for CallUpdateLayers. CallUpdateAttribute fills the title block through
' LISP calls and keeps the date, revision and status that CallUpdateAttributeRev later writes into
' the revision block.
Imports System.Text
Imports IntelliCAD
Imports System.IO

Namespace RAP
Public Class TransactionClass
    Shared _fs As StreamWriter
    Shared _dwgFiles As New Hashtable
    ''' <summary>
    ''' Key plan drawing name without its extension. AttachDwgAndDel06No2021 sets it, and
    ''' CallUpdateLayers reads it to pick out the key plan's xref layers.
    ''' </summary>
    Shared _keyPlandwg As String
    ''' <summary>
    ''' Revision text and drawing status come from the workbook's REV and RITN_STATUS values in
    ''' CallUpdateAttribute. CallUpdateAttributeRev reads them later, so they carry over from one
    ''' call to the next.
    ''' </summary>
    Shared _revText As String
    Shared _andravs As String
    Shared _callCount As Integer = 0

    Public Shared Sub StartTrans(ByVal xlfile As String)
        ' The 14-digit timestamp gives each run started in a different second its own log file.
        ' Append is False, so a file with the same name is overwritten. The log stays open for the
        ' methods called after this one, and each line is written at once.
        _fs = New StreamWriter(g_CurrentProjectPath + "\" + "ErrorLog" + DateTime.Now.ToString("yyyyMMddHHmmss") + ".txt", False) With {.AutoFlush = True}

        Try
            _fs.WriteLine("Excel Started, Opened Workbook")
            ' ExcelData is shared with the other methods, which read its first table through the
            ' Tag, Value and Settings columns.
            ExcelData = ExcelClass_Plugin.ReadAsDataTable(xlfile)
        Catch ex As Exception
            MsgBox(ex.Message)
            _fs.WriteLine("Error in opening excel and excel workbook")
        End Try
        Try
        Catch ex As Exception
            MsgBox("Error in Attach : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the FORMAT row's Settings text into a table of plan name, drawing name and paper size.
    ''' It also stores that table in PaperSizeDT.
    ''' </summary>
    Private Shared Function GetPaperSizeHT() As DataTable
        ' FirstOrDefault gives Nothing when no row is tagged FORMAT, and the index on the next
        ' line then throws, so the workbook needs that row.
        Dim formatDR As DataRow = (From row As DataRow In ExcelData.Tables(0).Rows
                                  Where Convert.ToString(row("Tag")).ToUpper = "FORMAT").FirstOrDefault

        Dim formatSettings As String = formatDR("Settings")
        PaperSizeDT = New DataTable
        PaperSizeDT.Columns.Add("plan_name")
        PaperSizeDT.Columns.Add("dwg_name")
        PaperSizeDT.Columns.Add("paper_size")
        ' Example: "A01_DEL1=A1;A02_DEL2=A3" gives two rows, ("A01", "DEL1", "A1") and ("A02",
        ' "DEL2", "A3").
        Dim paperList = formatSettings.Split(";")
        For Each paperSize As String In paperList
            Dim paper = paperSize.Split("=")
            ' Each entry needs both "_" and "=", otherwise the indexing throws. An empty entry
            ' left by a trailing ";" fails in the same way.
            Dim planName As String = paper(0).Split("_")(0)
            Dim dwgName As String = paper(0).Split("_")(1)

            Dim dtrow As DataRow = PaperSizeDT.NewRow
            dtrow("plan_name") = planName
            dtrow("dwg_name") = dwgName
            dtrow("paper_size") = paper(1)
            PaperSizeDT.Rows.Add(dtrow)
        Next
        Return PaperSizeDT
    End Function

    ''' <summary>
    ''' Returns the text of the first "format" attribute (tag matched in any case) on a paper space
    ''' block whose name is the TITLE_BLOCK key. If no such attribute is found, it returns "A1x2x2".
    ''' </summary>
    Private Shared Function GetPaperSize() As String
        Dim plansize As String = "A1x2x2"
        For Each ent As Entity In g_ActiveModelDocument.PaperSpace
            If ent.ObjectName = "AcDbBlockReference" Then
                Dim br As BlockInsert = CType(ent, BlockInsert)
                If br.Name = g_IniKeys("TITLE_BLOCK") Then
                    If Not br.HasAttributes Then

                    Else
                        For Each att As IntelliCAD.Attribute In br.GetAttributes()
                            If att.TagString.ToLower = "format" Then
                                Return att.TextString
                            End If
                        Next
                    End If
                End If
            End If
        Next
        Return plansize
    End Function

    ''' <summary>
    ''' Creates the sheet deldwg from template tFile and saves it under a "Ritdef" folder. It
    ''' reopens the file, attaches the other drawings as xrefs, renames the layout and zooms to
    ''' scale scf. It then unloads the coordinate and module xrefs, saves and closes.
    ''' </summary>
    Public Shared Sub AttachDwgAndDel06No2021(ByVal modeldwg As String, ByVal deldwg As String, ByVal tFile As String, ByVal scf As Double)
        _fs.WriteLine("Entered Main Attach :")
        CloseAllDocuments()
        _fs.WriteLine("closed all the drawings :")
        Dim templateFile As String = g_IniKeys("TEMPLATE_PATH") & tFile
        Dim array_coordpath As String()

        If g_CoordPath <> "" Then
            array_coordpath = g_CoordPath.Split("\")
        End If

        Dim array_modulntpath As String()
        Dim attCoorddwg As String

        Dim array_keyplanpath As String()
        Dim attModuledwg As String
        Dim attKeyPlandwg As String
        If g_ModulntPath <> "" Then
            array_modulntpath = g_ModulntPath.Split("\")
        End If

        ' A missing key plan path becomes "" so the Split below can run. "" splits into one empty
        ' element, so attKeyPlandwg becomes "" and the key plan is not attached.
        If String.IsNullOrEmpty(g_KeyPlanPath) Then
            g_KeyPlanPath = String.Empty
        End If
        array_keyplanpath = g_KeyPlanPath.Split("\")
        g_ActiveModelDocument = g_ADTApplication.Documents.Add(templateFile)
        _fs.WriteLine("Created New Drawing using Template From :" & templateFile)

        Dim attCoordXref As ExternalReference
        Dim attModuleXref As ExternalReference
        Dim destDirectoryInfo As New DirectoryInfo(g_ModelPath)
        ' The folder sits beside the model folder, so a model path of "P:\Proj\Model" gives
        ' "P:\Proj\Ritdef".
        Dim destDir As DirectoryInfo = New DirectoryInfo(destDirectoryInfo.Parent.FullName + "\Ritdef")

        Try
            If Not destDir.Exists Then
                destDir.Create()
                _fs.WriteLine("Created Directory :" & destDir.FullName)
            End If
            g_ActiveModelDocument.SaveAs(destDir.FullName + "\" & deldwg & ".dwg", FileVersions.vicVersionR2007)
            _fs.WriteLine("Save As :" & destDir.FullName + "\" & deldwg & ".dwg")
        Catch ex As Exception
            MsgBox("Error in SaveAs Model Drawing :" & ex.Message)
            _fs.WriteLine("Error in Save As :" & destDir.FullName + "\" & deldwg & ".dwg")
            _fs.WriteLine(ex.Message)
            If ex.InnerException IsNot Nothing Then _fs.WriteLine(ex.InnerException.Message)
        End Try

        ' The sheet is closed and reopened from its saved path. If the open fails, the sub exits
        ' before anything is attached and "Exit Main Attach:" is never logged.
        g_ActiveModelDocument.Close()
        g_ActiveModelDocument = Nothing
        Try
            g_ActiveModelDocument = g_ADTApplication.Documents.Open(destDir.FullName & "\" & deldwg & ".dwg", False)
            _fs.WriteLine("Opened : " & destDir.FullName & "\" & deldwg & ".dwg")
        Catch ex As Exception
            MsgBox("Error in Open Saved Model Drawing :" & ex.Message)
            _fs.WriteLine("Error in Opening : " & destDir.FullName & "\" & deldwg & ".dwg")
            _fs.WriteLine(ex.Message)
            If ex.InnerException IsNot Nothing Then _fs.WriteLine(ex.InnerException.Message)
            Exit Sub
        End Try

        If g_CoordPath <> "" Then
            ' Takes the last path segment, which is the file name with its extension.
            attCoorddwg = array_coordpath(array_coordpath.Length - 1)
        End If

        If g_ModulntPath <> "" Then
            attModuledwg = array_modulntpath(array_modulntpath.Length - 1)
        End If

        attKeyPlandwg = array_keyplanpath(array_keyplanpath.Length - 1)

        ' Keeps the current TILEMODE in the LISP variable restoretile.
        g_ActiveModelDocument.SendCommand("(setq restoretile (Getvar " & Chr(34) & "TILEMODE" & Chr(34) & ")) ")
        g_ActiveModelDocument.SetVariable("ANNOALLVISIBLE", 1)
        ' Model space stays active while the model, coordinate and module xrefs are attached.
        g_ActiveModelDocument.SetVariable("TILEMODE", 1)

        Try
            Dim objIptPt As New IntelliCAD.Point
            objIptPt.x = 0
            objIptPt.y = 0
            objIptPt.z = 0
            ' Each xref goes in at the origin with scale 1 and rotation 0. The model xref takes
            ' modeldwg as its block name.
            g_ActiveModelDocument.ModelSpace.AttachExternalReference(g_ModelPath + "\" + modeldwg & ".dwg", modeldwg, objIptPt, 1, 1, 1, 0, True)
            _fs.WriteLine("Attached Model Drawing : fullpath :" & g_ModelPath + "\" + modeldwg & ".dwg")
            _fs.WriteLine("Attached Model Drawing : filename :" & modeldwg)
        Catch ex As Exception
            MsgBox("Error in Attaching Model Drawing :" & ex.Message)
            _fs.WriteLine("Error in Attaching Model Drawing : fullpath :" & g_ModelPath + "\" + modeldwg & ".dwg")
            _fs.WriteLine("Error in Attaching Model Drawing : filename :" & modeldwg)
            _fs.WriteLine(ex.Message)
            If ex.InnerException IsNot Nothing Then _fs.WriteLine(ex.InnerException.Message)
        End Try

        If g_CoordPath <> "" Then
            Try
                Dim objIptPt As New IntelliCAD.Point
                objIptPt.x = 0
                objIptPt.y = 0
                objIptPt.z = 0
                ' The block name is the file name up to its first ".", so "Coord.v2.dwg" gives
                ' "Coord".
                attCoordXref = g_ActiveModelDocument.ModelSpace.AttachExternalReference(g_CoordPath, attCoorddwg.Split(".")(0), objIptPt, 1, 1, 1, 0, True)
                _fs.WriteLine("Attached Coord Drawing : fullpath :" & g_CoordPath)
                _fs.WriteLine("Attached Coord Drawing : filename :" & attCoorddwg.Split(".")(0))
            Catch ex As Exception
                MsgBox("Error in Attaching Coordinates Drawing :" & ex.Message)
                _fs.WriteLine("Error in Attaching Coord Drawing : fullpath :" & g_CoordPath)
                _fs.WriteLine("Error in Attaching Coord Drawing : filename :" & attCoorddwg.Split(".")(0))
                _fs.WriteLine(ex.Message)
                If ex.InnerException IsNot Nothing Then _fs.WriteLine(ex.InnerException.Message)
            End Try
        End If


        If g_ModulntPath <> "" Then
            Try
                Dim objIptPt As New IntelliCAD.Point
                objIptPt.x = 0
                objIptPt.y = 0
                objIptPt.z = 0
                attModuleXref = g_ActiveModelDocument.ModelSpace.AttachExternalReference(g_ModulntPath, attModuledwg.Split(".")(0), objIptPt, 1, 1, 1, 0, True)
                _fs.WriteLine("Attached Modulnt Drawing : fullpath :" & g_ModulntPath)
                _fs.WriteLine("Attached Modulnt Drawing : filename :" & attModuledwg.Split(".")(0))
            Catch ex As Exception
                MsgBox("Error in Attaching Modulnt Drawing :" & ex.Message)
                _fs.WriteLine("Error in Attaching Modulnt Drawing : fullpath :" & g_ModulntPath)
                _fs.WriteLine("Error in Attaching Modulnt Drawing : filename :" & attModuledwg.Split(".")(0))
                _fs.WriteLine(ex.Message)
                If ex.InnerException IsNot Nothing Then _fs.WriteLine(ex.InnerException.Message)
            End Try
        End If

        g_ActiveModelDocument.SetVariable("TILEMODE", 0)

        ' Split always returns at least one element, so this always holds. _keyPlandwg is
        ' overwritten on each call and becomes "" when no key plan path is set.
        If attKeyPlandwg.Split(".").Length <> 0 Then
            _keyPlandwg = attKeyPlandwg.Split(".")(0)
        End If

        If Not String.IsNullOrEmpty(_keyPlandwg) Then
            ' If the file is missing, nothing is attached or logged, yet _keyPlandwg still holds
            ' the name for CallUpdateLayers.
            If File.Exists(g_KeyPlanPath) Then
                Try
                    Dim objIptPt As New IntelliCAD.Point
                    objIptPt.x = 0
                    objIptPt.y = 0
                    objIptPt.z = 0
                    g_ActiveModelDocument.ModelSpace.AttachExternalReference(g_KeyPlanPath, _keyPlandwg, objIptPt, 1, 1, 1, 0, True)
                    _fs.WriteLine("Attached Key Plan Drawing : fullpath :" & g_KeyPlanPath)
                    _fs.WriteLine("Attached Key Plan Drawing : filename :" & _keyPlandwg)
                Catch ex As Exception
                    MsgBox("Error in Attaching Key Plan Drawing :" & ex.Message)
                    _fs.WriteLine("Error in Attaching Key Plan Drawing : fullpath :" & g_KeyPlanPath)
                    _fs.WriteLine("Error in Attaching Key Plan Drawing : filename :" & _keyPlandwg)
                    _fs.WriteLine(ex.Message)
                    If ex.InnerException IsNot Nothing Then _fs.WriteLine(ex.InnerException.Message)
                End Try
            End If
        End If

        g_ActiveModelDocument.SetVariable("ANNOAUTOSCALE", 1)
        ' The layout takes the sheet's name.
        g_ActiveModelDocument.PaperSpace.Layout.Name = deldwg
        Try
            _fs.WriteLine("Attributes updated:")
        Catch ex As Exception
            MsgBox("Error in Attribute update :" & ex.Message)
            _fs.WriteLine("Error in Attribute update :" & ex.Message)
            If ex.InnerException IsNot Nothing Then _fs.WriteLine(ex.InnerException.Message)
        End Try

        ' MSPACE makes the viewport's model space current, so the zooms below act inside the
        ' viewport.
        g_ActiveModelDocument.SendCommand("(command " & Chr(34) & "MSPACE" & Chr(34) & ") ")

        ' Zoom extents runs first to center the drawing, then the scale zoom sets the viewport
        ' scale.
        g_ActiveModelDocument.SendCommand("(command " & Chr(34) & "zoom" & Chr(34) & " " & Chr(34) & "e" & Chr(34) & ") ")
        ' "nxp" zooms relative to paper space units: scf 0.01 sends "0.01xp", which gives 1:100.
        ' The number is written with a decimal point whatever the culture.
        g_ActiveModelDocument.SendCommand("(command " & Chr(34) & "zoom" & Chr(34) & " " & Chr(34) & scf.ToString(Globalization.CultureInfo.InvariantCulture) & "xp" & Chr(34) & ") ")

        If g_CoordPath <> "" Then
            Try
                ' If the attach failed, attCoordXref is Nothing. The exception from this line is
                ' caught and logged under the file name instead.
                g_ActiveModelDocument.Blocks.Item(attCoordXref.Name).Unload()
                _fs.WriteLine("Unloaded Xref " & attCoordXref.Name)
            Catch ex As Exception
                _fs.WriteLine("Error: Unloading Xref " & attCoorddwg.Split(".")(0))
                _fs.WriteLine("Error: Unloading Xref " & ex.Message)
            End Try
        End If


        If g_ModulntPath <> "" Then
            Try
                g_ActiveModelDocument.Blocks.Item(attModuleXref.Name).Unload()
                _fs.WriteLine("Unloaded Xref " & attModuleXref.Name)
            Catch ex As Exception
                _fs.WriteLine("Error: Unloading Xref " & attModuledwg.Split(".")(0))
                _fs.WriteLine("Error: Unloading Xref " & ex.Message)
            End Try
        End If

        g_ActiveModelDocument.Save()
        g_ActiveModelDocument.Close
        _fs.WriteLine("Exit Main Attach:")
    End Sub

    Public Shared Sub AttachFiles()
        _fs.WriteLine("Entered AttachFiles sub")
        Dim dwgValue As ArrayList()
        Dim vValue As String
        For Each de As DictionaryEntry In _dwgFiles
            dwgValue = de.Value

            For Each vValue In dwgValue(0)

            Next


            For Each vValue In dwgValue(1)

            Next

        Next


        _fs.WriteLine("Ends AttachFiles sub")
    End Sub

    ''' <summary>
    ''' Freezes layers in the current drawing that the sheet should not show. Xref layers are named
    ''' "drawing|layer", and the part after "|" decides. It uses the model name, the sheet name's
    ''' last two parts and the scale.
    ''' </summary>
    Public Shared Sub CallUpdateLayers(ModelName As String, DetName As String, scf As Double)
        Dim modelNames As String() = ModelName.Split("_")
        Dim modelName_Prefix As String
        ' ModelName needs at least two "_" parts: "A01_MOD_A1" gives "A01-MOD".
        modelName_Prefix = modelNames(0) & "-" & modelNames(1)

        Dim detNames As String() = DetName.Split("_")
        Dim detName_Prefix As String

        ' The last two parts are joined with nothing between them: "X_DEL_1" gives "DEL1".
        detName_Prefix = detNames(detNames.Length - 2) & detNames(detNames.Length - 1)
        For Each lay As Layer In g_ActiveModelDocument.Layers
            ' Model layers are matched on three exact names after "|". A matching layer without a
            ' "|" would throw on the index.
            If lay.Name.StartsWith(ModelName) Then
                '"A01_MOD_A1_1_100-P------F2-"
                If lay.Name.Split("|")(1).Equals("P------F2-") Then
                    lay.Freeze = True
                End If
                '"A01_MOD_A1_1_100-A-------I-N"
                If lay.Name.Split("|")(1).Equals("A-------I-N") Then
                    lay.Freeze = True
                End If
                '"A01_MOD_A1_1_100-P-------Q--"
                If lay.Name.Split("|")(1).Equals("P-------Q--") Then
                    lay.Freeze = True
                End If
            End If
            ' If _keyPlandwg is "", StartsWith is true for every layer, so every layer comes into
            ' this branch.
            If lay.Name.StartsWith(_keyPlandwg) Then
                ' Freezes every key plan PLAN layer except the one named after this model's
                ' prefix.
                If Not lay.Name.Split("|")(1).Equals(modelName_Prefix) AndAlso lay.Name.Split("|")(1).StartsWith("PLAN") Then
                    lay.Freeze = True
                    _fs.WriteLine("freezed:" & modelName_Prefix & ":" & lay.Name.Split("|")(1))
                ElseIf Not lay.Name.Split("|")(1).Equals(detName_Prefix.ToUpper) AndAlso lay.Name.Split("|")(1).StartsWith("DEL") Then
                    If (Not lay.Name.Split("|")(1).Equals("DEL1_100") AndAlso Not lay.Name.Split("|")(1).Equals("DEL2_100")) Then
                        lay.Freeze = True
                        _fs.WriteLine("freezed:" & detName_Prefix.ToUpper & ":" & lay.Name.Split("|")(1))
                    Else
                        If ((1 / scf = 100) AndAlso detName_Prefix.ToUpper.Equals("DEL1") AndAlso lay.Name.Split("|")(1).Equals("DEL1_100")) Then
                            lay.Freeze = True
                            _fs.WriteLine("freezed:" & detName_Prefix.ToUpper & ":" & lay.Name.Split("|")(1))
                        ElseIf ((1 / scf = 100) AndAlso detName_Prefix.ToUpper.Equals("DEL2") AndAlso lay.Name.Split("|")(1).Equals("DEL2_100")) Then
                            lay.Freeze = True
                            _fs.WriteLine("freezed:" & detName_Prefix.ToUpper & ":" & lay.Name.Split("|")(1))
                        End If
                    End If
                Else
                    ' Other key plan layers keep only the text layer for the current scale. Scale
                    ' 0.01 freezes TEXT50, and 0.02 freezes TEXT100. The comparison of 1/scf is
                    ' exact.
                    If (1 / scf = 100) Then   '1:100
                        If (lay.Name.Split("|")(1).Equals("TEXT50")) Then
                            lay.Freeze = True
                            _fs.WriteLine("freezed::" & lay.Name.Split("|")(1))
                        End If
                    ElseIf (1 / scf = 50) Then   '1:50
                        If (lay.Name.Split("|")(1).Equals("TEXT100")) Then
                            lay.Freeze = True
                            _fs.WriteLine("freezed::" & lay.Name.Split("|")(1))
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets title block attributes directly. The sheet name, today's date, level, height and format
    ''' come from the arguments, and every other tag is looked up by name in the workbook's Tag
    ''' column.
    ''' </summary>
    Public Shared Sub CallUpdateAttribute23Jul2022(ModelName As String, DetName As String, scalefactor As Double, VANINGSPLAN As String, PLUSHOJD As String, papersizeformat As String)

        For Each ent As Entity In g_ActiveModelDocument.PaperSpace
            If ent.ObjectName = "AcDbBlockReference" Then
                Dim br As BlockInsert = CType(ent, BlockInsert)
                If br.Name = g_IniKeys("TITLE_BLOCK") Then
                    If Not br.HasAttributes Then

                    Else

                        For Each att As IntelliCAD.Attribute In br.GetAttributes()

                            If att.TagString.ToUpper = "DOKUMENTNUMMER" Then
                                att.TextString = DetName
                            ElseIf att.TagString.ToUpper = "DATUM" Then
                                att.TextString = DateTime.Now.ToString("yyyy-MM-dd")
                            ElseIf att.TagString.ToUpper = "PLUSHOJD" Then
                                att.TextString = PLUSHOJD
                            ElseIf att.TagString.ToUpper = "VANINGSPLAN" Then
                                att.TextString = VANINGSPLAN
                            ElseIf att.TagString.ToUpper = "FORMAT" Then
                                att.TextString = papersizeformat
                            Else
                                Dim tagdata As Object = (From row As DataRow In ExcelData.Tables(0).Rows
                                                             Where Convert.ToString(row("Tag")).ToUpper = att.TagString.ToUpper).FirstOrDefault
                                If tagdata IsNot Nothing Then
                                    Try
                                        ' Convert.ToString turns a DBNull cell into "", so an
                                        ' empty cell clears the attribute. Any exception is
                                        ' ignored, and the attribute keeps its old text.
                                        att.TextString = If(String.IsNullOrEmpty(Convert.ToString(tagdata("Value"))), String.Empty, Convert.ToString(tagdata("Value")))
                                    Catch ex As Exception

                                    End Try

                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Collects the title block values as tag/value pairs and sends them to the LISP functions in
    ''' Plot.fas. These run in the active drawing. Scale, half scale, sheet number and part text are
    ''' computed from the arguments, and the date is replaced by the model's save date.
    ''' </summary>
    Public Shared Sub CallUpdateAttribute(ModelName As String, DetName As String, scalefactor As Double)
        Dim strAttName As String
        Dim strAttValue As String

        Dim sbCommand As StringBuilder = New StringBuilder()

        Dim strCreateList As String = "(list "

        ' _callCount counts calls for the whole process. Only the first call stores DATUM into
        ' g_DatumRevDate.
        _callCount = _callCount + 1

        ' The title block values of the workbook's Tag/Value rows, keyed by upper-case tag.
        Dim htAttributes As New Hashtable
        For Each row As DataRow In ExcelData.Tables(0).Rows
            ' If a tag appears twice in the workbook, the later row wins.
            htAttributes(Convert.ToString(row("Tag")).ToUpper) = Convert.ToString(row("Value"))
        Next
        ' With scalefactor 0.01, SKALA becomes "1:100" and HALVSKALA becomes "1:200".
        htAttributes("SKALA") = "1:" & 1 / scalefactor
        htAttributes("HALVSKALA") = "1:" & 1 / scalefactor * 2
        htAttributes("RITN_NR") = DetName

        htAttributes("PLANTXT") = ""
        htAttributes("VANTXT") = ""

        ' The sheet's date is the date its model drawing was last saved.
        Dim modelSaveDates As New Hashtable From {{ModelName, File.GetLastWriteTime(g_ModelPath + "\" + ModelName & ".dwg").ToString("yyyy-MM-dd")}}
        Dim detNameParts As String() = DetName.Split("_")
        ' DetName needs at least three "_" parts: "A01_del_1_x" gives DELTXT "DEL 1".
        Dim delvalue As String = detNameParts(1) + " " + detNameParts(2)
        htAttributes("DELTXT") = delvalue.ToUpper

        ' Missing or empty document type and group fall back to fixed defaults.
        If Convert.ToString(htAttributes("DOKUMENTTYP")) = "" Then
            htAttributes("DOKUMENTTYP") = "RITNING"
        End If
        If Convert.ToString(htAttributes("DOKUMENTGRUPP")) = "" Then
            htAttributes("DOKUMENTGRUPP") = "PLANRITNING"
        End If

        ' The workbook's DATUM is kept from the first call only, before DATUM is overwritten
        ' below. Every later sheet then uses the same revision date.
        If _callCount = 1 Then
            g_DatumRevDate = htAttributes("DATUM")
        End If
        _revText = htAttributes("REV")
        _andravs = htAttributes("RITN_STATUS")
        htAttributes("DATUM") = modelSaveDates(ModelName)

        ' Backslashes become "/" so the path can sit inside a LISP string.
        Dim path As String = g_CurrentProjectPath.Replace("\", "/")
        g_ActiveModelDocument.SendCommand("(load " & Chr(34) & path & "/Plot.fas" & Chr(34) & ") ")
        ' Passes "LSU_ST" to updateAttribute before any tag/value pair is sent.
        g_ActiveModelDocument.SendCommand("(updateAttribute " & Chr(34) & "LSU_ST" & Chr(34) & ") ")
        ' Hashtable order is not insertion order, so the pairs go out in no fixed order, each in
        ' its own call.
        For Each attHt As DictionaryEntry In htAttributes
            strAttName = attHt.Key
            strAttValue = attHt.Value

            ' Names and values go between quote characters exactly as they are, so a value that
            ' holds a double quote breaks the LISP expression.
            g_ActiveModelDocument.SendCommand("(updateAttribute " & strCreateList & Chr(34) & strAttName & Chr(34) & " " & Chr(34) & strAttValue & Chr(34) & ")) ")
        Next

        ' updateAttribute1 runs after all pairs are sent. attvallst is then reset to an empty list
        ' so the next sheet starts clean.
        g_ActiveModelDocument.SendCommand("(updateAttribute1) ")
        g_ActiveModelDocument.SendCommand("(setq attvallst(list)) ")
        ' FILEDIA 1 turns file dialogs back on.
        g_ActiveModelDocument.SetVariable("FILEDIA", 1)

    End Sub

    ''' <summary>
    ''' Writes the revision date, text, status and a fixed sign into the "LSU_REV_" block. It uses
    ''' the values saved by CallUpdateAttribute and the functions loaded from Plot.fas, so it must
    ''' run after that method.
    ''' </summary>
    Public Shared Sub CallUpdateAttributeRev()
        _fs.WriteLine("Revision Attributes updated Starts")
        Dim strCreateList As String = "(list "
        ' Clears attvallst first so no pairs from an earlier call remain.
        g_ActiveModelDocument.SendCommand("(setq attvallst(list)) ")
        g_ActiveModelDocument.SendCommand("(updateAttribute " & Chr(34) & "LSU_REV_" & Chr(34) & ") ")
        g_ActiveModelDocument.SendCommand("(updateAttribute " & strCreateList & Chr(34) & "ANDRDAT" & Chr(34) & " " & Chr(34) & g_DatumRevDate & Chr(34) & ")) ")
        g_ActiveModelDocument.SendCommand("(updateAttribute " & strCreateList & Chr(34) & "ANDRBET" & Chr(34) & " " & Chr(34) & _revText & Chr(34) & ")) ")
        g_ActiveModelDocument.SendCommand("(updateAttribute " & strCreateList & Chr(34) & "ANDRAVS" & Chr(34) & " " & Chr(34) & _andravs & Chr(34) & ")) ")
        g_ActiveModelDocument.SendCommand("(updateAttribute " & strCreateList & Chr(34) & "ANDRSIGN" & Chr(34) & " " & Chr(34) & "MI2" & Chr(34) & ")) ")

        g_ActiveModelDocument.SendCommand("(updateAttribute1) ")
        _fs.WriteLine("Revision Attributes updated ends here")
    End Sub

    ''' <summary>
    ''' Closes every open document of g_ADTApplication except the active one, without saving.
    ''' </summary>
    Public Shared Sub CloseAllDocuments()
        If g_ADTApplication.Documents.Count <> 0 Then
            For Each doc As Document In g_ADTApplication.Documents
                If doc.Active = True Then

                Else
                    doc.Close(False)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same as CloseAllDocuments, but for the documents of g_ADTApplication2.
    ''' </summary>
    Public Shared Sub CloseAllDocuments14aug2022()
        If g_ADTApplication2.Documents.Count <> 0 Then
            For Each doc As Document In g_ADTApplication2.Documents
                If doc.Active = True Then

                Else
                    doc.Close(False)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Closes every document of g_ADTApplication2 without saving, including the active one.
    ''' </summary>
    Public Shared Sub CloseAllDocuments15aug2022()
        If g_ADTApplication2.Documents.Count <> 0 Then
            For Each doc As Document In g_ADTApplication2.Documents
                doc.Close(False)
            Next
        End If

    End Sub

End Class
End Namespace

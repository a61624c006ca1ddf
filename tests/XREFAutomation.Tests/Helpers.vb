Imports Control = System.Windows.Forms.Control
Imports System.Threading
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The windowing starts on a thread that runs no test: Mono sends the quit of Application.Exit to
''' that first thread, where it would end the dialogs of a later test.
''' </summary>
<CollectionDefinition("Program")>
Public Class ProgramCollection
    Implements ICollectionFixture(Of WindowingStarted)
End Class

Public Class WindowingStarted
    Public Sub New()
        Dim first As New Thread(Sub() Call New Form().Handle.ToString())
        first.Start()
        first.Join()
    End Sub
End Class

''' <summary>
''' Answers the modal dialogs the program opens during a test, as a user would: a message box is
''' read and confirmed; a file or folder dialog is accepted, with the next given path typed in as
''' the file name.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly paths As Queue(Of String)
    Private ReadOnly answered As New HashSet(Of Form)
    Private ReadOnly timer As Timer

    Public Sub New(ParamArray paths() As String)
        Me.paths = New Queue(Of String)(paths)
        timer = New Timer(AddressOf Look, Nothing, 200, 200)
    End Sub

    Private Sub Look(state As Object)
        Dim open() As Form
        Try
            open = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToArray()
        Catch
            Return
        End Try
        For Each f In open
            SyncLock answered
                If Not answered.Add(f) Then Continue For
            End SyncLock
            f.BeginInvoke(Sub() Answer(f))
        Next
    End Sub

    ''' <summary>A dialog is answered once each time it is shown.</summary>
    Private Sub Answer(f As Form)
        If Not f.Visible Then ' seen just before it closed: it is answered when shown again
            Hidden(f, Nothing)
            Return
        End If
        RemoveHandler f.VisibleChanged, AddressOf Hidden
        AddHandler f.VisibleChanged, AddressOf Hidden
        Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If text IsNot Nothing Then
            SyncLock Messages
                Messages.Add(text.GetValue(f))
            End SyncLock
        ElseIf paths.Count > 0 Then
            Dim name = AllControls(f).OfType(Of ComboBox).FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
            If name IsNot Nothing Then name.Text = paths.Dequeue()
        End If
        CType(f.AcceptButton, Button).PerformClick()
    End Sub

    Private Sub Hidden(f As Object, e As EventArgs)
        SyncLock answered
            If Not CType(f, Form).Visible Then answered.Remove(f)
        End SyncLock
    End Sub

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class

Public Module Make
    ''' <summary>A new empty folder.</summary>
    Public Function Folder(ParamArray parts() As String) As String
        Dim dir = Path.Combine({Path.GetTempPath(), "xref-tests", Guid.NewGuid().ToString("N")}.Concat(parts).ToArray())
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Points the CAD stand-in's search path setting at new folders, one for each file.</summary>
    Public Function SearchPath(setting As String, ParamArray files() As String) As String()
        Dim folders = files.Select(Function(f) Path.GetDirectoryName(Drawing(Path.Combine(Folder(), f)))).ToArray()
        Environment.SetEnvironmentVariable(setting, String.Join(";", folders))
        Return folders
    End Function

    ''' <summary>A drawing in the CAD stand-in's text form, one item a line.</summary>
    Public Function Drawing(file As String, ParamArray lines() As String) As String
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' A workbook: each sheet is its name followed by its rows, cells split by "|". As Excel writes it,
    ''' each cell has its reference and empty cells are left out.
    ''' </summary>
    Public Function Workbook(file As String, ParamArray sheets()() As String) As String
        Using doc = SpreadsheetDocument.Create(file, SpreadsheetDocumentType.Workbook)
            Dim wb = doc.AddWorkbookPart()
            wb.Workbook = New Workbook(New Sheets())
            For i = 0 To sheets.Length - 1
                Dim ws = wb.AddNewPart(Of WorksheetPart)()
                ws.Worksheet = New Worksheet(New SheetData(sheets(i).Skip(1).Select(Function(r, y) New Row(r.Split("|"c).Select(Function(c, x) New Cell() With {.CellReference = ChrW(AscW("A"c) + x) & (y + 1), .DataType = CellValues.String, .CellValue = New CellValue(c)}).Where(Function(c) c.CellValue.Text <> "")))))
                wb.Workbook.Sheets.Append(New Sheet() With {.Id = wb.GetIdOfPart(ws), .SheetId = CUInt(i + 1), .Name = sheets(i)(0)})
            Next
        End Using
        Return file
    End Function

    ''' <summary>Calls a form's event handler as its control would.</summary>
    Public Sub Click(form As Form, handler As String)
        form.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, {Nothing, EventArgs.Empty})
    End Sub

    Public Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function
End Module

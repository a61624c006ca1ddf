' Runs a script file against a set of drawings in a CAD application reached over COM, either from
' this form or from callers passing a drawing list. The paths are held in shared globals
' (g_ScriptPath, g_ScriptFilePath), and the connection lives in g_ADTApplication. Each run
' attaches to the application only when that global is Nothing, then opens each drawing, sends a
' LISP command that starts the script, saves and closes it.
Imports XREF_AutomationScript.RAP

Namespace XREF_AutomationScript
Public Class frmRunScript

    ''' <summary>
    ''' Stores the chosen folder as the drawing folder that RunScript scans.
    ''' </summary>
    Private Sub BrowseScrPath_Click(sender As Object, e As EventArgs) Handles BrowseDwgPath.Click
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            g_ScriptPath = FolderBrowserDialog1.SelectedPath

            ScriptPath.Text = g_ScriptPath

        End If
    End Sub

    Private Sub pBrowseScr_Click(sender As Object, e As EventArgs) Handles pBrowseScr.Click
        OpenFileDialog1.Filter = "AutoCAD Script File (*.scr) |*.scr"

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            g_ScriptFilePath = OpenFileDialog1.FileName
            ScriptFilePath.Text = g_ScriptFilePath
        End If
    End Sub

    Private Sub RunScript_Click(ByVal dwgFileNames() As String, ByVal scriptFile As String)
        ' Backslashes become forward slashes because a backslash starts an escape inside a LISP
        ' string; C:\Scripts\a.scr becomes C:/Scripts/a.scr.
        scriptFile = scriptFile.Replace("\", "/")

        If g_ADTApplication Is Nothing Then
            AutoCADClass.GetCADApplication()
        End If

        For Each dwgFileName As String In dwgFileNames
            g_ActiveModelDocument = g_ADTApplication.Documents.Open(dwgFileName, False)
            ' Double quotes in the path are escaped as \" so the path stays one LISP string
            ' literal.
            g_ActiveModelDocument.SendCommand("(vl-load-com) (vl-cmdf ""_.script"" """ & Replace(scriptFile, """", "\""") & """) ")
            g_ActiveModelDocument.Save()
            g_ActiveModelDocument.Close(True)
        Next

        MessageBox.Show("Script Executed successfully!")
    End Sub

    ''' <summary>
    ''' Opens each listed drawing and leaves it open; no command is sent, and g_ActiveModelDocument
    ''' ends up holding the last drawing opened.
    ''' </summary>
    Public Sub RunScript_Click_same_session(ByVal dwglist As List(Of String), ByVal scriptFile As String)
        Dim dwgFileNames As String() = dwglist.ToArray()

        g_ScriptFilePath = scriptFile.Replace("\", "/")
        If g_ADTApplication Is Nothing Then
            AutoCADClass.GetCADApplication25Jan2023()
        End If


        For Each dwgFileName As String In dwgFileNames
            g_ActiveModelDocument = g_ADTApplication.Documents.Open(dwgFileName, False)

        Next
    End Sub

    Public Sub RunScript_Click(ByVal dwglist As List(Of String), ByVal scriptFile As String, ByVal progId As String)
        Dim dwgFileNames As String() = dwglist.ToArray()

        g_ScriptFilePath = scriptFile.Replace("\", "/")

        If g_ADTApplication Is Nothing Then
            ' Attaches through the given ProgID only when no application is connected yet.
            AutoCADClass.GetCADApplication27Jan2023(progId)
        End If

        ' The waits are fixed, 10 seconds before the loop and 5 seconds between steps; nothing
        ' else checks that the application is ready.
        Threading.Thread.Sleep(10000)
        For Each dwgFileName As String In dwgFileNames
            g_ActiveModelDocument = g_ADTApplication.Documents.Open(dwgFileName, False)
            Threading.Thread.Sleep(5000)
            g_ActiveModelDocument.Activate()
            Threading.Thread.Sleep(5000)
            ' cmdecho 0 stops command echo, and filedia 0 makes commands prompt on the command
            ' line rather than in file dialogs, so script takes the path from the text sent.
            g_ActiveModelDocument.SetVariable("cmdecho", 0)

            g_ActiveModelDocument.SetVariable("filedia", 0)
            Threading.Thread.Sleep(5000)
            g_ActiveModelDocument.SendCommand("(command ""script"" """ & Replace(Replace(g_ScriptFilePath, "\", "/"), """", "\""") & """) ")
            g_ActiveModelDocument.Save()
            CType(g_ActiveModelDocument, IntelliCAD.IIcadDocument).Close(True)

        Next
        Dim doc As IntelliCAD.Document
        ' Closes any document still open without saving, then quits the application and clears the
        ' global so the next call attaches afresh.
        For Each doc In g_ADTApplication.Documents
            CType(doc, IntelliCAD.IIcadDocument).Close(False)
        Next
        g_ADTApplication.Quit()
        g_ADTApplication = Nothing

    End Sub

    Private Sub RunScript_Click(sender As Object, e As EventArgs) Handles RunScript.Click
        ' Only the top folder is searched. An empty or missing folder makes GetFiles throw, and a
        ' folder with no drawings still reports success.
        Dim dwgFileNames() As String = System.IO.Directory.GetFiles(ScriptPath.Text, "*.dwg")
        g_ScriptFilePath = ScriptFilePath.Text.Replace("\", "/")

        If g_ADTApplication Is Nothing Then
            AutoCADClass.GetCADApplication()
        End If

        For Each dwgFileName As String In dwgFileNames
            g_ActiveModelDocument = g_ADTApplication.Documents.Open(dwgFileName, False)
            g_ActiveModelDocument.SendCommand("(vl-load-com) (vl-cmdf ""_.script"" """ & Replace(g_ScriptFilePath, """", "\""") & """) ")
            g_ActiveModelDocument.Save()
            g_ActiveModelDocument.Close(True)
        Next

        MessageBox.Show("Script Executed successfully!")
    End Sub

    Private Sub ButtonClose_Click(sender As Object, e As EventArgs) Handles ButtonClose.Click
        Me.Close()
        ' Closing the form alone does not stop the message loop; Application.Exit ends the
        ' program.
        Application.Exit()
    End Sub

    Private Sub frmRunScript_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
End Namespace

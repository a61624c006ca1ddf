Namespace XREF_AutomationScript
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmbBasicDataSheet = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbFilesSheet = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtTitleBlockName = New System.Windows.Forms.TextBox()
        Me.cmbPC3 = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnBrowseTemplateDrawing = New System.Windows.Forms.Button()
        Me.txtTemplateDrawing = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BrowseModulnt = New System.Windows.Forms.Button()
        Me.ModulntFileName = New System.Windows.Forms.TextBox()
        Me.OnRunScript = New System.Windows.Forms.Button()
        Me.BatchPlot = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.BrowseKeyPlan = New System.Windows.Forms.Button()
        Me.KeyPlanDrawingFileName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BrowseCoord = New System.Windows.Forms.Button()
        Me.CoordniatePath = New System.Windows.Forms.TextBox()
        Me.BrowseModel = New System.Windows.Forms.Button()
        Me.ModelPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.OnExit = New System.Windows.Forms.Button()
        Me.OnProcess = New System.Windows.Forms.Button()
        Me.pBrowse = New System.Windows.Forms.Button()
        Me.XlPath = New System.Windows.Forms.TextBox()
        Me.gOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmbBasicDataSheet)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.cmbFilesSheet)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.txtTitleBlockName)
        Me.GroupBox1.Controls.Add(Me.cmbPC3)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.btnBrowseTemplateDrawing)
        Me.GroupBox1.Controls.Add(Me.txtTemplateDrawing)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.BrowseModulnt)
        Me.GroupBox1.Controls.Add(Me.ModulntFileName)
        Me.GroupBox1.Controls.Add(Me.OnRunScript)
        Me.GroupBox1.Controls.Add(Me.BatchPlot)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.BrowseKeyPlan)
        Me.GroupBox1.Controls.Add(Me.KeyPlanDrawingFileName)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.BrowseCoord)
        Me.GroupBox1.Controls.Add(Me.CoordniatePath)
        Me.GroupBox1.Controls.Add(Me.BrowseModel)
        Me.GroupBox1.Controls.Add(Me.ModelPath)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.OnExit)
        Me.GroupBox1.Controls.Add(Me.OnProcess)
        Me.GroupBox1.Controls.Add(Me.pBrowse)
        Me.GroupBox1.Controls.Add(Me.XlPath)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(490, 364)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'cmbBasicDataSheet
        '
        Me.cmbBasicDataSheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBasicDataSheet.FormattingEnabled = True
        Me.cmbBasicDataSheet.Location = New System.Drawing.Point(200, 86)
        Me.cmbBasicDataSheet.Name = "cmbBasicDataSheet"
        Me.cmbBasicDataSheet.Size = New System.Drawing.Size(193, 21)
        Me.cmbBasicDataSheet.TabIndex = 33
        Me.cmbBasicDataSheet.Visible = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(200, 66)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(157, 13)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "Select Basic Data Sheet Name:"
        Me.Label10.Visible = False
        '
        'cmbFilesSheet
        '
        Me.cmbFilesSheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFilesSheet.FormattingEnabled = True
        Me.cmbFilesSheet.Location = New System.Drawing.Point(6, 86)
        Me.cmbFilesSheet.Name = "cmbFilesSheet"
        Me.cmbFilesSheet.Size = New System.Drawing.Size(192, 21)
        Me.cmbFilesSheet.TabIndex = 31
        Me.cmbFilesSheet.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(7, 66)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(126, 13)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "Select Files Sheet Name:"
        Me.Label9.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(5, 225)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(119, 13)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "Enter Title Block Name:"
        '
        'txtTitleBlockName
        '
        Me.txtTitleBlockName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTitleBlockName.Location = New System.Drawing.Point(4, 250)
        Me.txtTitleBlockName.Name = "txtTitleBlockName"
        Me.txtTitleBlockName.Size = New System.Drawing.Size(388, 20)
        Me.txtTitleBlockName.TabIndex = 28
        Me.txtTitleBlockName.Text = "Namnruta_A9"
        '
        'cmbPC3
        '
        Me.cmbPC3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPC3.FormattingEnabled = True
        Me.cmbPC3.Location = New System.Drawing.Point(6, 192)
        Me.cmbPC3.Name = "cmbPC3"
        Me.cmbPC3.Size = New System.Drawing.Size(387, 21)
        Me.cmbPC3.TabIndex = 27
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(7, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 13)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Select PC3 File:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 116)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(166, 13)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "Select Template Drawings Folder:"
        '
        'btnBrowseTemplateDrawing
        '
        Me.btnBrowseTemplateDrawing.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowseTemplateDrawing.Location = New System.Drawing.Point(407, 140)
        Me.btnBrowseTemplateDrawing.Name = "btnBrowseTemplateDrawing"
        Me.btnBrowseTemplateDrawing.Size = New System.Drawing.Size(75, 23)
        Me.btnBrowseTemplateDrawing.TabIndex = 22
        Me.btnBrowseTemplateDrawing.Text = "Browse"
        Me.btnBrowseTemplateDrawing.UseVisualStyleBackColor = True
        '
        'txtTemplateDrawing
        '
        Me.txtTemplateDrawing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTemplateDrawing.Location = New System.Drawing.Point(6, 141)
        Me.txtTemplateDrawing.Name = "txtTemplateDrawing"
        Me.txtTemplateDrawing.Size = New System.Drawing.Size(387, 20)
        Me.txtTemplateDrawing.TabIndex = 21
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 267)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(146, 13)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Select Modulnt File: (optional)"
        Me.Label5.Visible = False
        '
        'BrowseModulnt
        '
        Me.BrowseModulnt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseModulnt.Location = New System.Drawing.Point(405, 287)
        Me.BrowseModulnt.Name = "BrowseModulnt"
        Me.BrowseModulnt.Size = New System.Drawing.Size(75, 23)
        Me.BrowseModulnt.TabIndex = 19
        Me.BrowseModulnt.Text = "Browse"
        Me.BrowseModulnt.UseVisualStyleBackColor = True
        Me.BrowseModulnt.Visible = False
        '
        'ModulntFileName
        '
        Me.ModulntFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ModulntFileName.Location = New System.Drawing.Point(8, 290)
        Me.ModulntFileName.Name = "ModulntFileName"
        Me.ModulntFileName.Size = New System.Drawing.Size(385, 20)
        Me.ModulntFileName.TabIndex = 18
        Me.ModulntFileName.Visible = False
        '
        'OnRunScript
        '
        Me.OnRunScript.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OnRunScript.Location = New System.Drawing.Point(257, 329)
        Me.OnRunScript.Name = "OnRunScript"
        Me.OnRunScript.Size = New System.Drawing.Size(92, 23)
        Me.OnRunScript.TabIndex = 17
        Me.OnRunScript.Text = "&Run Script"
        Me.OnRunScript.UseVisualStyleBackColor = True
        '
        'BatchPlot
        '
        Me.BatchPlot.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.BatchPlot.Location = New System.Drawing.Point(180, 329)
        Me.BatchPlot.Name = "BatchPlot"
        Me.BatchPlot.Size = New System.Drawing.Size(71, 23)
        Me.BatchPlot.TabIndex = 16
        Me.BatchPlot.Text = "&Batch Plot"
        Me.BatchPlot.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 268)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(192, 13)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Select Key Plan Drawing File: (optional)"
        Me.Label4.Visible = False
        '
        'BrowseKeyPlan
        '
        Me.BrowseKeyPlan.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseKeyPlan.Location = New System.Drawing.Point(403, 290)
        Me.BrowseKeyPlan.Name = "BrowseKeyPlan"
        Me.BrowseKeyPlan.Size = New System.Drawing.Size(75, 23)
        Me.BrowseKeyPlan.TabIndex = 14
        Me.BrowseKeyPlan.Text = "Browse"
        Me.BrowseKeyPlan.UseVisualStyleBackColor = True
        Me.BrowseKeyPlan.Visible = False
        '
        'KeyPlanDrawingFileName
        '
        Me.KeyPlanDrawingFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KeyPlanDrawingFileName.Location = New System.Drawing.Point(6, 293)
        Me.KeyPlanDrawingFileName.Name = "KeyPlanDrawingFileName"
        Me.KeyPlanDrawingFileName.Size = New System.Drawing.Size(385, 20)
        Me.KeyPlanDrawingFileName.TabIndex = 13
        Me.KeyPlanDrawingFileName.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 271)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(209, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Select Construction Drawing File: (optional)"
        Me.Label3.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 59)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Select Original Folder:"
        '
        'BrowseCoord
        '
        Me.BrowseCoord.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseCoord.Location = New System.Drawing.Point(403, 290)
        Me.BrowseCoord.Name = "BrowseCoord"
        Me.BrowseCoord.Size = New System.Drawing.Size(75, 23)
        Me.BrowseCoord.TabIndex = 10
        Me.BrowseCoord.Text = "Browse"
        Me.BrowseCoord.UseVisualStyleBackColor = True
        Me.BrowseCoord.Visible = False
        '
        'CoordniatePath
        '
        Me.CoordniatePath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CoordniatePath.Location = New System.Drawing.Point(6, 293)
        Me.CoordniatePath.Name = "CoordniatePath"
        Me.CoordniatePath.Size = New System.Drawing.Size(385, 20)
        Me.CoordniatePath.TabIndex = 9
        Me.CoordniatePath.Visible = False
        '
        'BrowseModel
        '
        Me.BrowseModel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseModel.Location = New System.Drawing.Point(404, 83)
        Me.BrowseModel.Name = "BrowseModel"
        Me.BrowseModel.Size = New System.Drawing.Size(75, 23)
        Me.BrowseModel.TabIndex = 8
        Me.BrowseModel.Text = "Browse"
        Me.BrowseModel.UseVisualStyleBackColor = True
        '
        'ModelPath
        '
        Me.ModelPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ModelPath.Location = New System.Drawing.Point(6, 84)
        Me.ModelPath.Name = "ModelPath"
        Me.ModelPath.Size = New System.Drawing.Size(387, 20)
        Me.ModelPath.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Select Excel File:"
        '
        'OnExit
        '
        Me.OnExit.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OnExit.Location = New System.Drawing.Point(355, 329)
        Me.OnExit.Name = "OnExit"
        Me.OnExit.Size = New System.Drawing.Size(75, 23)
        Me.OnExit.TabIndex = 4
        Me.OnExit.Text = "&Close"
        Me.OnExit.UseVisualStyleBackColor = True
        '
        'OnProcess
        '
        Me.OnProcess.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OnProcess.Location = New System.Drawing.Point(56, 329)
        Me.OnProcess.Name = "OnProcess"
        Me.OnProcess.Size = New System.Drawing.Size(118, 23)
        Me.OnProcess.TabIndex = 3
        Me.OnProcess.Text = "Start &Processing"
        Me.OnProcess.UseVisualStyleBackColor = True
        '
        'pBrowse
        '
        Me.pBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pBrowse.Location = New System.Drawing.Point(403, 35)
        Me.pBrowse.Name = "pBrowse"
        Me.pBrowse.Size = New System.Drawing.Size(75, 23)
        Me.pBrowse.TabIndex = 1
        Me.pBrowse.Text = "Browse"
        Me.pBrowse.UseVisualStyleBackColor = True
        '
        'XlPath
        '
        Me.XlPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XlPath.Location = New System.Drawing.Point(6, 36)
        Me.XlPath.Name = "XlPath"
        Me.XlPath.Size = New System.Drawing.Size(387, 20)
        Me.XlPath.TabIndex = 0
        '
        'gOpenFileDialog
        '
        Me.gOpenFileDialog.FileName = "OpenFileDialog1"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(490, 364)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxdeRo Automation - Ver 4.23.01"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pBrowse As System.Windows.Forms.Button
    Friend WithEvents XlPath As System.Windows.Forms.TextBox
    Friend WithEvents OnExit As System.Windows.Forms.Button
    Friend WithEvents OnProcess As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gOpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BrowseModel As System.Windows.Forms.Button
    Friend WithEvents ModelPath As System.Windows.Forms.TextBox
    Friend WithEvents BrowseCoord As System.Windows.Forms.Button
    Friend WithEvents CoordniatePath As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents BrowseKeyPlan As System.Windows.Forms.Button
    Friend WithEvents KeyPlanDrawingFileName As System.Windows.Forms.TextBox
    Friend WithEvents BatchPlot As System.Windows.Forms.Button
    Friend WithEvents OnRunScript As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents BrowseModulnt As System.Windows.Forms.Button
    Friend WithEvents ModulntFileName As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnBrowseTemplateDrawing As System.Windows.Forms.Button
    Friend WithEvents txtTemplateDrawing As System.Windows.Forms.TextBox
    Friend WithEvents cmbPC3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents txtTitleBlockName As System.Windows.Forms.TextBox
    Friend WithEvents cmbBasicDataSheet As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cmbFilesSheet As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
End Class
End Namespace

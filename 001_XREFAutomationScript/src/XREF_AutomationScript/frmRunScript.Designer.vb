Namespace XREF_AutomationScript
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRunScript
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmRunScript))
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BrowseDwgPath = New System.Windows.Forms.Button()
        Me.ScriptPath = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pBrowseScr = New System.Windows.Forms.Button()
        Me.ScriptFilePath = New System.Windows.Forms.TextBox()
        Me.RunScript = New System.Windows.Forms.Button()
        Me.ButtonClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 75)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(143, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Select Folder to Run Script..."
        '
        'BrowseDwgPath
        '
        Me.BrowseDwgPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseDwgPath.Location = New System.Drawing.Point(317, 97)
        Me.BrowseDwgPath.Name = "BrowseDwgPath"
        Me.BrowseDwgPath.Size = New System.Drawing.Size(75, 23)
        Me.BrowseDwgPath.TabIndex = 13
        Me.BrowseDwgPath.Text = "Browse"
        Me.BrowseDwgPath.UseVisualStyleBackColor = True
        '
        'ScriptPath
        '
        Me.ScriptPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ScriptPath.Location = New System.Drawing.Point(16, 100)
        Me.ScriptPath.Name = "ScriptPath"
        Me.ScriptPath.Size = New System.Drawing.Size(289, 20)
        Me.ScriptPath.TabIndex = 12
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Select Script File:"
        '
        'pBrowseScr
        '
        Me.pBrowseScr.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pBrowseScr.Location = New System.Drawing.Point(317, 36)
        Me.pBrowseScr.Name = "pBrowseScr"
        Me.pBrowseScr.Size = New System.Drawing.Size(75, 23)
        Me.pBrowseScr.TabIndex = 16
        Me.pBrowseScr.Text = "Browse"
        Me.pBrowseScr.UseVisualStyleBackColor = True
        '
        'ScriptFilePath
        '
        Me.ScriptFilePath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ScriptFilePath.Location = New System.Drawing.Point(16, 39)
        Me.ScriptFilePath.Name = "ScriptFilePath"
        Me.ScriptFilePath.Size = New System.Drawing.Size(289, 20)
        Me.ScriptFilePath.TabIndex = 15
        '
        'RunScript
        '
        Me.RunScript.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RunScript.Location = New System.Drawing.Point(230, 133)
        Me.RunScript.Name = "RunScript"
        Me.RunScript.Size = New System.Drawing.Size(75, 23)
        Me.RunScript.TabIndex = 18
        Me.RunScript.Text = "Run"
        Me.RunScript.UseVisualStyleBackColor = True
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.Location = New System.Drawing.Point(317, 133)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(75, 23)
        Me.ButtonClose.TabIndex = 19
        Me.ButtonClose.Text = "Close"
        Me.ButtonClose.UseVisualStyleBackColor = True
        '
        'frmRunScript
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(409, 186)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.RunScript)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pBrowseScr)
        Me.Controls.Add(Me.ScriptFilePath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BrowseDwgPath)
        Me.Controls.Add(Me.ScriptPath)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRunScript"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxdeRo Run Script Automation"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As Label
    Friend WithEvents BrowseDwgPath As Button
    Friend WithEvents ScriptPath As TextBox
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents Label1 As Label
    Friend WithEvents pBrowseScr As Button
    Friend WithEvents ScriptFilePath As TextBox
    Friend WithEvents RunScript As Button
    Friend WithEvents ButtonClose As Button
End Class
End Namespace

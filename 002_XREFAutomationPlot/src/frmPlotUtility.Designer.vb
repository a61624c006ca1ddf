<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlotUtility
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPlotUtility))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.pBrowse = New System.Windows.Forms.Button()
        Me.XlPath = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbPlotStyle = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PlotType = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BrowsePlotPath = New System.Windows.Forms.Button()
        Me.PlotPath = New System.Windows.Forms.TextBox()
        Me.OnClose = New System.Windows.Forms.Button()
        Me.OnPlot = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BrowseDestPlotPath = New System.Windows.Forms.Button()
        Me.PlotDestPath = New System.Windows.Forms.TextBox()
        Me.gOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblMessage)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.pBrowse)
        Me.GroupBox1.Controls.Add(Me.XlPath)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.cmbPlotStyle)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.PlotType)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.BrowsePlotPath)
        Me.GroupBox1.Controls.Add(Me.PlotPath)
        Me.GroupBox1.Controls.Add(Me.OnClose)
        Me.GroupBox1.Controls.Add(Me.OnPlot)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.BrowseDestPlotPath)
        Me.GroupBox1.Controls.Add(Me.PlotDestPath)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(394, 214)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblMessage.Location = New System.Drawing.Point(12, 163)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(0, 13)
        Me.lblMessage.TabIndex = 22
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 13)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Select Excel File:"
        '
        'pBrowse
        '
        Me.pBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pBrowse.Location = New System.Drawing.Point(307, 28)
        Me.pBrowse.Name = "pBrowse"
        Me.pBrowse.Size = New System.Drawing.Size(75, 23)
        Me.pBrowse.TabIndex = 20
        Me.pBrowse.Text = "Browse"
        Me.pBrowse.UseVisualStyleBackColor = True
        '
        'XlPath
        '
        Me.XlPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XlPath.Location = New System.Drawing.Point(6, 31)
        Me.XlPath.Name = "XlPath"
        Me.XlPath.Size = New System.Drawing.Size(289, 20)
        Me.XlPath.TabIndex = 19
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(310, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Select Plot Style"
        Me.Label4.Visible = False
        '
        'cmbPlotStyle
        '
        Me.cmbPlotStyle.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPlotStyle.FormattingEnabled = True
        Me.cmbPlotStyle.Items.AddRange(New Object() {"PDF", "CAL"})
        Me.cmbPlotStyle.Location = New System.Drawing.Point(313, 139)
        Me.cmbPlotStyle.Name = "cmbPlotStyle"
        Me.cmbPlotStyle.Size = New System.Drawing.Size(121, 21)
        Me.cmbPlotStyle.TabIndex = 17
        Me.cmbPlotStyle.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 118)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Select PC3 file"
        '
        'PlotType
        '
        Me.PlotType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PlotType.FormattingEnabled = True
        Me.PlotType.Items.AddRange(New Object() {"DWG To PDF ACAD.pc3"})
        Me.PlotType.Location = New System.Drawing.Point(6, 139)
        Me.PlotType.Name = "PlotType"
        Me.PlotType.Size = New System.Drawing.Size(289, 21)
        Me.PlotType.TabIndex = 15
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(149, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Select Original Folder to Plot..."
        '
        'BrowsePlotPath
        '
        Me.BrowsePlotPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowsePlotPath.Location = New System.Drawing.Point(307, 81)
        Me.BrowsePlotPath.Name = "BrowsePlotPath"
        Me.BrowsePlotPath.Size = New System.Drawing.Size(75, 23)
        Me.BrowsePlotPath.TabIndex = 8
        Me.BrowsePlotPath.Text = "Browse"
        Me.BrowsePlotPath.UseVisualStyleBackColor = True
        '
        'PlotPath
        '
        Me.PlotPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PlotPath.Location = New System.Drawing.Point(6, 84)
        Me.PlotPath.Name = "PlotPath"
        Me.PlotPath.Size = New System.Drawing.Size(289, 20)
        Me.PlotPath.TabIndex = 7
        '
        'OnClose
        '
        Me.OnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OnClose.Location = New System.Drawing.Point(220, 179)
        Me.OnClose.Name = "OnClose"
        Me.OnClose.Size = New System.Drawing.Size(75, 23)
        Me.OnClose.TabIndex = 4
        Me.OnClose.Text = "&Close"
        Me.OnClose.UseVisualStyleBackColor = True
        '
        'OnPlot
        '
        Me.OnPlot.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.OnPlot.Location = New System.Drawing.Point(98, 179)
        Me.OnPlot.Name = "OnPlot"
        Me.OnPlot.Size = New System.Drawing.Size(75, 23)
        Me.OnPlot.TabIndex = 3
        Me.OnPlot.Text = "&Print"
        Me.OnPlot.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 196)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(167, 13)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Select Destination Folder to Plot..."
        Me.Label1.Visible = False
        '
        'BrowseDestPlotPath
        '
        Me.BrowseDestPlotPath.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseDestPlotPath.Location = New System.Drawing.Point(307, 213)
        Me.BrowseDestPlotPath.Name = "BrowseDestPlotPath"
        Me.BrowseDestPlotPath.Size = New System.Drawing.Size(75, 23)
        Me.BrowseDestPlotPath.TabIndex = 13
        Me.BrowseDestPlotPath.Text = "Browse"
        Me.BrowseDestPlotPath.UseVisualStyleBackColor = True
        Me.BrowseDestPlotPath.Visible = False
        '
        'PlotDestPath
        '
        Me.PlotDestPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PlotDestPath.Location = New System.Drawing.Point(6, 216)
        Me.PlotDestPath.Name = "PlotDestPath"
        Me.PlotDestPath.Size = New System.Drawing.Size(289, 20)
        Me.PlotDestPath.TabIndex = 12
        Me.PlotDestPath.Visible = False
        '
        'gOpenFileDialog
        '
        Me.gOpenFileDialog.FileName = "OpenFileDialog1"
        '
        'frmPlotUtility
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 214)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPlotUtility"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "IxdeRo Plot Automation"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents OnClose As System.Windows.Forms.Button
    Friend WithEvents OnPlot As System.Windows.Forms.Button
    Friend WithEvents gOpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BrowsePlotPath As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BrowseDestPlotPath As System.Windows.Forms.Button
    Friend WithEvents PlotDestPath As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PlotType As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbPlotStyle As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pBrowse As System.Windows.Forms.Button
    Friend WithEvents XlPath As System.Windows.Forms.TextBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Public WithEvents PlotPath As System.Windows.Forms.TextBox
End Class

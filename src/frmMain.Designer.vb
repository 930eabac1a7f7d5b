<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.grpLayers = New System.Windows.Forms.GroupBox
        Me.clbLyrFiles = New System.Windows.Forms.CheckedListBox
        Me.grpLayerButtons = New System.Windows.Forms.GroupBox
        Me.btnAddLyr = New System.Windows.Forms.Button
        Me.btnRemoveLyr = New System.Windows.Forms.Button
        Me.grpExport = New System.Windows.Forms.GroupBox
        Me.btnGO = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtGridSize = New System.Windows.Forms.TextBox
        Me.ToolTips = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmbSearch = New System.Windows.Forms.ComboBox
        Me.txtStatus = New System.Windows.Forms.TextBox
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.grpLayers.SuspendLayout()
        Me.grpLayerButtons.SuspendLayout()
        Me.grpExport.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.grpLayers)
        Me.SplitContainer1.Panel1.Controls.Add(Me.grpExport)
        Me.SplitContainer1.Size = New System.Drawing.Size(608, 505)
        Me.SplitContainer1.SplitterDistance = 202
        Me.SplitContainer1.TabIndex = 1
        '
        'grpLayers
        '
        Me.grpLayers.Controls.Add(Me.clbLyrFiles)
        Me.grpLayers.Controls.Add(Me.grpLayerButtons)
        Me.grpLayers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grpLayers.Location = New System.Drawing.Point(0, 0)
        Me.grpLayers.Name = "grpLayers"
        Me.grpLayers.Size = New System.Drawing.Size(202, 429)
        Me.grpLayers.TabIndex = 21
        Me.grpLayers.TabStop = False
        Me.grpLayers.Text = "Layers"
        '
        'clbLyrFiles
        '
        Me.clbLyrFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.clbLyrFiles.FormattingEnabled = True
        Me.clbLyrFiles.Location = New System.Drawing.Point(3, 16)
        Me.clbLyrFiles.Name = "clbLyrFiles"
        Me.clbLyrFiles.Size = New System.Drawing.Size(196, 372)
        Me.clbLyrFiles.TabIndex = 14
        '
        'grpLayerButtons
        '
        Me.grpLayerButtons.Controls.Add(Me.btnAddLyr)
        Me.grpLayerButtons.Controls.Add(Me.btnRemoveLyr)
        Me.grpLayerButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grpLayerButtons.Location = New System.Drawing.Point(3, 388)
        Me.grpLayerButtons.Name = "grpLayerButtons"
        Me.grpLayerButtons.Size = New System.Drawing.Size(196, 38)
        Me.grpLayerButtons.TabIndex = 13
        Me.grpLayerButtons.TabStop = False
        '
        'btnAddLyr
        '
        Me.btnAddLyr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddLyr.Location = New System.Drawing.Point(3, 12)
        Me.btnAddLyr.Name = "btnAddLyr"
        Me.btnAddLyr.Size = New System.Drawing.Size(80, 23)
        Me.btnAddLyr.TabIndex = 12
        Me.btnAddLyr.Text = "Add"
        Me.btnAddLyr.UseVisualStyleBackColor = True
        '
        'btnRemoveLyr
        '
        Me.btnRemoveLyr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveLyr.Location = New System.Drawing.Point(103, 11)
        Me.btnRemoveLyr.Name = "btnRemoveLyr"
        Me.btnRemoveLyr.Size = New System.Drawing.Size(90, 24)
        Me.btnRemoveLyr.TabIndex = 11
        Me.btnRemoveLyr.Text = "Remove"
        Me.btnRemoveLyr.UseVisualStyleBackColor = True
        '
        'grpExport
        '
        Me.grpExport.Controls.Add(Me.btnGO)
        Me.grpExport.Controls.Add(Me.Label1)
        Me.grpExport.Controls.Add(Me.txtGridSize)
        Me.grpExport.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.grpExport.Location = New System.Drawing.Point(0, 429)
        Me.grpExport.Name = "grpExport"
        Me.grpExport.Size = New System.Drawing.Size(202, 76)
        Me.grpExport.TabIndex = 20
        Me.grpExport.TabStop = False
        Me.grpExport.Text = "Export"
        '
        'btnGO
        '
        Me.btnGO.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnGO.Location = New System.Drawing.Point(3, 47)
        Me.btnGO.Name = "btnGO"
        Me.btnGO.Size = New System.Drawing.Size(196, 26)
        Me.btnGO.TabIndex = 8
        Me.btnGO.Text = "Export"
        Me.btnGO.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Grid Size"
        '
        'txtGridSize
        '
        Me.txtGridSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtGridSize.AutoCompleteCustomSource.AddRange(New String() {"100", "200", "500", "1000", "2000", "5000"})
        Me.txtGridSize.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.txtGridSize.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.txtGridSize.Location = New System.Drawing.Point(58, 17)
        Me.txtGridSize.Name = "txtGridSize"
        Me.txtGridSize.Size = New System.Drawing.Size(141, 20)
        Me.txtGridSize.TabIndex = 6
        Me.txtGridSize.Text = "1000"
        '
        'ToolTips
        '
        Me.ToolTips.IsBalloon = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmbSearch)
        Me.Panel1.Controls.Add(Me.txtStatus)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 511)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(608, 24)
        Me.Panel1.TabIndex = 20
        '
        'cmbSearch
        '
        Me.cmbSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSearch.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.cmbSearch.FormattingEnabled = True
        Me.cmbSearch.Location = New System.Drawing.Point(303, 1)
        Me.cmbSearch.Name = "cmbSearch"
        Me.cmbSearch.Size = New System.Drawing.Size(302, 21)
        Me.cmbSearch.TabIndex = 22
        '
        'txtStatus
        '
        Me.txtStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatus.Location = New System.Drawing.Point(0, 0)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Size = New System.Drawing.Size(297, 20)
        Me.txtStatus.TabIndex = 20
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(608, 535)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.SplitContainer1)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.Text = "FASTMap Background Exporter"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.grpLayers.ResumeLayout(False)
        Me.grpLayerButtons.ResumeLayout(False)
        Me.grpExport.ResumeLayout(False)
        Me.grpExport.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolTips As System.Windows.Forms.ToolTip
    Friend WithEvents grpLayers As System.Windows.Forms.GroupBox
    Friend WithEvents grpLayerButtons As System.Windows.Forms.GroupBox
    Friend WithEvents btnAddLyr As System.Windows.Forms.Button
    Friend WithEvents btnRemoveLyr As System.Windows.Forms.Button
    Friend WithEvents grpExport As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtGridSize As System.Windows.Forms.TextBox
    Friend WithEvents clbLyrFiles As System.Windows.Forms.CheckedListBox
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnGO As System.Windows.Forms.Button
    Friend WithEvents cmbSearch As System.Windows.Forms.ComboBox

End Class

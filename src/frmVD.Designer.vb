<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVD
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVD))
        Me.VD = New AxVDProLib5.AxVDPro()
        CType(Me.VD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'VD
        '
        Me.VD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VD.Enabled = True
        Me.VD.Location = New System.Drawing.Point(0, 0)
        Me.VD.Name = "VD"
        Me.VD.OcxState = CType(resources.GetObject("VD.OcxState"), System.Windows.Forms.AxHost.State)
        Me.VD.Size = New System.Drawing.Size(292, 266)
        Me.VD.TabIndex = 0
        '
        'frmVD
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.VD)
        Me.Name = "frmVD"
        Me.Text = "frmVD"
        CType(Me.VD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents VD As AxVDProLib5.AxVDPro
End Class

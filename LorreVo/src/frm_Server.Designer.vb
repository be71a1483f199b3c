Partial Class frm_Server
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
	Friend WithEvents lbl_Archivio As System.Windows.Forms.Label
	Friend WithEvents lbl_Pacco As System.Windows.Forms.Label
	Friend WithEvents pbar_Archive As System.Windows.Forms.ProgressBar
	Friend WithEvents pbar_ServerProgress As System.Windows.Forms.ProgressBar

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Public Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_Server))
        Me.lbl_Archivio = New System.Windows.Forms.Label
        Me.lbl_Pacco = New System.Windows.Forms.Label
        Me.pbar_Archive = New System.Windows.Forms.ProgressBar
        Me.pbar_ServerProgress = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'lbl_Archivio
        '
        Me.lbl_Archivio.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Archivio.Location = New System.Drawing.Point(24, 72)
        Me.lbl_Archivio.Name = "lbl_Archivio"
        Me.lbl_Archivio.Size = New System.Drawing.Size(352, 16)
        Me.lbl_Archivio.TabIndex = 12
        Me.lbl_Archivio.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_Pacco
        '
        Me.lbl_Pacco.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_Pacco.Location = New System.Drawing.Point(24, 16)
        Me.lbl_Pacco.Name = "lbl_Pacco"
        Me.lbl_Pacco.Size = New System.Drawing.Size(352, 16)
        Me.lbl_Pacco.TabIndex = 11
        Me.lbl_Pacco.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbar_Archive
        '
        Me.pbar_Archive.Location = New System.Drawing.Point(16, 96)
        Me.pbar_Archive.Name = "pbar_Archive"
        Me.pbar_Archive.Size = New System.Drawing.Size(360, 16)
        Me.pbar_Archive.TabIndex = 10
        '
        'pbar_ServerProgress
        '
        Me.pbar_ServerProgress.Location = New System.Drawing.Point(16, 40)
        Me.pbar_ServerProgress.Name = "pbar_ServerProgress"
        Me.pbar_ServerProgress.Size = New System.Drawing.Size(360, 16)
        Me.pbar_ServerProgress.TabIndex = 9
        '
        'frm_Server
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(392, 123)
        Me.Controls.Add(Me.lbl_Archivio)
        Me.Controls.Add(Me.lbl_Pacco)
        Me.Controls.Add(Me.pbar_Archive)
        Me.Controls.Add(Me.pbar_ServerProgress)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Server"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GIS"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_ServerList
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Windows Form Designer
    'Può essere modificata in Windows Form Designer.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbx_ServerList = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txt_ServerName = New System.Windows.Forms.TextBox
        Me.but_ServerName = New System.Windows.Forms.Button
        Me.but_ServerIP = New System.Windows.Forms.Button
        Me.txt_ServerIP = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lbx_ServerList
        '
        Me.lbx_ServerList.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.lbx_ServerList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbx_ServerList.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbx_ServerList.FormattingEnabled = True
        Me.lbx_ServerList.ItemHeight = 15
        Me.lbx_ServerList.Location = New System.Drawing.Point(20, 16)
        Me.lbx_ServerList.Name = "lbx_ServerList"
        Me.lbx_ServerList.Size = New System.Drawing.Size(238, 227)
        Me.lbx_ServerList.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 262)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Nome"
        '
        'txt_ServerName
        '
        Me.txt_ServerName.AcceptsTab = True
        Me.txt_ServerName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_ServerName.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.txt_ServerName.Location = New System.Drawing.Point(64, 260)
        Me.txt_ServerName.MaxLength = 16
        Me.txt_ServerName.Name = "txt_ServerName"
        Me.txt_ServerName.Size = New System.Drawing.Size(150, 20)
        Me.txt_ServerName.TabIndex = 2
        Me.txt_ServerName.WordWrap = False
        '
        'but_ServerName
        '
        Me.but_ServerName.Location = New System.Drawing.Point(220, 258)
        Me.but_ServerName.Name = "but_ServerName"
        Me.but_ServerName.Size = New System.Drawing.Size(37, 23)
        Me.but_ServerName.TabIndex = 3
        Me.but_ServerName.Text = ">>"
        Me.but_ServerName.UseVisualStyleBackColor = True
        '
        'but_ServerIP
        '
        Me.but_ServerIP.Location = New System.Drawing.Point(220, 286)
        Me.but_ServerIP.Name = "but_ServerIP"
        Me.but_ServerIP.Size = New System.Drawing.Size(37, 23)
        Me.but_ServerIP.TabIndex = 6
        Me.but_ServerIP.Text = ">>"
        Me.but_ServerIP.UseVisualStyleBackColor = True
        '
        'txt_ServerIP
        '
        Me.txt_ServerIP.AcceptsTab = True
        Me.txt_ServerIP.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_ServerIP.Location = New System.Drawing.Point(64, 288)
        Me.txt_ServerIP.MaxLength = 16
        Me.txt_ServerIP.Name = "txt_ServerIP"
        Me.txt_ServerIP.Size = New System.Drawing.Size(150, 20)
        Me.txt_ServerIP.TabIndex = 5
        Me.txt_ServerIP.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 289)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(17, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "IP"
        '
        'frm_ServerList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(278, 323)
        Me.Controls.Add(Me.but_ServerIP)
        Me.Controls.Add(Me.txt_ServerIP)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.but_ServerName)
        Me.Controls.Add(Me.txt_ServerName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbx_ServerList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_ServerList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbx_ServerList As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_ServerName As System.Windows.Forms.TextBox
    Friend WithEvents but_ServerName As System.Windows.Forms.Button
    Friend WithEvents but_ServerIP As System.Windows.Forms.Button
    Friend WithEvents txt_ServerIP As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class

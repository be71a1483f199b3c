Partial Class frm_AcuLicenze
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_ADESPRO As System.Windows.Forms.TextBox
    Friend WithEvents but_MakeAlic As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_AKEYATT As System.Windows.Forms.TextBox
    Friend WithEvents txt_ACODPROD As System.Windows.Forms.TextBox
    Friend WithEvents but_BrowseLic As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Public Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_AcuLicenze))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txt_ADESPRO = New System.Windows.Forms.TextBox
        Me.but_MakeAlic = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txt_AKEYATT = New System.Windows.Forms.TextBox
        Me.txt_ACODPROD = New System.Windows.Forms.TextBox
        Me.but_BrowseLic = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(-8, 104)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(493, 8)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 24)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Componente COBOL"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_ADESPRO
        '
        Me.txt_ADESPRO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_ADESPRO.CausesValidation = False
        Me.txt_ADESPRO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_ADESPRO.Location = New System.Drawing.Point(158, 10)
        Me.txt_ADESPRO.MaxLength = 50
        Me.txt_ADESPRO.Name = "txt_ADESPRO"
        Me.txt_ADESPRO.ReadOnly = True
        Me.txt_ADESPRO.Size = New System.Drawing.Size(311, 20)
        Me.txt_ADESPRO.TabIndex = 1
        Me.txt_ADESPRO.TabStop = False
        Me.txt_ADESPRO.WordWrap = False
        '
        'but_MakeAlic
        '
        Me.but_MakeAlic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.but_MakeAlic.Location = New System.Drawing.Point(381, 120)
        Me.but_MakeAlic.Name = "but_MakeAlic"
        Me.but_MakeAlic.Size = New System.Drawing.Size(88, 24)
        Me.but_MakeAlic.TabIndex = 8
        Me.but_MakeAlic.Text = "&Crea licenza"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 74)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 24)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Key attivazione"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 24)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Cod. prodotto"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txt_AKEYATT
        '
        Me.txt_AKEYATT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_AKEYATT.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_AKEYATT.Location = New System.Drawing.Point(158, 74)
        Me.txt_AKEYATT.MaxLength = 50
        Me.txt_AKEYATT.Name = "txt_AKEYATT"
        Me.txt_AKEYATT.Size = New System.Drawing.Size(311, 22)
        Me.txt_AKEYATT.TabIndex = 5
        Me.txt_AKEYATT.WordWrap = False
        '
        'txt_ACODPROD
        '
        Me.txt_ACODPROD.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txt_ACODPROD.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_ACODPROD.Location = New System.Drawing.Point(158, 42)
        Me.txt_ACODPROD.MaxLength = 50
        Me.txt_ACODPROD.Name = "txt_ACODPROD"
        Me.txt_ACODPROD.Size = New System.Drawing.Size(311, 22)
        Me.txt_ACODPROD.TabIndex = 3
        Me.txt_ACODPROD.WordWrap = False
        '
        'but_BrowseLic
        '
        Me.but_BrowseLic.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.but_BrowseLic.Location = New System.Drawing.Point(8, 120)
        Me.but_BrowseLic.Name = "but_BrowseLic"
        Me.but_BrowseLic.Size = New System.Drawing.Size(112, 24)
        Me.but_BrowseLic.TabIndex = 7
        Me.but_BrowseLic.Text = "Copia &file licenza"
        '
        'frm_AcuLicenze
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(481, 149)
        Me.Controls.Add(Me.but_BrowseLic)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txt_ADESPRO)
        Me.Controls.Add(Me.txt_AKEYATT)
        Me.Controls.Add(Me.txt_ACODPROD)
        Me.Controls.Add(Me.but_MakeAlic)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_AcuLicenze"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GIS - Licenze Micro Focus COBOL"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class

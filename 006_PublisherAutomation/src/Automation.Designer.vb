Partial Class Automation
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Automation))
        Me.txtBrowse = New System.Windows.Forms.TextBox
        Me.txtSaveAs = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.btnSaveAs = New System.Windows.Forms.Button
        Me.btnConvert = New System.Windows.Forms.Button
        Me.PBar = New System.Windows.Forms.ProgressBar
        Me.OFD = New System.Windows.Forms.OpenFileDialog
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtBrowse
        '
        Me.txtBrowse.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtBrowse.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBrowse.Location = New System.Drawing.Point(36, 57)
        Me.txtBrowse.Name = "txtBrowse"
        Me.txtBrowse.ReadOnly = True
        Me.txtBrowse.Size = New System.Drawing.Size(328, 20)
        Me.txtBrowse.TabIndex = 0
        Me.txtBrowse.Text = ""
        '
        'txtSaveAs
        '
        Me.txtSaveAs.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtSaveAs.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSaveAs.Location = New System.Drawing.Point(36, 99)
        Me.txtSaveAs.Name = "txtSaveAs"
        Me.txtSaveAs.ReadOnly = True
        Me.txtSaveAs.Size = New System.Drawing.Size(328, 20)
        Me.txtSaveAs.TabIndex = 1
        Me.txtSaveAs.Text = ""
        '
        'btnBrowse
        '
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowse.Location = New System.Drawing.Point(372, 57)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(60, 23)
        Me.btnBrowse.TabIndex = 0
        Me.btnBrowse.Text = "Browse"
        '
        'btnSaveAs
        '
        Me.btnSaveAs.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSaveAs.Location = New System.Drawing.Point(372, 97)
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.Size = New System.Drawing.Size(60, 23)
        Me.btnSaveAs.TabIndex = 3
        Me.btnSaveAs.Text = "Save As"
        '
        'btnConvert
        '
        Me.btnConvert.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConvert.Location = New System.Drawing.Point(171, 128)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(88, 29)
        Me.btnConvert.TabIndex = 4
        Me.btnConvert.Text = "To &Unicode"
        '
        'PBar
        '
        Me.PBar.Location = New System.Drawing.Point(80, 167)
        Me.PBar.Maximum = 1000
        Me.PBar.Name = "PBar"
        Me.PBar.Size = New System.Drawing.Size(344, 16)
        Me.PBar.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(50, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(328, 24)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Encoding Conversion Utility for Khmer"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(275, 128)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 29)
        Me.Button1.TabIndex = 7
        Me.Button1.Text = "&Quit"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(24, 164)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 23)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Status:"
        '
        'Automation
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(458, 199)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PBar)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.btnSaveAs)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtSaveAs)
        Me.Controls.Add(Me.txtBrowse)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Automation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Script Tools Group (STG) of Example Fund"
        Me.ResumeLayout(False)

    End Sub

#End Region

    ' Fields ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Friend WithEvents txtBrowse As System.Windows.Forms.TextBox
    Friend WithEvents txtSaveAs As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents PBar As System.Windows.Forms.ProgressBar
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class

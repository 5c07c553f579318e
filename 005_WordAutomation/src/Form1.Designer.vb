Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend WithEvents progBar As System.Windows.Forms.ProgressBar
    Friend WithEvents progTimer As System.Windows.Forms.Timer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtBrowse As System.Windows.Forms.TextBox
    Friend WithEvents txtSaveAs As System.Windows.Forms.TextBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnSaveAs As System.Windows.Forms.Button
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.txtBrowse = New System.Windows.Forms.TextBox
        Me.txtSaveAs = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.btnSaveAs = New System.Windows.Forms.Button
        Me.btnConvert = New System.Windows.Forms.Button
        Me.OFD = New System.Windows.Forms.OpenFileDialog
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.progBar = New System.Windows.Forms.ProgressBar
        Me.progTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'txtBrowse
        '
        Me.txtBrowse.BackColor = System.Drawing.Color.White
        Me.txtBrowse.Location = New System.Drawing.Point(36, 57)
        Me.txtBrowse.Name = "txtBrowse"
        Me.txtBrowse.ReadOnly = True
        Me.txtBrowse.Size = New System.Drawing.Size(328, 20)
        Me.txtBrowse.TabIndex = 0
        '
        'txtSaveAs
        '
        Me.txtSaveAs.BackColor = System.Drawing.Color.White
        Me.txtSaveAs.Location = New System.Drawing.Point(36, 99)
        Me.txtSaveAs.Name = "txtSaveAs"
        Me.txtSaveAs.ReadOnly = True
        Me.txtSaveAs.Size = New System.Drawing.Size(328, 20)
        Me.txtSaveAs.TabIndex = 1
        '
        'btnBrowse
        '
        Me.btnBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowse.Location = New System.Drawing.Point(372, 57)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(60, 23)
        Me.btnBrowse.TabIndex = 2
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
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Navy
        Me.Label1.Location = New System.Drawing.Point(53, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(352, 24)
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
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "&Quit"
        '
        'progBar
        '
        Me.progBar.Location = New System.Drawing.Point(36, 174)
        Me.progBar.Name = "progBar"
        Me.progBar.Size = New System.Drawing.Size(328, 13)
        Me.progBar.TabIndex = 7
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(458, 199)
        Me.Controls.Add(Me.progBar)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.btnSaveAs)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtSaveAs)
        Me.Controls.Add(Me.txtBrowse)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Unicode Converter Project (UCP)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class

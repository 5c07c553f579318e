Partial Class Form1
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents unicodeTextArea As System.Windows.Forms.RichTextBox
    Friend WithEvents NonUnicodeTextArea As System.Windows.Forms.RichTextBox
    Friend WithEvents ConvertBtn As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents clearBtn As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents engineLabel As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.NonUnicodeTextArea = New System.Windows.Forms.RichTextBox
        Me.unicodeTextArea = New System.Windows.Forms.RichTextBox
        Me.ConvertBtn = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.clearBtn = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.engineLabel = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'NonUnicodeTextArea
        '
        Me.NonUnicodeTextArea.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NonUnicodeTextArea.Location = New System.Drawing.Point(32, 78)
        Me.NonUnicodeTextArea.Name = "NonUnicodeTextArea"
        Me.NonUnicodeTextArea.Size = New System.Drawing.Size(933, 148)
        Me.NonUnicodeTextArea.TabIndex = 0
        Me.NonUnicodeTextArea.Text = ""
        '
        'unicodeTextArea
        '
        Me.unicodeTextArea.Font = New System.Drawing.Font("Khmer Chrieng1", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.unicodeTextArea.Location = New System.Drawing.Point(32, 333)
        Me.unicodeTextArea.Name = "unicodeTextArea"
        Me.unicodeTextArea.Size = New System.Drawing.Size(933, 148)
        Me.unicodeTextArea.TabIndex = 1
        Me.unicodeTextArea.Text = ""
        '
        'ConvertBtn
        '
        Me.ConvertBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ConvertBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ConvertBtn.Location = New System.Drawing.Point(534, 245)
        Me.ConvertBtn.Name = "ConvertBtn"
        Me.ConvertBtn.Size = New System.Drawing.Size(133, 36)
        Me.ConvertBtn.TabIndex = 2
        Me.ConvertBtn.Text = "To &Unicode"
        '
        'label1
        '
        Me.label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.Location = New System.Drawing.Point(32, 54)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(224, 20)
        Me.label1.TabIndex = 3
        Me.label1.Text = "Non-Unicode Text Content:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(32, 304)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(204, 20)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Unicode Content:"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Navy
        Me.Label3.Location = New System.Drawing.Point(105, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(807, 29)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Encoding Conversion Utility for Khmer"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'clearBtn
        '
        Me.clearBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.clearBtn.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.clearBtn.Location = New System.Drawing.Point(682, 245)
        Me.clearBtn.Name = "clearBtn"
        Me.clearBtn.Size = New System.Drawing.Size(133, 36)
        Me.clearBtn.TabIndex = 8
        Me.clearBtn.Text = "&Clear All"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.Label4.Location = New System.Drawing.Point(32, 510)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(126, 20)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "You are using:  "
        '
        'engineLabel
        '
        Me.engineLabel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(178, Byte))
        Me.engineLabel.Location = New System.Drawing.Point(162, 510)
        Me.engineLabel.Name = "engineLabel"
        Me.engineLabel.Size = New System.Drawing.Size(370, 20)
        Me.engineLabel.TabIndex = 11
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(830, 245)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(132, 36)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "&Quit"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(30, 256)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(118, 30)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Choose Font:"
        '
        'ComboBox1
        '
        Me.ComboBox1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.Items.AddRange(New Object() {"Limon Family", "ABC Family", "ABC Zero SPACE", "Khek Family", "FK Family", "Bhatambang and Shiemreap Font", "APSARA Font", "VORLEAK Font", "NORLEAK Font"})
        Me.ComboBox1.Location = New System.Drawing.Point(158, 250)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(315, 27)
        Me.ComboBox1.TabIndex = 14
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(16, 38)
        Me.ClientSize = New System.Drawing.Size(806, 459)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.engineLabel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.clearBtn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.ConvertBtn)
        Me.Controls.Add(Me.unicodeTextArea)
        Me.Controls.Add(Me.NonUnicodeTextArea)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Example Language Lab"
        Me.ResumeLayout(False)

    End Sub

End Class

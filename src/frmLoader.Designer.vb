<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLoader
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLoader))
        Me.cmbSerialPort = New System.Windows.Forms.ComboBox()
        Me.cmdPolku = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.cmdAsenna = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdOpen = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Frame2 = New System.Windows.Forms.GroupBox()
        Me.OptionLataus4 = New System.Windows.Forms.RadioButton()
        Me.OptionLataus3 = New System.Windows.Forms.RadioButton()
        Me.OptionLataus2 = New System.Windows.Forms.RadioButton()
        Me.OptionLataus1 = New System.Windows.Forms.RadioButton()
        Me.OptionLataus0 = New System.Windows.Forms.RadioButton()
        Me.cmdInfo = New System.Windows.Forms.Button()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.GroupBoxService = New System.Windows.Forms.GroupBox()
        Me.txtSerialNumber = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Frame2.SuspendLayout()
        Me.Frame3.SuspendLayout()
        Me.GroupBoxService.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmbSerialPort
        '
        Me.cmbSerialPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSerialPort.FormattingEnabled = True
        Me.cmbSerialPort.Location = New System.Drawing.Point(9, 22)
        Me.cmbSerialPort.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbSerialPort.Name = "cmbSerialPort"
        Me.cmbSerialPort.Size = New System.Drawing.Size(256, 28)
        Me.cmbSerialPort.TabIndex = 0
        '
        'cmdPolku
        '
        Me.cmdPolku.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmdPolku.FormattingEnabled = True
        Me.cmdPolku.Location = New System.Drawing.Point(13, 30)
        Me.cmdPolku.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPolku.Name = "cmdPolku"
        Me.cmdPolku.Size = New System.Drawing.Size(540, 28)
        Me.cmdPolku.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 10)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(109, 17)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Caliper software"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.ForeColor = System.Drawing.Color.SteelBlue
        Me.ProgressBar1.Location = New System.Drawing.Point(13, 240)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar1.MarqueeAnimationSpeed = 0
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(565, 27)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 6
        '
        'cmdAsenna
        '
        Me.cmdAsenna.Location = New System.Drawing.Point(585, 95)
        Me.cmdAsenna.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdAsenna.Name = "cmdAsenna"
        Me.cmdAsenna.Size = New System.Drawing.Size(132, 42)
        Me.cmdAsenna.TabIndex = 7
        Me.cmdAsenna.Text = "Load"
        Me.cmdAsenna.UseVisualStyleBackColor = True
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(585, 159)
        Me.cmdClose.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(132, 42)
        Me.cmdClose.TabIndex = 9
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.Location = New System.Drawing.Point(585, 30)
        Me.cmdOpen.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(132, 42)
        Me.cmdOpen.TabIndex = 10
        Me.cmdOpen.Text = "Avaa"
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(585, 242)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 25)
        Me.Label1.TabIndex = 12
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Frame2
        '
        Me.Frame2.Controls.Add(Me.OptionLataus4)
        Me.Frame2.Controls.Add(Me.OptionLataus3)
        Me.Frame2.Controls.Add(Me.OptionLataus2)
        Me.Frame2.Controls.Add(Me.OptionLataus1)
        Me.Frame2.Controls.Add(Me.OptionLataus0)
        Me.Frame2.Location = New System.Drawing.Point(291, 65)
        Me.Frame2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Frame2.Size = New System.Drawing.Size(288, 170)
        Me.Frame2.TabIndex = 13
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Caliper"
        '
        'OptionLataus4
        '
        Me.OptionLataus4.AutoSize = True
        Me.OptionLataus4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionLataus4.Location = New System.Drawing.Point(13, 105)
        Me.OptionLataus4.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionLataus4.Name = "OptionLataus4"
        Me.OptionLataus4.Size = New System.Drawing.Size(98, 22)
        Me.OptionLataus4.TabIndex = 4
        Me.OptionLataus4.TabStop = True
        Me.OptionLataus4.Tag = "4"
        Me.OptionLataus4.Text = "BT Caliper"
        Me.OptionLataus4.UseVisualStyleBackColor = True
        '
        'OptionLataus3
        '
        Me.OptionLataus3.AutoSize = True
        Me.OptionLataus3.Location = New System.Drawing.Point(107, 133)
        Me.OptionLataus3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionLataus3.Name = "OptionLataus3"
        Me.OptionLataus3.Size = New System.Drawing.Size(140, 24)
        Me.OptionLataus3.TabIndex = 3
        Me.OptionLataus3.TabStop = True
        Me.OptionLataus3.Tag = "3"
        Me.OptionLataus3.Text = "Teksti-tiedosto"
        Me.OptionLataus3.UseVisualStyleBackColor = True
        '
        'OptionLataus2
        '
        Me.OptionLataus2.AutoSize = True
        Me.OptionLataus2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionLataus2.Location = New System.Drawing.Point(13, 133)
        Me.OptionLataus2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionLataus2.Name = "OptionLataus2"
        Me.OptionLataus2.Size = New System.Drawing.Size(81, 22)
        Me.OptionLataus2.TabIndex = 2
        Me.OptionLataus2.TabStop = True
        Me.OptionLataus2.Tag = "2"
        Me.OptionLataus2.Text = "2000EX"
        Me.OptionLataus2.UseVisualStyleBackColor = True
        '
        'OptionLataus1
        '
        Me.OptionLataus1.AutoSize = True
        Me.OptionLataus1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionLataus1.Location = New System.Drawing.Point(13, 65)
        Me.OptionLataus1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionLataus1.Name = "OptionLataus1"
        Me.OptionLataus1.Size = New System.Drawing.Size(259, 40)
        Me.OptionLataus1.TabIndex = 1
        Me.OptionLataus1.TabStop = True
        Me.OptionLataus1.Tag = "1"
        Me.OptionLataus1.Text = "Excaliper / 2000GR / 45GR / WRC" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "TWC / Racal / RC2 / RC3H / EXL II"
        Me.OptionLataus1.UseVisualStyleBackColor = True
        '
        'OptionLataus0
        '
        Me.OptionLataus0.AutoSize = True
        Me.OptionLataus0.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionLataus0.Location = New System.Drawing.Point(13, 26)
        Me.OptionLataus0.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.OptionLataus0.Name = "OptionLataus0"
        Me.OptionLataus0.Size = New System.Drawing.Size(260, 40)
        Me.OptionLataus0.TabIndex = 0
        Me.OptionLataus0.TabStop = True
        Me.OptionLataus0.Tag = "0"
        Me.OptionLataus0.Text = "Excaliper II / Sonar Caliper / WRC II" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Racal II / TWC II / EXL III"
        Me.OptionLataus0.UseVisualStyleBackColor = True
        '
        'cmdInfo
        '
        Me.cmdInfo.Location = New System.Drawing.Point(561, 30)
        Me.cmdInfo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.cmdInfo.Name = "cmdInfo"
        Me.cmdInfo.Size = New System.Drawing.Size(20, 23)
        Me.cmdInfo.TabIndex = 14
        Me.cmdInfo.Text = "?"
        Me.cmdInfo.UseVisualStyleBackColor = True
        Me.cmdInfo.Visible = False
        '
        'Frame3
        '
        Me.Frame3.Controls.Add(Me.cmbSerialPort)
        Me.Frame3.Location = New System.Drawing.Point(13, 65)
        Me.Frame3.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.Padding = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Frame3.Size = New System.Drawing.Size(272, 86)
        Me.Frame3.TabIndex = 15
        Me.Frame3.TabStop = False
        Me.Frame3.Text = "Port"
        '
        'GroupBoxService
        '
        Me.GroupBoxService.Controls.Add(Me.txtSerialNumber)
        Me.GroupBoxService.Controls.Add(Me.Label2)
        Me.GroupBoxService.Location = New System.Drawing.Point(12, 155)
        Me.GroupBoxService.Name = "GroupBoxService"
        Me.GroupBoxService.Size = New System.Drawing.Size(269, 78)
        Me.GroupBoxService.TabIndex = 16
        Me.GroupBoxService.TabStop = False
        Me.GroupBoxService.Text = "Service"
        Me.GroupBoxService.Visible = False
        '
        'txtSerialNumber
        '
        Me.txtSerialNumber.Location = New System.Drawing.Point(10, 43)
        Me.txtSerialNumber.MaxLength = 5
        Me.txtSerialNumber.Name = "txtSerialNumber"
        Me.txtSerialNumber.Size = New System.Drawing.Size(69, 26)
        Me.txtSerialNumber.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(113, 20)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Serial number"
        '
        'frmLoader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(733, 278)
        Me.Controls.Add(Me.GroupBoxService)
        Me.Controls.Add(Me.Frame3)
        Me.Controls.Add(Me.cmdInfo)
        Me.Controls.Add(Me.Frame2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdOpen)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdAsenna)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmdPolku)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.Name = "frmLoader"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Loader"
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame3.ResumeLayout(False)
        Me.GroupBoxService.ResumeLayout(False)
        Me.GroupBoxService.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbSerialPort As System.Windows.Forms.ComboBox
    Friend WithEvents cmdPolku As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdAsenna As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents OptionLataus4 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionLataus3 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionLataus2 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionLataus1 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionLataus0 As System.Windows.Forms.RadioButton
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents GroupBoxService As System.Windows.Forms.GroupBox
    Friend WithEvents txtSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class

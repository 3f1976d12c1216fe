<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSettings))
        Me.Frame2 = New System.Windows.Forms.GroupBox
        Me.Option5 = New System.Windows.Forms.RadioButton
        Me.Option4 = New System.Windows.Forms.RadioButton
        Me.Frame1 = New System.Windows.Forms.GroupBox
        Me.Text1 = New System.Windows.Forms.TextBox
        Me.Option3 = New System.Windows.Forms.RadioButton
        Me.Option2 = New System.Windows.Forms.RadioButton
        Me.Option1 = New System.Windows.Forms.RadioButton
        Me.Frame4 = New System.Windows.Forms.GroupBox
        Me.Option11 = New System.Windows.Forms.RadioButton
        Me.Option10 = New System.Windows.Forms.RadioButton
        Me.Option9 = New System.Windows.Forms.RadioButton
        Me.Option8 = New System.Windows.Forms.RadioButton
        Me.Command1 = New System.Windows.Forms.Button
        Me.VirtualGroup = New System.Windows.Forms.GroupBox
        Me.CheckBoxPermanent = New System.Windows.Forms.CheckBox
        Me.cmbCaliper = New System.Windows.Forms.ComboBox
        Me.cmbVirtual = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Frame2.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.Frame4.SuspendLayout()
        Me.VirtualGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame2
        '
        Me.Frame2.Controls.Add(Me.Option5)
        Me.Frame2.Controls.Add(Me.Option4)
        Me.Frame2.Location = New System.Drawing.Point(11, 10)
        Me.Frame2.Margin = New System.Windows.Forms.Padding(4)
        Me.Frame2.Name = "Frame2"
        Me.Frame2.Padding = New System.Windows.Forms.Padding(4)
        Me.Frame2.Size = New System.Drawing.Size(260, 62)
        Me.Frame2.TabIndex = 0
        Me.Frame2.TabStop = False
        Me.Frame2.Text = "Frame2"
        '
        'Option5
        '
        Me.Option5.AutoSize = True
        Me.Option5.Location = New System.Drawing.Point(132, 26)
        Me.Option5.Margin = New System.Windows.Forms.Padding(4)
        Me.Option5.Name = "Option5"
        Me.Option5.Size = New System.Drawing.Size(81, 24)
        Me.Option5.TabIndex = 1
        Me.Option5.TabStop = True
        Me.Option5.Text = "Cyrillic"
        Me.Option5.UseVisualStyleBackColor = True
        '
        'Option4
        '
        Me.Option4.AutoSize = True
        Me.Option4.Location = New System.Drawing.Point(17, 26)
        Me.Option4.Margin = New System.Windows.Forms.Padding(4)
        Me.Option4.Name = "Option4"
        Me.Option4.Size = New System.Drawing.Size(67, 24)
        Me.Option4.TabIndex = 0
        Me.Option4.TabStop = True
        Me.Option4.Text = "Latin"
        Me.Option4.UseVisualStyleBackColor = True
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.Text1)
        Me.Frame1.Controls.Add(Me.Option3)
        Me.Frame1.Controls.Add(Me.Option2)
        Me.Frame1.Controls.Add(Me.Option1)
        Me.Frame1.Location = New System.Drawing.Point(11, 80)
        Me.Frame1.Margin = New System.Windows.Forms.Padding(4)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Padding = New System.Windows.Forms.Padding(4)
        Me.Frame1.Size = New System.Drawing.Size(260, 98)
        Me.Frame1.TabIndex = 1
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Frame1"
        '
        'Text1
        '
        Me.Text1.Location = New System.Drawing.Point(153, 60)
        Me.Text1.Margin = New System.Windows.Forms.Padding(4)
        Me.Text1.Name = "Text1"
        Me.Text1.Size = New System.Drawing.Size(64, 26)
        Me.Text1.TabIndex = 3
        '
        'Option3
        '
        Me.Option3.AutoSize = True
        Me.Option3.Location = New System.Drawing.Point(17, 60)
        Me.Option3.Margin = New System.Windows.Forms.Padding(4)
        Me.Option3.Name = "Option3"
        Me.Option3.Size = New System.Drawing.Size(88, 24)
        Me.Option3.TabIndex = 2
        Me.Option3.TabStop = True
        Me.Option3.Text = "Custom"
        Me.Option3.UseVisualStyleBackColor = True
        '
        'Option2
        '
        Me.Option2.AutoSize = True
        Me.Option2.Location = New System.Drawing.Point(132, 32)
        Me.Option2.Margin = New System.Windows.Forms.Padding(4)
        Me.Option2.Name = "Option2"
        Me.Option2.Size = New System.Drawing.Size(117, 24)
        Me.Option2.TabIndex = 1
        Me.Option2.TabStop = True
        Me.Option2.Text = "TAB. chr(9)"
        Me.Option2.UseVisualStyleBackColor = True
        '
        'Option1
        '
        Me.Option1.AutoSize = True
        Me.Option1.Location = New System.Drawing.Point(17, 32)
        Me.Option1.Margin = New System.Windows.Forms.Padding(4)
        Me.Option1.Name = "Option1"
        Me.Option1.Size = New System.Drawing.Size(127, 24)
        Me.Option1.TabIndex = 0
        Me.Option1.TabStop = True
        Me.Option1.Text = "SPC, chr(32)"
        Me.Option1.UseVisualStyleBackColor = True
        '
        'Frame4
        '
        Me.Frame4.Controls.Add(Me.Option11)
        Me.Frame4.Controls.Add(Me.Option10)
        Me.Frame4.Controls.Add(Me.Option9)
        Me.Frame4.Controls.Add(Me.Option8)
        Me.Frame4.Location = New System.Drawing.Point(11, 186)
        Me.Frame4.Margin = New System.Windows.Forms.Padding(4)
        Me.Frame4.Name = "Frame4"
        Me.Frame4.Padding = New System.Windows.Forms.Padding(4)
        Me.Frame4.Size = New System.Drawing.Size(260, 98)
        Me.Frame4.TabIndex = 2
        Me.Frame4.TabStop = False
        Me.Frame4.Text = "Frame4"
        '
        'Option11
        '
        Me.Option11.AutoSize = True
        Me.Option11.Location = New System.Drawing.Point(132, 52)
        Me.Option11.Margin = New System.Windows.Forms.Padding(4)
        Me.Option11.Name = "Option11"
        Me.Option11.Size = New System.Drawing.Size(93, 24)
        Me.Option11.TabIndex = 4
        Me.Option11.TabStop = True
        Me.Option11.Text = "Deutsch"
        Me.Option11.UseVisualStyleBackColor = True
        '
        'Option10
        '
        Me.Option10.AutoSize = True
        Me.Option10.Location = New System.Drawing.Point(17, 52)
        Me.Option10.Margin = New System.Windows.Forms.Padding(4)
        Me.Option10.Name = "Option10"
        Me.Option10.Size = New System.Drawing.Size(91, 24)
        Me.Option10.TabIndex = 3
        Me.Option10.TabStop = True
        Me.Option10.Text = "Russian"
        Me.Option10.UseVisualStyleBackColor = True
        '
        'Option9
        '
        Me.Option9.AutoSize = True
        Me.Option9.Location = New System.Drawing.Point(132, 23)
        Me.Option9.Margin = New System.Windows.Forms.Padding(4)
        Me.Option9.Name = "Option9"
        Me.Option9.Size = New System.Drawing.Size(85, 24)
        Me.Option9.TabIndex = 2
        Me.Option9.TabStop = True
        Me.Option9.Text = "English"
        Me.Option9.UseVisualStyleBackColor = True
        '
        'Option8
        '
        Me.Option8.AutoSize = True
        Me.Option8.Location = New System.Drawing.Point(17, 23)
        Me.Option8.Margin = New System.Windows.Forms.Padding(4)
        Me.Option8.Name = "Option8"
        Me.Option8.Size = New System.Drawing.Size(77, 24)
        Me.Option8.TabIndex = 1
        Me.Option8.TabStop = True
        Me.Option8.Text = "Suomi"
        Me.Option8.UseVisualStyleBackColor = True
        '
        'Command1
        '
        Me.Command1.Location = New System.Drawing.Point(279, 351)
        Me.Command1.Margin = New System.Windows.Forms.Padding(4)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(112, 47)
        Me.Command1.TabIndex = 3
        Me.Command1.Text = "Button1"
        Me.Command1.UseVisualStyleBackColor = True
        '
        'VirtualGroup
        '
        Me.VirtualGroup.Controls.Add(Me.CheckBoxPermanent)
        Me.VirtualGroup.Controls.Add(Me.cmbCaliper)
        Me.VirtualGroup.Controls.Add(Me.cmbVirtual)
        Me.VirtualGroup.Controls.Add(Me.Label2)
        Me.VirtualGroup.Controls.Add(Me.Label1)
        Me.VirtualGroup.Location = New System.Drawing.Point(16, 294)
        Me.VirtualGroup.Margin = New System.Windows.Forms.Padding(4)
        Me.VirtualGroup.Name = "VirtualGroup"
        Me.VirtualGroup.Padding = New System.Windows.Forms.Padding(4)
        Me.VirtualGroup.Size = New System.Drawing.Size(255, 110)
        Me.VirtualGroup.TabIndex = 4
        Me.VirtualGroup.TabStop = False
        Me.VirtualGroup.Text = "Virtual Serial Port Settings"
        '
        'CheckBoxPermanent
        '
        Me.CheckBoxPermanent.AutoSize = True
        Me.CheckBoxPermanent.Location = New System.Drawing.Point(13, 80)
        Me.CheckBoxPermanent.Name = "CheckBoxPermanent"
        Me.CheckBoxPermanent.Size = New System.Drawing.Size(112, 24)
        Me.CheckBoxPermanent.TabIndex = 4
        Me.CheckBoxPermanent.Text = "Permanent"
        Me.CheckBoxPermanent.UseVisualStyleBackColor = True
        '
        'cmbCaliper
        '
        Me.cmbCaliper.FormattingEnabled = True
        Me.cmbCaliper.Location = New System.Drawing.Point(134, 44)
        Me.cmbCaliper.Name = "cmbCaliper"
        Me.cmbCaliper.Size = New System.Drawing.Size(103, 28)
        Me.cmbCaliper.TabIndex = 3
        '
        'cmbVirtual
        '
        Me.cmbVirtual.FormattingEnabled = True
        Me.cmbVirtual.Location = New System.Drawing.Point(12, 44)
        Me.cmbVirtual.Name = "cmbVirtual"
        Me.cmbVirtual.Size = New System.Drawing.Size(104, 28)
        Me.cmbVirtual.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(131, 25)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(146, 20)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Caliper Serial Port"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 25)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(139, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Virtual Serial port"
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(396, 413)
        Me.Controls.Add(Me.VirtualGroup)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.Frame4)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.Frame2)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSettings"
        Me.Frame2.ResumeLayout(False)
        Me.Frame2.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.Frame4.ResumeLayout(False)
        Me.Frame4.PerformLayout()
        Me.VirtualGroup.ResumeLayout(False)
        Me.VirtualGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Frame2 As System.Windows.Forms.GroupBox
    Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents Frame4 As System.Windows.Forms.GroupBox
    Friend WithEvents Command1 As System.Windows.Forms.Button
    Friend WithEvents Option5 As System.Windows.Forms.RadioButton
    Friend WithEvents Option4 As System.Windows.Forms.RadioButton
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents Option3 As System.Windows.Forms.RadioButton
    Friend WithEvents Option2 As System.Windows.Forms.RadioButton
    Friend WithEvents Option1 As System.Windows.Forms.RadioButton
    Friend WithEvents Option11 As System.Windows.Forms.RadioButton
    Friend WithEvents Option10 As System.Windows.Forms.RadioButton
    Friend WithEvents Option9 As System.Windows.Forms.RadioButton
    Friend WithEvents Option8 As System.Windows.Forms.RadioButton
    Friend WithEvents VirtualGroup As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbCaliper As System.Windows.Forms.ComboBox
    Friend WithEvents cmbVirtual As System.Windows.Forms.ComboBox
    Friend WithEvents CheckBoxPermanent As System.Windows.Forms.CheckBox
End Class

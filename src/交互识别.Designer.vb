<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class 交互识别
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(交互识别))
        Me.P2 = New System.Windows.Forms.PictureBox
        Me.OpenCSV = New System.Windows.Forms.Button
        Me.Button31 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.TDist = New System.Windows.Forms.TextBox
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.Ra = New System.Windows.Forms.Label
        Me.B剖面线 = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.GRAD = New System.Windows.Forms.Label
        Me.Chazhi = New System.Windows.Forms.ComboBox
        Me.Out = New System.Windows.Forms.Button
        Me.AutoRec = New System.Windows.Forms.Button
        Me.TransectCombo = New System.Windows.Forms.ComboBox
        Me.Filecombo = New System.Windows.Forms.ComboBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.OpenCSVDialog = New System.Windows.Forms.OpenFileDialog
        CType(Me.P2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'P2
        '
        Me.P2.Location = New System.Drawing.Point(149, 2)
        Me.P2.Margin = New System.Windows.Forms.Padding(4)
        Me.P2.MaximumSize = New System.Drawing.Size(26667, 25000)
        Me.P2.Name = "P2"
        Me.P2.Size = New System.Drawing.Size(1750, 1018)
        Me.P2.TabIndex = 35
        Me.P2.TabStop = False
        '
        'OpenCSV
        '
        Me.OpenCSV.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OpenCSV.Location = New System.Drawing.Point(2, 2)
        Me.OpenCSV.Margin = New System.Windows.Forms.Padding(4)
        Me.OpenCSV.Name = "OpenCSV"
        Me.OpenCSV.Size = New System.Drawing.Size(127, 38)
        Me.OpenCSV.TabIndex = 82
        Me.OpenCSV.Text = "OpenFile"
        Me.OpenCSV.UseVisualStyleBackColor = True
        '
        'Button31
        '
        Me.Button31.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button31.Location = New System.Drawing.Point(5, 178)
        Me.Button31.Margin = New System.Windows.Forms.Padding(4)
        Me.Button31.Name = "Button31"
        Me.Button31.Size = New System.Drawing.Size(127, 38)
        Me.Button31.TabIndex = 37
        Me.Button31.Text = "Nex_Ima(X)"
        Me.Button31.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(5, 479)
        Me.Button3.Margin = New System.Windows.Forms.Padding(4)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(127, 38)
        Me.Button3.TabIndex = 41
        Me.Button3.Text = "Del(Q)"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.Location = New System.Drawing.Point(5, 96)
        Me.Button4.Margin = New System.Windows.Forms.Padding(4)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(127, 38)
        Me.Button4.TabIndex = 45
        Me.Button4.Text = "Pre_Ima(Z)"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'TDist
        '
        Me.TDist.BackColor = System.Drawing.SystemColors.Window
        Me.TDist.Enabled = False
        Me.TDist.Font = New System.Drawing.Font("Arial Narrow", 16.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TDist.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TDist.Location = New System.Drawing.Point(5, 21)
        Me.TDist.Margin = New System.Windows.Forms.Padding(4)
        Me.TDist.Name = "TDist"
        Me.TDist.Size = New System.Drawing.Size(127, 38)
        Me.TDist.TabIndex = 46
        Me.TDist.Text = "NULL"
        '
        'Button9
        '
        Me.Button9.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button9.Location = New System.Drawing.Point(5, 344)
        Me.Button9.Margin = New System.Windows.Forms.Padding(4)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(127, 38)
        Me.Button9.TabIndex = 51
        Me.Button9.Text = "Nex_Tran(S)"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.Location = New System.Drawing.Point(5, 262)
        Me.Button8.Margin = New System.Windows.Forms.Padding(4)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(127, 38)
        Me.Button8.TabIndex = 52
        Me.Button8.Text = "Pre_Tran(A)"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.Location = New System.Drawing.Point(89, 422)
        Me.Button5.Margin = New System.Windows.Forms.Padding(4)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(38, 38)
        Me.Button5.TabIndex = 77
        Me.Button5.Text = "+"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button10.Location = New System.Drawing.Point(5, 422)
        Me.Button10.Margin = New System.Windows.Forms.Padding(4)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(38, 38)
        Me.Button10.TabIndex = 78
        Me.Button10.Text = "--"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Ra
        '
        Me.Ra.AutoSize = True
        Me.Ra.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ra.Location = New System.Drawing.Point(56, 429)
        Me.Ra.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Ra.Name = "Ra"
        Me.Ra.Size = New System.Drawing.Size(19, 24)
        Me.Ra.TabIndex = 79
        Me.Ra.Text = "8"
        Me.Ra.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'B剖面线
        '
        Me.B剖面线.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.B剖面线.Location = New System.Drawing.Point(5, 558)
        Me.B剖面线.Margin = New System.Windows.Forms.Padding(4)
        Me.B剖面线.Name = "B剖面线"
        Me.B剖面线.Size = New System.Drawing.Size(127, 38)
        Me.B剖面线.TabIndex = 73
        Me.B剖面线.Text = "Draw Tra"
        Me.B剖面线.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.GRAD)
        Me.Panel1.Controls.Add(Me.Chazhi)
        Me.Panel1.Controls.Add(Me.Out)
        Me.Panel1.Controls.Add(Me.AutoRec)
        Me.Panel1.Controls.Add(Me.TransectCombo)
        Me.Panel1.Controls.Add(Me.TDist)
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.Filecombo)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.B剖面线)
        Me.Panel1.Controls.Add(Me.Button31)
        Me.Panel1.Controls.Add(Me.Button8)
        Me.Panel1.Controls.Add(Me.Button10)
        Me.Panel1.Controls.Add(Me.Ra)
        Me.Panel1.Controls.Add(Me.Button9)
        Me.Panel1.Controls.Add(Me.Button5)
        Me.Panel1.Location = New System.Drawing.Point(2, 87)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(135, 902)
        Me.Panel1.TabIndex = 84
        Me.Panel1.Visible = False
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(4, 753)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(127, 38)
        Me.Button1.TabIndex = 93
        Me.Button1.Text = "Auto Check"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GRAD
        '
        Me.GRAD.AutoSize = True
        Me.GRAD.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GRAD.Location = New System.Drawing.Point(13, 711)
        Me.GRAD.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.GRAD.Name = "GRAD"
        Me.GRAD.Size = New System.Drawing.Size(58, 24)
        Me.GRAD.TabIndex = 92
        Me.GRAD.Text = "GRAD"
        '
        'Chazhi
        '
        Me.Chazhi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Chazhi.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chazhi.FormattingEnabled = True
        Me.Chazhi.Location = New System.Drawing.Point(3, 797)
        Me.Chazhi.Name = "Chazhi"
        Me.Chazhi.Size = New System.Drawing.Size(127, 32)
        Me.Chazhi.TabIndex = 90
        '
        'Out
        '
        Me.Out.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Out.Location = New System.Drawing.Point(4, 832)
        Me.Out.Margin = New System.Windows.Forms.Padding(4)
        Me.Out.Name = "Out"
        Me.Out.Size = New System.Drawing.Size(127, 38)
        Me.Out.TabIndex = 89
        Me.Out.Text = "Output RGB"
        Me.Out.UseVisualStyleBackColor = True
        Me.Out.Visible = False
        '
        'AutoRec
        '
        Me.AutoRec.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoRec.Location = New System.Drawing.Point(4, 606)
        Me.AutoRec.Margin = New System.Windows.Forms.Padding(4)
        Me.AutoRec.Name = "AutoRec"
        Me.AutoRec.Size = New System.Drawing.Size(127, 38)
        Me.AutoRec.TabIndex = 88
        Me.AutoRec.Text = "Auto Rec"
        Me.AutoRec.UseVisualStyleBackColor = True
        '
        'TransectCombo
        '
        Me.TransectCombo.CausesValidation = False
        Me.TransectCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TransectCombo.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TransectCombo.FormattingEnabled = True
        Me.TransectCombo.Location = New System.Drawing.Point(5, 308)
        Me.TransectCombo.Name = "TransectCombo"
        Me.TransectCombo.Size = New System.Drawing.Size(125, 32)
        Me.TransectCombo.TabIndex = 81
        '
        'Filecombo
        '
        Me.Filecombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Filecombo.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Filecombo.FormattingEnabled = True
        Me.Filecombo.Location = New System.Drawing.Point(5, 142)
        Me.Filecombo.Name = "Filecombo"
        Me.Filecombo.Size = New System.Drawing.Size(127, 32)
        Me.Filecombo.TabIndex = 80
        '
        'Button6
        '
        Me.Button6.Font = New System.Drawing.Font("Arial Narrow", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.Location = New System.Drawing.Point(3, 49)
        Me.Button6.Margin = New System.Windows.Forms.Padding(4)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(127, 38)
        Me.Button6.TabIndex = 88
        Me.Button6.Text = "Save"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'OpenCSVDialog
        '
        Me.OpenCSVDialog.Filter = "CAS file(*.cas)|*.cas"
        '
        '交互识别
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1276, 1046)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.OpenCSV)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.P2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "交互识别"
        Me.RightToLeftLayout = True
        Me.Text = "CASPRS"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.P2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents P2 As System.Windows.Forms.PictureBox
    Friend WithEvents OpenCSV As System.Windows.Forms.Button
    Friend WithEvents Button31 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TDist As System.Windows.Forms.TextBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Ra As System.Windows.Forms.Label
    Friend WithEvents B剖面线 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Filecombo As System.Windows.Forms.ComboBox
    Friend WithEvents TransectCombo As System.Windows.Forms.ComboBox
    Friend WithEvents OpenCSVDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents AutoRec As System.Windows.Forms.Button
    Friend WithEvents Out As System.Windows.Forms.Button
    Friend WithEvents Chazhi As System.Windows.Forms.ComboBox
    Friend WithEvents GRAD As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class

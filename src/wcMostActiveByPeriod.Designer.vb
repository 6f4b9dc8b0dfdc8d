<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class wcMostActiveByPeriod
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tbSetTime1 = New System.Windows.Forms.TextBox()
        Me.tbSetTime2 = New System.Windows.Forms.TextBox()
        Me.tbSetTime3 = New System.Windows.Forms.TextBox()
        Me.tbSetTime4 = New System.Windows.Forms.TextBox()
        Me.lbMin1 = New System.Windows.Forms.Label()
        Me.lbMin2 = New System.Windows.Forms.Label()
        Me.lbMin3 = New System.Windows.Forms.Label()
        Me.lbMin4 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tbSetTime1
        '
        Me.tbSetTime1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.tbSetTime1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbSetTime1.ForeColor = System.Drawing.Color.Navy
        Me.tbSetTime1.Location = New System.Drawing.Point(57, 459)
        Me.tbSetTime1.MaxLength = 3
        Me.tbSetTime1.Name = "tbSetTime1"
        Me.tbSetTime1.Size = New System.Drawing.Size(100, 20)
        Me.tbSetTime1.TabIndex = 1
        Me.tbSetTime1.Tag = "1"
        '
        'tbSetTime2
        '
        Me.tbSetTime2.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.tbSetTime2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbSetTime2.ForeColor = System.Drawing.Color.Navy
        Me.tbSetTime2.Location = New System.Drawing.Point(57, 502)
        Me.tbSetTime2.MaxLength = 3
        Me.tbSetTime2.Name = "tbSetTime2"
        Me.tbSetTime2.Size = New System.Drawing.Size(100, 20)
        Me.tbSetTime2.TabIndex = 2
        Me.tbSetTime2.Tag = "2"
        '
        'tbSetTime3
        '
        Me.tbSetTime3.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.tbSetTime3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbSetTime3.ForeColor = System.Drawing.Color.Navy
        Me.tbSetTime3.Location = New System.Drawing.Point(57, 549)
        Me.tbSetTime3.MaxLength = 3
        Me.tbSetTime3.Name = "tbSetTime3"
        Me.tbSetTime3.Size = New System.Drawing.Size(100, 20)
        Me.tbSetTime3.TabIndex = 3
        Me.tbSetTime3.Tag = "3"
        '
        'tbSetTime4
        '
        Me.tbSetTime4.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.tbSetTime4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbSetTime4.ForeColor = System.Drawing.Color.Navy
        Me.tbSetTime4.Location = New System.Drawing.Point(57, 595)
        Me.tbSetTime4.MaxLength = 3
        Me.tbSetTime4.Name = "tbSetTime4"
        Me.tbSetTime4.Size = New System.Drawing.Size(100, 20)
        Me.tbSetTime4.TabIndex = 4
        Me.tbSetTime4.Tag = "4"
        '
        'lbMin1
        '
        Me.lbMin1.AutoSize = True
        Me.lbMin1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lbMin1.ForeColor = System.Drawing.Color.Yellow
        Me.lbMin1.Location = New System.Drawing.Point(177, 462)
        Me.lbMin1.Name = "lbMin1"
        Me.lbMin1.Size = New System.Drawing.Size(41, 13)
        Me.lbMin1.TabIndex = 5
        Me.lbMin1.Text = "Min(s)"
        '
        'lbMin2
        '
        Me.lbMin2.AutoSize = True
        Me.lbMin2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lbMin2.ForeColor = System.Drawing.Color.Yellow
        Me.lbMin2.Location = New System.Drawing.Point(177, 502)
        Me.lbMin2.Name = "lbMin2"
        Me.lbMin2.Size = New System.Drawing.Size(41, 13)
        Me.lbMin2.TabIndex = 6
        Me.lbMin2.Text = "Min(s)"
        '
        'lbMin3
        '
        Me.lbMin3.AutoSize = True
        Me.lbMin3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lbMin3.ForeColor = System.Drawing.Color.Yellow
        Me.lbMin3.Location = New System.Drawing.Point(177, 549)
        Me.lbMin3.Name = "lbMin3"
        Me.lbMin3.Size = New System.Drawing.Size(41, 13)
        Me.lbMin3.TabIndex = 7
        Me.lbMin3.Text = "Min(s)"
        '
        'lbMin4
        '
        Me.lbMin4.AutoSize = True
        Me.lbMin4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(222, Byte))
        Me.lbMin4.ForeColor = System.Drawing.Color.Yellow
        Me.lbMin4.Location = New System.Drawing.Point(177, 595)
        Me.lbMin4.Name = "lbMin4"
        Me.lbMin4.Size = New System.Drawing.Size(41, 13)
        Me.lbMin4.TabIndex = 8
        Me.lbMin4.Text = "Min(s)"
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1141, 651)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'ToolTip1
        '
        Me.ToolTip1.Active = False
        Me.ToolTip1.AutomaticDelay = 1000
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.BackColor = System.Drawing.Color.White
        Me.ToolTip1.ForeColor = System.Drawing.Color.DarkBlue
        Me.ToolTip1.InitialDelay = 100
        Me.ToolTip1.IsBalloon = True
        Me.ToolTip1.ReshowDelay = 100
        Me.ToolTip1.ShowAlways = True
        Me.ToolTip1.StripAmpersands = True
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Info guide"
        Me.ToolTip1.UseAnimation = False
        Me.ToolTip1.UseFading = False
        '
        'wcMostActiveByPeriod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lbMin4)
        Me.Controls.Add(Me.lbMin3)
        Me.Controls.Add(Me.lbMin2)
        Me.Controls.Add(Me.lbMin1)
        Me.Controls.Add(Me.tbSetTime4)
        Me.Controls.Add(Me.tbSetTime3)
        Me.Controls.Add(Me.tbSetTime2)
        Me.Controls.Add(Me.tbSetTime1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = "wcMostActiveByPeriod"
        Me.Size = New System.Drawing.Size(1141, 651)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tbSetTime1 As System.Windows.Forms.TextBox
    Friend WithEvents tbSetTime2 As System.Windows.Forms.TextBox
    Friend WithEvents tbSetTime3 As System.Windows.Forms.TextBox
    Friend WithEvents tbSetTime4 As System.Windows.Forms.TextBox
    Friend WithEvents lbMin1 As System.Windows.Forms.Label
    Friend WithEvents lbMin2 As System.Windows.Forms.Label
    Friend WithEvents lbMin3 As System.Windows.Forms.Label
    Friend WithEvents lbMin4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class

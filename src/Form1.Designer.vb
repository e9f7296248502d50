<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.SourcePictureBox = New System.Windows.Forms.PictureBox
        Me.PointCountLabel = New System.Windows.Forms.Label
        Me.Point1XLabel = New System.Windows.Forms.Label
        Me.Point2XLabel = New System.Windows.Forms.Label
        Me.Point4XLabel = New System.Windows.Forms.Label
        Me.Point3XLabel = New System.Windows.Forms.Label
        Me.Point4YLabel = New System.Windows.Forms.Label
        Me.Point3YLabel = New System.Windows.Forms.Label
        Me.Point2YLabel = New System.Windows.Forms.Label
        Me.Point1YLabel = New System.Windows.Forms.Label
        Me.HeightTextBox = New System.Windows.Forms.TextBox
        Me.WidthTextBox = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.DpiLabel = New System.Windows.Forms.Label
        Me.SizesListBox = New System.Windows.Forms.ListBox
        Me.SizesWidthListBox = New System.Windows.Forms.ListBox
        Me.SizesHeightListBox = New System.Windows.Forms.ListBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.LoadingLabel = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.Label3 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.SourceImgWidthTextBox = New System.Windows.Forms.TextBox
        Me.SourceImgHeightTextBox = New System.Windows.Forms.TextBox
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.RotateButton = New System.Windows.Forms.Button
        CType(Me.SourcePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SourcePictureBox
        '
        Me.SourcePictureBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SourcePictureBox.BackColor = System.Drawing.Color.DimGray
        Me.SourcePictureBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SourcePictureBox.Cursor = System.Windows.Forms.Cursors.Cross
        Me.SourcePictureBox.Location = New System.Drawing.Point(12, 12)
        Me.SourcePictureBox.Margin = New System.Windows.Forms.Padding(4)
        Me.SourcePictureBox.Name = "SourcePictureBox"
        Me.SourcePictureBox.Size = New System.Drawing.Size(700, 700)
        Me.SourcePictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.SourcePictureBox.TabIndex = 0
        Me.SourcePictureBox.TabStop = False
        '
        'PointCountLabel
        '
        Me.PointCountLabel.AutoSize = True
        Me.PointCountLabel.Location = New System.Drawing.Point(138, 104)
        Me.PointCountLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.PointCountLabel.Name = "PointCountLabel"
        Me.PointCountLabel.Size = New System.Drawing.Size(17, 18)
        Me.PointCountLabel.TabIndex = 2
        Me.PointCountLabel.Text = "0"
        Me.PointCountLabel.Visible = False
        '
        'Point1XLabel
        '
        Me.Point1XLabel.AutoSize = True
        Me.Point1XLabel.Location = New System.Drawing.Point(138, 143)
        Me.Point1XLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point1XLabel.Name = "Point1XLabel"
        Me.Point1XLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point1XLabel.TabIndex = 3
        Me.Point1XLabel.Text = "0"
        Me.Point1XLabel.Visible = False
        '
        'Point2XLabel
        '
        Me.Point2XLabel.AutoSize = True
        Me.Point2XLabel.Location = New System.Drawing.Point(138, 179)
        Me.Point2XLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point2XLabel.Name = "Point2XLabel"
        Me.Point2XLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point2XLabel.TabIndex = 4
        Me.Point2XLabel.Text = "0"
        Me.Point2XLabel.Visible = False
        '
        'Point4XLabel
        '
        Me.Point4XLabel.AutoSize = True
        Me.Point4XLabel.Location = New System.Drawing.Point(138, 248)
        Me.Point4XLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point4XLabel.Name = "Point4XLabel"
        Me.Point4XLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point4XLabel.TabIndex = 6
        Me.Point4XLabel.Text = "0"
        Me.Point4XLabel.Visible = False
        '
        'Point3XLabel
        '
        Me.Point3XLabel.AutoSize = True
        Me.Point3XLabel.Location = New System.Drawing.Point(138, 212)
        Me.Point3XLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point3XLabel.Name = "Point3XLabel"
        Me.Point3XLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point3XLabel.TabIndex = 5
        Me.Point3XLabel.Text = "0"
        Me.Point3XLabel.Visible = False
        '
        'Point4YLabel
        '
        Me.Point4YLabel.AutoSize = True
        Me.Point4YLabel.Location = New System.Drawing.Point(216, 248)
        Me.Point4YLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point4YLabel.Name = "Point4YLabel"
        Me.Point4YLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point4YLabel.TabIndex = 10
        Me.Point4YLabel.Text = "0"
        Me.Point4YLabel.Visible = False
        '
        'Point3YLabel
        '
        Me.Point3YLabel.AutoSize = True
        Me.Point3YLabel.Location = New System.Drawing.Point(216, 212)
        Me.Point3YLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point3YLabel.Name = "Point3YLabel"
        Me.Point3YLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point3YLabel.TabIndex = 9
        Me.Point3YLabel.Text = "0"
        Me.Point3YLabel.Visible = False
        '
        'Point2YLabel
        '
        Me.Point2YLabel.AutoSize = True
        Me.Point2YLabel.Location = New System.Drawing.Point(216, 179)
        Me.Point2YLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point2YLabel.Name = "Point2YLabel"
        Me.Point2YLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point2YLabel.TabIndex = 8
        Me.Point2YLabel.Text = "0"
        Me.Point2YLabel.Visible = False
        '
        'Point1YLabel
        '
        Me.Point1YLabel.AutoSize = True
        Me.Point1YLabel.Location = New System.Drawing.Point(216, 143)
        Me.Point1YLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Point1YLabel.Name = "Point1YLabel"
        Me.Point1YLabel.Size = New System.Drawing.Size(17, 18)
        Me.Point1YLabel.TabIndex = 7
        Me.Point1YLabel.Text = "0"
        Me.Point1YLabel.Visible = False
        '
        'HeightTextBox
        '
        Me.HeightTextBox.Location = New System.Drawing.Point(458, 285)
        Me.HeightTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.HeightTextBox.Name = "HeightTextBox"
        Me.HeightTextBox.Size = New System.Drawing.Size(70, 26)
        Me.HeightTextBox.TabIndex = 11
        Me.HeightTextBox.Visible = False
        '
        'WidthTextBox
        '
        Me.WidthTextBox.Location = New System.Drawing.Point(371, 285)
        Me.WidthTextBox.Margin = New System.Windows.Forms.Padding(4)
        Me.WidthTextBox.Name = "WidthTextBox"
        Me.WidthTextBox.Size = New System.Drawing.Size(70, 26)
        Me.WidthTextBox.TabIndex = 12
        Me.WidthTextBox.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.BackColor = System.Drawing.Color.DarkKhaki
        Me.ProgressBar1.ForeColor = System.Drawing.Color.SeaGreen
        Me.ProgressBar1.Location = New System.Drawing.Point(18, 684)
        Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(686, 16)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 13
        Me.ProgressBar1.Visible = False
        '
        'DpiLabel
        '
        Me.DpiLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DpiLabel.BackColor = System.Drawing.SystemColors.Control
        Me.DpiLabel.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DpiLabel.Location = New System.Drawing.Point(720, 647)
        Me.DpiLabel.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.DpiLabel.Name = "DpiLabel"
        Me.DpiLabel.Size = New System.Drawing.Size(181, 17)
        Me.DpiLabel.TabIndex = 15
        Me.DpiLabel.Visible = False
        '
        'SizesListBox
        '
        Me.SizesListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SizesListBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SizesListBox.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SizesListBox.FormattingEnabled = True
        Me.SizesListBox.ItemHeight = 17
        Me.SizesListBox.Location = New System.Drawing.Point(723, 13)
        Me.SizesListBox.Name = "SizesListBox"
        Me.SizesListBox.Size = New System.Drawing.Size(178, 274)
        Me.SizesListBox.TabIndex = 16
        '
        'SizesWidthListBox
        '
        Me.SizesWidthListBox.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SizesWidthListBox.FormattingEnabled = True
        Me.SizesWidthListBox.ItemHeight = 17
        Me.SizesWidthListBox.Location = New System.Drawing.Point(371, 104)
        Me.SizesWidthListBox.Name = "SizesWidthListBox"
        Me.SizesWidthListBox.Size = New System.Drawing.Size(81, 174)
        Me.SizesWidthListBox.TabIndex = 17
        Me.SizesWidthListBox.Visible = False
        '
        'SizesHeightListBox
        '
        Me.SizesHeightListBox.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SizesHeightListBox.FormattingEnabled = True
        Me.SizesHeightListBox.ItemHeight = 17
        Me.SizesHeightListBox.Location = New System.Drawing.Point(458, 104)
        Me.SizesHeightListBox.Name = "SizesHeightListBox"
        Me.SizesHeightListBox.Size = New System.Drawing.Size(81, 174)
        Me.SizesHeightListBox.TabIndex = 18
        Me.SizesHeightListBox.Visible = False
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.BackColor = System.Drawing.Color.LightCoral
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(877, 684)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(24, 24)
        Me.Button1.TabIndex = 19
        Me.Button1.Text = "X"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'LoadingLabel
        '
        Me.LoadingLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LoadingLabel.BackColor = System.Drawing.Color.DimGray
        Me.LoadingLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LoadingLabel.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadingLabel.ForeColor = System.Drawing.Color.White
        Me.LoadingLabel.Location = New System.Drawing.Point(13, 13)
        Me.LoadingLabel.Name = "LoadingLabel"
        Me.LoadingLabel.Size = New System.Drawing.Size(700, 699)
        Me.LoadingLabel.TabIndex = 20
        Me.LoadingLabel.Text = "Finding Edges..."
        Me.LoadingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Font = New System.Drawing.Font("Arial", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(909, 718)
        Me.Label1.TabIndex = 21
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.SystemColors.Control
        Me.Button2.Enabled = False
        Me.Button2.Location = New System.Drawing.Point(726, 578)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(175, 28)
        Me.Button2.TabIndex = 22
        Me.Button2.Text = "Color"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.SystemColors.Control
        Me.Button3.Enabled = False
        Me.Button3.Location = New System.Drawing.Point(726, 612)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(175, 28)
        Me.Button3.TabIndex = 23
        Me.Button3.Text = "Gray"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.DimGray
        Me.Label2.Location = New System.Drawing.Point(807, 693)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 15)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "By: J.D."
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Location = New System.Drawing.Point(723, 548)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(178, 27)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Brightness Correction"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.SystemColors.Control
        Me.Button4.Enabled = False
        Me.Button4.Location = New System.Drawing.Point(726, 646)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(175, 28)
        Me.Button4.TabIndex = 26
        Me.Button4.Text = "No Correction"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.SystemColors.Control
        Me.Button5.Enabled = False
        Me.Button5.Location = New System.Drawing.Point(726, 517)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(175, 28)
        Me.Button5.TabIndex = 27
        Me.Button5.Text = "Align Sheet"
        Me.Button5.UseVisualStyleBackColor = False
        '
        'SourceImgWidthTextBox
        '
        Me.SourceImgWidthTextBox.Location = New System.Drawing.Point(236, 171)
        Me.SourceImgWidthTextBox.Name = "SourceImgWidthTextBox"
        Me.SourceImgWidthTextBox.Size = New System.Drawing.Size(102, 26)
        Me.SourceImgWidthTextBox.TabIndex = 28
        Me.SourceImgWidthTextBox.Visible = False
        '
        'SourceImgHeightTextBox
        '
        Me.SourceImgHeightTextBox.Location = New System.Drawing.Point(236, 212)
        Me.SourceImgHeightTextBox.Name = "SourceImgHeightTextBox"
        Me.SourceImgHeightTextBox.Size = New System.Drawing.Size(102, 26)
        Me.SourceImgHeightTextBox.TabIndex = 29
        Me.SourceImgHeightTextBox.Visible = False
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.SystemColors.Control
        Me.Button6.Enabled = False
        Me.Button6.Location = New System.Drawing.Point(726, 297)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(175, 28)
        Me.Button6.TabIndex = 30
        Me.Button6.Text = "New Size"
        Me.Button6.UseVisualStyleBackColor = False
        '
        'Button7
        '
        Me.Button7.BackColor = System.Drawing.SystemColors.Control
        Me.Button7.Enabled = False
        Me.Button7.Location = New System.Drawing.Point(726, 331)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(175, 28)
        Me.Button7.TabIndex = 31
        Me.Button7.Text = "Remove Size"
        Me.Button7.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label4.Location = New System.Drawing.Point(726, 366)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(172, 114)
        Me.Label4.TabIndex = 32
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'RotateButton
        '
        Me.RotateButton.BackColor = System.Drawing.SystemColors.Control
        Me.RotateButton.Enabled = False
        Me.RotateButton.Location = New System.Drawing.Point(726, 483)
        Me.RotateButton.Name = "RotateButton"
        Me.RotateButton.Size = New System.Drawing.Size(175, 28)
        Me.RotateButton.TabIndex = 33
        Me.RotateButton.Text = "Rotate Photo"
        Me.RotateButton.UseVisualStyleBackColor = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.SteelBlue
        Me.ClientSize = New System.Drawing.Size(915, 724)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.RotateButton)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.HeightTextBox)
        Me.Controls.Add(Me.WidthTextBox)
        Me.Controls.Add(Me.SizesHeightListBox)
        Me.Controls.Add(Me.SizesWidthListBox)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.SourceImgHeightTextBox)
        Me.Controls.Add(Me.SourceImgWidthTextBox)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.LoadingLabel)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.SizesListBox)
        Me.Controls.Add(Me.DpiLabel)
        Me.Controls.Add(Me.Point4YLabel)
        Me.Controls.Add(Me.Point3YLabel)
        Me.Controls.Add(Me.Point2YLabel)
        Me.Controls.Add(Me.Point1YLabel)
        Me.Controls.Add(Me.Point4XLabel)
        Me.Controls.Add(Me.Point3XLabel)
        Me.Controls.Add(Me.Point2XLabel)
        Me.Controls.Add(Me.Point1XLabel)
        Me.Controls.Add(Me.PointCountLabel)
        Me.Controls.Add(Me.SourcePictureBox)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PhotoScanner"
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        CType(Me.SourcePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SourcePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents PointCountLabel As System.Windows.Forms.Label
    Friend WithEvents Point1XLabel As System.Windows.Forms.Label
    Friend WithEvents Point2XLabel As System.Windows.Forms.Label
    Friend WithEvents Point4XLabel As System.Windows.Forms.Label
    Friend WithEvents Point3XLabel As System.Windows.Forms.Label
    Friend WithEvents Point4YLabel As System.Windows.Forms.Label
    Friend WithEvents Point3YLabel As System.Windows.Forms.Label
    Friend WithEvents Point2YLabel As System.Windows.Forms.Label
    Friend WithEvents Point1YLabel As System.Windows.Forms.Label
    Friend WithEvents HeightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents WidthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents DpiLabel As System.Windows.Forms.Label
    Friend WithEvents SizesListBox As System.Windows.Forms.ListBox
    Friend WithEvents SizesWidthListBox As System.Windows.Forms.ListBox
    Friend WithEvents SizesHeightListBox As System.Windows.Forms.ListBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents LoadingLabel As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents SourceImgWidthTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SourceImgHeightTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents RotateButton As System.Windows.Forms.Button
End Class

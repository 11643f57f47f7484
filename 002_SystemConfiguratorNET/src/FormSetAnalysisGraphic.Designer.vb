<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetAnalysisGraphic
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
        Me.GroupGrid = New System.Windows.Forms.GroupBox()
        Me.Option3 = New System.Windows.Forms.RadioButton()
        Me.Option2 = New System.Windows.Forms.RadioButton()
        Me.Option1 = New System.Windows.Forms.RadioButton()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.CommandApply = New System.Windows.Forms.Button()
        Me.GroupY = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextYStep = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextYMax = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextYMin = New System.Windows.Forms.TextBox()
        Me.GroupX = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextXStep = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextXMax = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextXmin = New System.Windows.Forms.TextBox()
        Me.GroupGrid.SuspendLayout()
        Me.GroupY.SuspendLayout()
        Me.GroupX.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupGrid
        '
        Me.GroupGrid.Controls.Add(Me.Option3)
        Me.GroupGrid.Controls.Add(Me.Option2)
        Me.GroupGrid.Controls.Add(Me.Option1)
        Me.GroupGrid.Location = New System.Drawing.Point(6, 109)
        Me.GroupGrid.Name = "GroupGrid"
        Me.GroupGrid.Size = New System.Drawing.Size(186, 46)
        Me.GroupGrid.TabIndex = 9
        Me.GroupGrid.TabStop = False
        Me.GroupGrid.Text = "Line style"
        '
        'Option3
        '
        Me.Option3.AutoSize = True
        Me.Option3.Location = New System.Drawing.Point(119, 18)
        Me.Option3.Name = "Option3"
        Me.Option3.Size = New System.Drawing.Size(48, 17)
        Me.Option3.TabIndex = 2
        Me.Option3.Text = "Solid"
        Me.Option3.UseVisualStyleBackColor = True
        '
        'Option2
        '
        Me.Option2.AutoSize = True
        Me.Option2.Location = New System.Drawing.Point(63, 18)
        Me.Option2.Name = "Option2"
        Me.Option2.Size = New System.Drawing.Size(50, 17)
        Me.Option2.TabIndex = 1
        Me.Option2.Text = "Dash"
        Me.Option2.UseVisualStyleBackColor = True
        '
        'Option1
        '
        Me.Option1.AutoSize = True
        Me.Option1.Checked = True
        Me.Option1.Location = New System.Drawing.Point(6, 18)
        Me.Option1.Name = "Option1"
        Me.Option1.Size = New System.Drawing.Size(51, 17)
        Me.Option1.TabIndex = 0
        Me.Option1.TabStop = True
        Me.Option1.Text = "None"
        Me.Option1.UseVisualStyleBackColor = True
        '
        'CommandCancel
        '
        Me.CommandCancel.Location = New System.Drawing.Point(214, 135)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.Size = New System.Drawing.Size(152, 20)
        Me.CommandCancel.TabIndex = 8
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'CommandApply
        '
        Me.CommandApply.Location = New System.Drawing.Point(214, 109)
        Me.CommandApply.Name = "CommandApply"
        Me.CommandApply.Size = New System.Drawing.Size(152, 20)
        Me.CommandApply.TabIndex = 7
        Me.CommandApply.Text = "Apply"
        Me.CommandApply.UseVisualStyleBackColor = True
        '
        'GroupY
        '
        Me.GroupY.Controls.Add(Me.Label4)
        Me.GroupY.Controls.Add(Me.TextYStep)
        Me.GroupY.Controls.Add(Me.Label5)
        Me.GroupY.Controls.Add(Me.TextYMax)
        Me.GroupY.Controls.Add(Me.Label6)
        Me.GroupY.Controls.Add(Me.TextYMin)
        Me.GroupY.Location = New System.Drawing.Point(198, 2)
        Me.GroupY.Name = "GroupY"
        Me.GroupY.Size = New System.Drawing.Size(189, 101)
        Me.GroupY.TabIndex = 6
        Me.GroupY.TabStop = False
        Me.GroupY.Text = "GroupBox1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(144, 74)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Step"
        '
        'TextYStep
        '
        Me.TextYStep.Location = New System.Drawing.Point(16, 71)
        Me.TextYStep.Name = "TextYStep"
        Me.TextYStep.Size = New System.Drawing.Size(122, 20)
        Me.TextYStep.TabIndex = 10
        Me.TextYStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(144, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(27, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Max"
        '
        'TextYMax
        '
        Me.TextYMax.Location = New System.Drawing.Point(16, 45)
        Me.TextYMax.Name = "TextYMax"
        Me.TextYMax.Size = New System.Drawing.Size(122, 20)
        Me.TextYMax.TabIndex = 8
        Me.TextYMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(144, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(24, 13)
        Me.Label6.TabIndex = 7
        Me.Label6.Text = "Min"
        '
        'TextYMin
        '
        Me.TextYMin.Location = New System.Drawing.Point(16, 19)
        Me.TextYMin.Name = "TextYMin"
        Me.TextYMin.Size = New System.Drawing.Size(122, 20)
        Me.TextYMin.TabIndex = 6
        Me.TextYMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupX
        '
        Me.GroupX.Controls.Add(Me.Label3)
        Me.GroupX.Controls.Add(Me.TextXStep)
        Me.GroupX.Controls.Add(Me.Label2)
        Me.GroupX.Controls.Add(Me.TextXMax)
        Me.GroupX.Controls.Add(Me.Label1)
        Me.GroupX.Controls.Add(Me.TextXmin)
        Me.GroupX.Location = New System.Drawing.Point(3, 2)
        Me.GroupX.Name = "GroupX"
        Me.GroupX.Size = New System.Drawing.Size(189, 101)
        Me.GroupX.TabIndex = 5
        Me.GroupX.TabStop = False
        Me.GroupX.Text = "GroupBox1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(137, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Step"
        '
        'TextXStep
        '
        Me.TextXStep.Location = New System.Drawing.Point(9, 71)
        Me.TextXStep.Name = "TextXStep"
        Me.TextXStep.Size = New System.Drawing.Size(122, 20)
        Me.TextXStep.TabIndex = 4
        Me.TextXStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(137, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Max"
        '
        'TextXMax
        '
        Me.TextXMax.Location = New System.Drawing.Point(9, 45)
        Me.TextXMax.Name = "TextXMax"
        Me.TextXMax.Size = New System.Drawing.Size(122, 20)
        Me.TextXMax.TabIndex = 2
        Me.TextXMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(137, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(24, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Min"
        '
        'TextXmin
        '
        Me.TextXmin.Location = New System.Drawing.Point(9, 19)
        Me.TextXmin.Name = "TextXmin"
        Me.TextXmin.Size = New System.Drawing.Size(122, 20)
        Me.TextXmin.TabIndex = 0
        Me.TextXmin.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FormSetAnalysisGraphic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(393, 159)
        Me.AutoSize = True
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupGrid)
        Me.Controls.Add(Me.CommandCancel)
        Me.Controls.Add(Me.CommandApply)
        Me.Controls.Add(Me.GroupY)
        Me.Controls.Add(Me.GroupX)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetAnalysisGraphic"
        Me.Text = "Graphic Setting"
        Me.GroupGrid.ResumeLayout(False)
        Me.GroupGrid.PerformLayout()
        Me.GroupY.ResumeLayout(False)
        Me.GroupY.PerformLayout()
        Me.GroupX.ResumeLayout(False)
        Me.GroupX.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupGrid As System.Windows.Forms.GroupBox
    Friend WithEvents Option3 As System.Windows.Forms.RadioButton
    Friend WithEvents Option2 As System.Windows.Forms.RadioButton
    Friend WithEvents Option1 As System.Windows.Forms.RadioButton
    Friend WithEvents CommandCancel As System.Windows.Forms.Button
    Friend WithEvents CommandApply As System.Windows.Forms.Button
    Friend WithEvents GroupY As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextYStep As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextYMax As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextYMin As System.Windows.Forms.TextBox
    Friend WithEvents GroupX As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextXStep As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextXMax As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextXmin As System.Windows.Forms.TextBox
End Class

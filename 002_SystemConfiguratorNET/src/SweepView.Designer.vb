<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SweepView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.CommandStore = New System.Windows.Forms.Button()
        Me.CommandClear = New System.Windows.Forms.Button()
        Me.CommandXScale = New System.Windows.Forms.Button()
        Me.CommandAttenuation = New System.Windows.Forms.Button()
        Me.CommandPower = New System.Windows.Forms.Button()
        Me.CommandProcessed = New System.Windows.Forms.Button()
        Me.CommandRaw = New System.Windows.Forms.Button()
        Me.CommandVp = New System.Windows.Forms.Button()
        Me.CommandVm = New System.Windows.Forms.Button()
        Me.CommandDefault = New System.Windows.Forms.Button()
        Me.CommandXm = New System.Windows.Forms.Button()
        Me.CommandXp = New System.Windows.Forms.Button()
        Me.PictureView = New System.Windows.Forms.PictureBox()
        Me.PictureGrid = New System.Windows.Forms.PictureBox()
        Me.PictureLegend = New System.Windows.Forms.PictureBox()
        CType(Me.PictureView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureLegend, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CommandStore
        '
        Me.CommandStore.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandStore.ForeColor = System.Drawing.Color.Black
        Me.CommandStore.Location = New System.Drawing.Point(3, 3)
        Me.CommandStore.Name = "CommandStore"
        Me.CommandStore.Size = New System.Drawing.Size(87, 37)
        Me.CommandStore.TabIndex = 7
        Me.CommandStore.Text = "Store"
        Me.CommandStore.UseVisualStyleBackColor = True
        '
        'CommandClear
        '
        Me.CommandClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandClear.ForeColor = System.Drawing.Color.Black
        Me.CommandClear.Location = New System.Drawing.Point(96, 4)
        Me.CommandClear.Name = "CommandClear"
        Me.CommandClear.Size = New System.Drawing.Size(87, 36)
        Me.CommandClear.TabIndex = 8
        Me.CommandClear.Text = "Clear"
        Me.CommandClear.UseVisualStyleBackColor = True
        '
        'CommandXScale
        '
        Me.CommandXScale.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandXScale.ForeColor = System.Drawing.Color.Blue
        Me.CommandXScale.Location = New System.Drawing.Point(199, 3)
        Me.CommandXScale.Name = "CommandXScale"
        Me.CommandXScale.Size = New System.Drawing.Size(87, 37)
        Me.CommandXScale.TabIndex = 9
        Me.CommandXScale.Text = "Depth"
        Me.CommandXScale.UseVisualStyleBackColor = True
        '
        'CommandAttenuation
        '
        Me.CommandAttenuation.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandAttenuation.ForeColor = System.Drawing.Color.Green
        Me.CommandAttenuation.Location = New System.Drawing.Point(292, 5)
        Me.CommandAttenuation.Name = "CommandAttenuation"
        Me.CommandAttenuation.Size = New System.Drawing.Size(149, 36)
        Me.CommandAttenuation.TabIndex = 12
        Me.CommandAttenuation.Text = "STC"
        Me.CommandAttenuation.UseVisualStyleBackColor = True
        '
        'CommandPower
        '
        Me.CommandPower.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandPower.ForeColor = System.Drawing.Color.Green
        Me.CommandPower.Location = New System.Drawing.Point(371, 251)
        Me.CommandPower.Name = "CommandPower"
        Me.CommandPower.Size = New System.Drawing.Size(93, 36)
        Me.CommandPower.TabIndex = 13
        Me.CommandPower.Text = "Power"
        Me.CommandPower.UseVisualStyleBackColor = True
        '
        'CommandProcessed
        '
        Me.CommandProcessed.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandProcessed.ForeColor = System.Drawing.Color.Green
        Me.CommandProcessed.Location = New System.Drawing.Point(272, 251)
        Me.CommandProcessed.Name = "CommandProcessed"
        Me.CommandProcessed.Size = New System.Drawing.Size(93, 36)
        Me.CommandProcessed.TabIndex = 14
        Me.CommandProcessed.Text = "Filtered"
        Me.CommandProcessed.UseVisualStyleBackColor = True
        '
        'CommandRaw
        '
        Me.CommandRaw.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandRaw.ForeColor = System.Drawing.Color.Green
        Me.CommandRaw.Location = New System.Drawing.Point(173, 251)
        Me.CommandRaw.Name = "CommandRaw"
        Me.CommandRaw.Size = New System.Drawing.Size(93, 36)
        Me.CommandRaw.TabIndex = 15
        Me.CommandRaw.Text = "Raw"
        Me.CommandRaw.UseVisualStyleBackColor = True
        '
        'CommandVp
        '
        Me.CommandVp.Font = New System.Drawing.Font("Microsoft Sans Serif", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandVp.ForeColor = System.Drawing.Color.Blue
        Me.CommandVp.Location = New System.Drawing.Point(0, 133)
        Me.CommandVp.Name = "CommandVp"
        Me.CommandVp.Size = New System.Drawing.Size(40, 50)
        Me.CommandVp.TabIndex = 16
        Me.CommandVp.Text = "-"
        Me.CommandVp.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CommandVp.UseVisualStyleBackColor = True
        '
        'CommandVm
        '
        Me.CommandVm.Font = New System.Drawing.Font("Microsoft Sans Serif", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandVm.ForeColor = System.Drawing.Color.Blue
        Me.CommandVm.Location = New System.Drawing.Point(0, 189)
        Me.CommandVm.Name = "CommandVm"
        Me.CommandVm.Size = New System.Drawing.Size(40, 50)
        Me.CommandVm.TabIndex = 17
        Me.CommandVm.Text = "+"
        Me.CommandVm.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CommandVm.UseVisualStyleBackColor = True
        '
        'CommandDefault
        '
        Me.CommandDefault.Font = New System.Drawing.Font("Microsoft Sans Serif", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandDefault.ForeColor = System.Drawing.Color.Blue
        Me.CommandDefault.Location = New System.Drawing.Point(0, 251)
        Me.CommandDefault.Name = "CommandDefault"
        Me.CommandDefault.Size = New System.Drawing.Size(40, 50)
        Me.CommandDefault.TabIndex = 18
        Me.CommandDefault.Text = "o"
        Me.CommandDefault.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CommandDefault.UseVisualStyleBackColor = True
        '
        'CommandXm
        '
        Me.CommandXm.Font = New System.Drawing.Font("Microsoft Sans Serif", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandXm.ForeColor = System.Drawing.Color.Blue
        Me.CommandXm.Location = New System.Drawing.Point(44, 251)
        Me.CommandXm.Name = "CommandXm"
        Me.CommandXm.Size = New System.Drawing.Size(40, 50)
        Me.CommandXm.TabIndex = 20
        Me.CommandXm.Text = "+"
        Me.CommandXm.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CommandXm.UseVisualStyleBackColor = True
        '
        'CommandXp
        '
        Me.CommandXp.Font = New System.Drawing.Font("Microsoft Sans Serif", 26.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandXp.ForeColor = System.Drawing.Color.Blue
        Me.CommandXp.Location = New System.Drawing.Point(90, 251)
        Me.CommandXp.Name = "CommandXp"
        Me.CommandXp.Size = New System.Drawing.Size(40, 50)
        Me.CommandXp.TabIndex = 19
        Me.CommandXp.Text = "-"
        Me.CommandXp.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CommandXp.UseVisualStyleBackColor = True
        '
        'PictureView
        '
        Me.PictureView.BackColor = System.Drawing.Color.Black
        Me.PictureView.Location = New System.Drawing.Point(100, 110)
        Me.PictureView.Name = "PictureView"
        Me.PictureView.Size = New System.Drawing.Size(261, 93)
        Me.PictureView.TabIndex = 6
        Me.PictureView.TabStop = False
        '
        'PictureGrid
        '
        Me.PictureGrid.BackColor = System.Drawing.Color.Black
        Me.PictureGrid.Location = New System.Drawing.Point(44, 73)
        Me.PictureGrid.Name = "PictureGrid"
        Me.PictureGrid.Size = New System.Drawing.Size(317, 172)
        Me.PictureGrid.TabIndex = 5
        Me.PictureGrid.TabStop = False
        '
        'PictureLegend
        '
        Me.PictureLegend.BackColor = System.Drawing.Color.Black
        Me.PictureLegend.Location = New System.Drawing.Point(358, 73)
        Me.PictureLegend.Name = "PictureLegend"
        Me.PictureLegend.Size = New System.Drawing.Size(100, 172)
        Me.PictureLegend.TabIndex = 1
        Me.PictureLegend.TabStop = False
        '
        'SweepView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.CommandXm)
        Me.Controls.Add(Me.CommandXp)
        Me.Controls.Add(Me.CommandDefault)
        Me.Controls.Add(Me.CommandVm)
        Me.Controls.Add(Me.CommandVp)
        Me.Controls.Add(Me.CommandRaw)
        Me.Controls.Add(Me.CommandProcessed)
        Me.Controls.Add(Me.CommandPower)
        Me.Controls.Add(Me.CommandAttenuation)
        Me.Controls.Add(Me.CommandXScale)
        Me.Controls.Add(Me.CommandClear)
        Me.Controls.Add(Me.CommandStore)
        Me.Controls.Add(Me.PictureView)
        Me.Controls.Add(Me.PictureGrid)
        Me.Controls.Add(Me.PictureLegend)
        Me.Name = "SweepView"
        Me.Size = New System.Drawing.Size(514, 313)
        CType(Me.PictureView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureLegend, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PictureLegend As System.Windows.Forms.PictureBox
    Friend WithEvents PictureGrid As System.Windows.Forms.PictureBox
    Friend WithEvents PictureView As System.Windows.Forms.PictureBox
    Friend WithEvents CommandStore As System.Windows.Forms.Button
    Friend WithEvents CommandClear As System.Windows.Forms.Button
    Friend WithEvents CommandXScale As System.Windows.Forms.Button
    Friend WithEvents CommandAttenuation As System.Windows.Forms.Button
    Friend WithEvents CommandPower As System.Windows.Forms.Button
    Friend WithEvents CommandProcessed As System.Windows.Forms.Button
    Friend WithEvents CommandRaw As System.Windows.Forms.Button
    Friend WithEvents CommandVp As System.Windows.Forms.Button
    Friend WithEvents CommandVm As System.Windows.Forms.Button
    Friend WithEvents CommandDefault As System.Windows.Forms.Button
    Friend WithEvents CommandXm As System.Windows.Forms.Button
    Friend WithEvents CommandXp As System.Windows.Forms.Button

End Class

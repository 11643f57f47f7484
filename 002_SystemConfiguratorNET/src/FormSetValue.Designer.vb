<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetValue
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
        Me.TextValue = New System.Windows.Forms.TextBox()
        Me.CommandApply = New System.Windows.Forms.Button()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TextValue
        '
        Me.TextValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextValue.Location = New System.Drawing.Point(3, 1)
        Me.TextValue.Name = "TextValue"
        Me.TextValue.Size = New System.Drawing.Size(107, 26)
        Me.TextValue.TabIndex = 0
        '
        'CommandApply
        '
        Me.CommandApply.Location = New System.Drawing.Point(120, 1)
        Me.CommandApply.Name = "CommandApply"
        Me.CommandApply.Size = New System.Drawing.Size(91, 27)
        Me.CommandApply.TabIndex = 1
        Me.CommandApply.Text = "Apply"
        Me.CommandApply.UseVisualStyleBackColor = True
        '
        'CommandCancel
        '
        Me.CommandCancel.Location = New System.Drawing.Point(217, 1)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.Size = New System.Drawing.Size(91, 27)
        Me.CommandCancel.TabIndex = 2
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'FormSetValue
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(309, 31)
        Me.ControlBox = False
        Me.Controls.Add(Me.CommandCancel)
        Me.Controls.Add(Me.CommandApply)
        Me.Controls.Add(Me.TextValue)
        Me.Name = "FormSetValue"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextValue As System.Windows.Forms.TextBox
    Friend WithEvents CommandApply As System.Windows.Forms.Button
    Friend WithEvents CommandCancel As System.Windows.Forms.Button
End Class

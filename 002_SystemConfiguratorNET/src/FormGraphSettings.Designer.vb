<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormGraphSettings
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
        Me.ComboAntenna = New System.Windows.Forms.ComboBox()
        Me.ComboChannels = New System.Windows.Forms.ComboBox()
        Me.CommandApply = New System.Windows.Forms.Button()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.ListChannel = New System.Windows.Forms.CheckedListBox()
        Me.ListArray = New System.Windows.Forms.CheckedListBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ApplyArraySelection = New System.Windows.Forms.Button()
        Me.GroupChannels = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupAntenna = New System.Windows.Forms.GroupBox()
        Me.GroupDevice = New System.Windows.Forms.GroupBox()
        Me.ComboDevice = New System.Windows.Forms.ComboBox()
        Me.GroupChannels.SuspendLayout()
        Me.GroupAntenna.SuspendLayout()
        Me.GroupDevice.SuspendLayout()
        Me.SuspendLayout()
        '
        'ComboAntenna
        '
        Me.ComboAntenna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboAntenna.FormattingEnabled = True
        Me.ComboAntenna.Location = New System.Drawing.Point(6, 19)
        Me.ComboAntenna.Name = "ComboAntenna"
        Me.ComboAntenna.Size = New System.Drawing.Size(103, 24)
        Me.ComboAntenna.TabIndex = 0
        '
        'ComboChannels
        '
        Me.ComboChannels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboChannels.FormattingEnabled = True
        Me.ComboChannels.Location = New System.Drawing.Point(7, 25)
        Me.ComboChannels.Name = "ComboChannels"
        Me.ComboChannels.Size = New System.Drawing.Size(102, 24)
        Me.ComboChannels.TabIndex = 2
        '
        'CommandApply
        '
        Me.CommandApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandApply.Location = New System.Drawing.Point(10, 296)
        Me.CommandApply.Name = "CommandApply"
        Me.CommandApply.Size = New System.Drawing.Size(138, 45)
        Me.CommandApply.TabIndex = 4
        Me.CommandApply.Text = "Apply"
        Me.CommandApply.UseVisualStyleBackColor = True
        '
        'CommandCancel
        '
        Me.CommandCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandCancel.Location = New System.Drawing.Point(155, 296)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.Size = New System.Drawing.Size(144, 45)
        Me.CommandCancel.TabIndex = 5
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'ListChannel
        '
        Me.ListChannel.FormattingEnabled = True
        Me.ListChannel.Location = New System.Drawing.Point(151, 25)
        Me.ListChannel.Name = "ListChannel"
        Me.ListChannel.Size = New System.Drawing.Size(138, 174)
        Me.ListChannel.TabIndex = 6
        '
        'ListArray
        '
        Me.ListArray.FormattingEnabled = True
        Me.ListArray.Location = New System.Drawing.Point(6, 62)
        Me.ListArray.Name = "ListArray"
        Me.ListArray.Size = New System.Drawing.Size(102, 55)
        Me.ListArray.TabIndex = 7
        '
        'Timer1
        '
        '
        'ApplyArraySelection
        '
        Me.ApplyArraySelection.Location = New System.Drawing.Point(114, 80)
        Me.ApplyArraySelection.Name = "ApplyArraySelection"
        Me.ApplyArraySelection.Size = New System.Drawing.Size(30, 26)
        Me.ApplyArraySelection.TabIndex = 8
        Me.ApplyArraySelection.Text = ">>"
        Me.ApplyArraySelection.UseVisualStyleBackColor = True
        '
        'GroupChannels
        '
        Me.GroupChannels.Controls.Add(Me.Label4)
        Me.GroupChannels.Controls.Add(Me.ListChannel)
        Me.GroupChannels.Controls.Add(Me.ApplyArraySelection)
        Me.GroupChannels.Controls.Add(Me.ListArray)
        Me.GroupChannels.Controls.Add(Me.ComboChannels)
        Me.GroupChannels.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupChannels.Location = New System.Drawing.Point(4, 59)
        Me.GroupChannels.Name = "GroupChannels"
        Me.GroupChannels.Size = New System.Drawing.Size(295, 220)
        Me.GroupChannels.TabIndex = 9
        Me.GroupChannels.TabStop = False
        Me.GroupChannels.Text = "Channels"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(38, 129)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Array List"
        '
        'GroupAntenna
        '
        Me.GroupAntenna.Controls.Add(Me.ComboAntenna)
        Me.GroupAntenna.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupAntenna.Location = New System.Drawing.Point(8, 3)
        Me.GroupAntenna.Name = "GroupAntenna"
        Me.GroupAntenna.Size = New System.Drawing.Size(140, 50)
        Me.GroupAntenna.TabIndex = 10
        Me.GroupAntenna.TabStop = False
        Me.GroupAntenna.Text = "Antennas "
        '
        'GroupDevice
        '
        Me.GroupDevice.Controls.Add(Me.ComboDevice)
        Me.GroupDevice.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupDevice.Location = New System.Drawing.Point(159, 3)
        Me.GroupDevice.Name = "GroupDevice"
        Me.GroupDevice.Size = New System.Drawing.Size(140, 50)
        Me.GroupDevice.TabIndex = 11
        Me.GroupDevice.TabStop = False
        Me.GroupDevice.Text = "Devices"
        '
        'ComboDevice
        '
        Me.ComboDevice.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboDevice.FormattingEnabled = True
        Me.ComboDevice.Location = New System.Drawing.Point(6, 19)
        Me.ComboDevice.Name = "ComboDevice"
        Me.ComboDevice.Size = New System.Drawing.Size(103, 24)
        Me.ComboDevice.TabIndex = 0
        '
        'FormGraphSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(311, 353)
        Me.AutoSize = True
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupDevice)
        Me.Controls.Add(Me.GroupAntenna)
        Me.Controls.Add(Me.GroupChannels)
        Me.Controls.Add(Me.CommandCancel)
        Me.Controls.Add(Me.CommandApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "FormGraphSettings"
        Me.Text = "Graphic Settings"
        Me.GroupChannels.ResumeLayout(False)
        Me.GroupChannels.PerformLayout()
        Me.GroupAntenna.ResumeLayout(False)
        Me.GroupDevice.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ComboAntenna As System.Windows.Forms.ComboBox
    Friend WithEvents ComboChannels As System.Windows.Forms.ComboBox
    Friend WithEvents CommandApply As System.Windows.Forms.Button
    Friend WithEvents CommandCancel As System.Windows.Forms.Button
    Friend WithEvents ListChannel As System.Windows.Forms.CheckedListBox
    Friend WithEvents ListArray As System.Windows.Forms.CheckedListBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ApplyArraySelection As System.Windows.Forms.Button
    Friend WithEvents GroupChannels As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupAntenna As System.Windows.Forms.GroupBox
    Friend WithEvents GroupDevice As System.Windows.Forms.GroupBox
    Friend WithEvents ComboDevice As System.Windows.Forms.ComboBox
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SystemView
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
        Me.LabelInfo = New System.Windows.Forms.Label
        Me.PictureArrow = New System.Windows.Forms.PictureBox
        Me.PictureZoomOut = New System.Windows.Forms.PictureBox
        Me.PictureZoomIn = New System.Windows.Forms.PictureBox
        Me.PictureView = New System.Windows.Forms.PictureBox
        CType(Me.PictureArrow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureZoomOut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureZoomIn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelInfo
        '
        Me.LabelInfo.AutoSize = True
        Me.LabelInfo.ForeColor = System.Drawing.Color.Blue
        Me.LabelInfo.Location = New System.Drawing.Point(185, 98)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Size = New System.Drawing.Size(50, 13)
        Me.LabelInfo.TabIndex = 0
        Me.LabelInfo.Text = "Labelinfo"
        '
        'PictureArrow
        '
        Me.PictureArrow.BackColor = System.Drawing.SystemColors.Window
        Me.PictureArrow.Image = My.Resources.Resources.Freccia_trasp_red
        Me.PictureArrow.Location = New System.Drawing.Point(241, 72)
        Me.PictureArrow.Name = "PictureArrow"
        Me.PictureArrow.Size = New System.Drawing.Size(45, 121)
        Me.PictureArrow.TabIndex = 8
        Me.PictureArrow.TabStop = False
        '
        'PictureZoomOut
        '
        Me.PictureZoomOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureZoomOut.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.PictureZoomOut.Image = My.Resources.Resources.Zoom_out
        Me.PictureZoomOut.Location = New System.Drawing.Point(457, 3)
        Me.PictureZoomOut.Name = "PictureZoomOut"
        Me.PictureZoomOut.Size = New System.Drawing.Size(66, 59)
        Me.PictureZoomOut.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureZoomOut.TabIndex = 7
        Me.PictureZoomOut.TabStop = False
        '
        'PictureZoomIn
        '
        Me.PictureZoomIn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureZoomIn.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.PictureZoomIn.Image = My.Resources.Resources.zoom_in
        Me.PictureZoomIn.Location = New System.Drawing.Point(385, 3)
        Me.PictureZoomIn.Name = "PictureZoomIn"
        Me.PictureZoomIn.Size = New System.Drawing.Size(66, 59)
        Me.PictureZoomIn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureZoomIn.TabIndex = 6
        Me.PictureZoomIn.TabStop = False
        '
        'PictureView
        '
        Me.PictureView.BackColor = System.Drawing.Color.White
        Me.PictureView.Location = New System.Drawing.Point(-1, -1)
        Me.PictureView.Name = "PictureView"
        Me.PictureView.Size = New System.Drawing.Size(533, 584)
        Me.PictureView.TabIndex = 2
        Me.PictureView.TabStop = False
        '
        'SystemView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.White
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.PictureArrow)
        Me.Controls.Add(Me.PictureZoomOut)
        Me.Controls.Add(Me.PictureZoomIn)
        Me.Controls.Add(Me.LabelInfo)
        Me.Controls.Add(Me.PictureView)
        Me.Cursor = System.Windows.Forms.Cursors.Cross
        Me.Name = "SystemView"
        Me.Size = New System.Drawing.Size(551, 600)
        CType(Me.PictureArrow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureZoomOut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureZoomIn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents PictureView As System.Windows.Forms.PictureBox
    Friend WithEvents PictureZoomIn As System.Windows.Forms.PictureBox
    Friend WithEvents PictureZoomOut As System.Windows.Forms.PictureBox
    Friend WithEvents PictureArrow As System.Windows.Forms.PictureBox

End Class

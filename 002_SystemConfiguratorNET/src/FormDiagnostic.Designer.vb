Imports GPRConfigurationNET

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDiagnostic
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
        Me.LabelRx = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LabelTx = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.LabelRange = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.LabelXcell = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LabelFreq = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelPolarization = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboChannel = New System.Windows.Forms.ComboBox()
        Me.LabelRadarCommunication = New System.Windows.Forms.Label()
        Me.LabelAntennaConnection = New System.Windows.Forms.Label()
        Me.LabelRadarSignal = New System.Windows.Forms.Label()
        Me.CommandResize = New System.Windows.Forms.Button()
        Me.PictureRadarCommunication = New System.Windows.Forms.PictureBox()
        Me.PictureAntennaConnection = New System.Windows.Forms.PictureBox()
        Me.PictureRadarSignal = New System.Windows.Forms.PictureBox()
        Me.CommandPreviousCh = New System.Windows.Forms.Button()
        Me.CommandNextCh = New System.Windows.Forms.Button()
        Me.SweepView = New SweepView()
        Me.SystemView = New SystemView()
        CType(Me.PictureRadarCommunication, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureAntennaConnection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureRadarSignal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelRx
        '
        Me.LabelRx.BackColor = System.Drawing.Color.White
        Me.LabelRx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelRx.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelRx.Location = New System.Drawing.Point(839, 74)
        Me.LabelRx.Name = "LabelRx"
        Me.LabelRx.Size = New System.Drawing.Size(35, 29)
        Me.LabelRx.TabIndex = 61
        Me.LabelRx.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(882, 78)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(65, 20)
        Me.Label14.TabIndex = 60
        Me.Label14.Text = "TX - RX"
        '
        'LabelTx
        '
        Me.LabelTx.BackColor = System.Drawing.Color.White
        Me.LabelTx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelTx.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTx.Location = New System.Drawing.Point(798, 74)
        Me.LabelTx.Name = "LabelTx"
        Me.LabelTx.Size = New System.Drawing.Size(35, 29)
        Me.LabelTx.TabIndex = 59
        Me.LabelTx.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(672, 77)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(88, 20)
        Me.Label10.TabIndex = 58
        Me.Label10.Text = "Range (ns)"
        '
        'LabelRange
        '
        Me.LabelRange.BackColor = System.Drawing.Color.White
        Me.LabelRange.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelRange.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelRange.Location = New System.Drawing.Point(593, 74)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(76, 28)
        Me.LabelRange.TabIndex = 57
        Me.LabelRange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(882, 9)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 20)
        Me.Label8.TabIndex = 56
        Me.Label8.Text = "X cell (m)"
        '
        'LabelXcell
        '
        Me.LabelXcell.BackColor = System.Drawing.Color.White
        Me.LabelXcell.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelXcell.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelXcell.Location = New System.Drawing.Point(798, 7)
        Me.LabelXcell.Name = "LabelXcell"
        Me.LabelXcell.Size = New System.Drawing.Size(76, 28)
        Me.LabelXcell.TabIndex = 55
        Me.LabelXcell.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(881, 43)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(89, 20)
        Me.Label6.TabIndex = 54
        Me.Label6.Text = "Freq.(MHz)"
        '
        'LabelFreq
        '
        Me.LabelFreq.BackColor = System.Drawing.Color.White
        Me.LabelFreq.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelFreq.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFreq.Location = New System.Drawing.Point(799, 39)
        Me.LabelFreq.Name = "LabelFreq"
        Me.LabelFreq.Size = New System.Drawing.Size(76, 28)
        Me.LabelFreq.TabIndex = 53
        Me.LabelFreq.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(672, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 20)
        Me.Label4.TabIndex = 52
        Me.Label4.Text = "Polarization"
        '
        'LabelPolarization
        '
        Me.LabelPolarization.BackColor = System.Drawing.Color.White
        Me.LabelPolarization.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelPolarization.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPolarization.Location = New System.Drawing.Point(593, 39)
        Me.LabelPolarization.Name = "LabelPolarization"
        Me.LabelPolarization.Size = New System.Drawing.Size(76, 28)
        Me.LabelPolarization.TabIndex = 51
        Me.LabelPolarization.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(672, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 20)
        Me.Label2.TabIndex = 50
        Me.Label2.Text = "Channel"
        '
        'ComboChannel
        '
        Me.ComboChannel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboChannel.FormattingEnabled = True
        Me.ComboChannel.Location = New System.Drawing.Point(593, 4)
        Me.ComboChannel.Name = "ComboChannel"
        Me.ComboChannel.Size = New System.Drawing.Size(76, 28)
        Me.ComboChannel.TabIndex = 49
        '
        'LabelRadarCommunication
        '
        Me.LabelRadarCommunication.BackColor = System.Drawing.SystemColors.Control
        Me.LabelRadarCommunication.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelRadarCommunication.Location = New System.Drawing.Point(60, 17)
        Me.LabelRadarCommunication.Name = "LabelRadarCommunication"
        Me.LabelRadarCommunication.Size = New System.Drawing.Size(463, 29)
        Me.LabelRadarCommunication.TabIndex = 64
        Me.LabelRadarCommunication.Text = "Radar communication OK"
        '
        'LabelAntennaConnection
        '
        Me.LabelAntennaConnection.BackColor = System.Drawing.SystemColors.Control
        Me.LabelAntennaConnection.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAntennaConnection.Location = New System.Drawing.Point(60, 64)
        Me.LabelAntennaConnection.Name = "LabelAntennaConnection"
        Me.LabelAntennaConnection.Size = New System.Drawing.Size(463, 31)
        Me.LabelAntennaConnection.TabIndex = 65
        Me.LabelAntennaConnection.Text = "Antenna connection"
        '
        'LabelRadarSignal
        '
        Me.LabelRadarSignal.BackColor = System.Drawing.SystemColors.Control
        Me.LabelRadarSignal.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelRadarSignal.Location = New System.Drawing.Point(60, 111)
        Me.LabelRadarSignal.Name = "LabelRadarSignal"
        Me.LabelRadarSignal.Size = New System.Drawing.Size(459, 70)
        Me.LabelRadarSignal.TabIndex = 66
        Me.LabelRadarSignal.Text = "Radar signal OK"
        '
        'CommandResize
        '
        Me.CommandResize.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandResize.ForeColor = System.Drawing.Color.Black
        Me.CommandResize.Location = New System.Drawing.Point(287, 537)
        Me.CommandResize.Name = "CommandResize"
        Me.CommandResize.Size = New System.Drawing.Size(189, 41)
        Me.CommandResize.TabIndex = 70
        Me.CommandResize.Text = "Show advanced"
        Me.CommandResize.UseVisualStyleBackColor = True
        '
        'PictureRadarCommunication
        '
        Me.PictureRadarCommunication.Image = My.Resources.Resources.led_green
        Me.PictureRadarCommunication.Location = New System.Drawing.Point(3, 4)
        Me.PictureRadarCommunication.Name = "PictureRadarCommunication"
        Me.PictureRadarCommunication.Size = New System.Drawing.Size(51, 53)
        Me.PictureRadarCommunication.TabIndex = 71
        Me.PictureRadarCommunication.TabStop = False
        '
        'PictureAntennaConnection
        '
        Me.PictureAntennaConnection.Image = My.Resources.Resources.led_red
        Me.PictureAntennaConnection.Location = New System.Drawing.Point(3, 53)
        Me.PictureAntennaConnection.Name = "PictureAntennaConnection"
        Me.PictureAntennaConnection.Size = New System.Drawing.Size(51, 53)
        Me.PictureAntennaConnection.TabIndex = 72
        Me.PictureAntennaConnection.TabStop = False
        '
        'PictureRadarSignal
        '
        Me.PictureRadarSignal.Image = My.Resources.Resources.led_green
        Me.PictureRadarSignal.Location = New System.Drawing.Point(3, 102)
        Me.PictureRadarSignal.Name = "PictureRadarSignal"
        Me.PictureRadarSignal.Size = New System.Drawing.Size(51, 53)
        Me.PictureRadarSignal.TabIndex = 73
        Me.PictureRadarSignal.TabStop = False
        '
        'CommandPreviousCh
        '
        Me.CommandPreviousCh.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandPreviousCh.ForeColor = System.Drawing.Color.Blue
        Me.CommandPreviousCh.Location = New System.Drawing.Point(501, 4)
        Me.CommandPreviousCh.Name = "CommandPreviousCh"
        Me.CommandPreviousCh.Size = New System.Drawing.Size(40, 31)
        Me.CommandPreviousCh.TabIndex = 75
        Me.CommandPreviousCh.Text = "-"
        Me.CommandPreviousCh.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.CommandPreviousCh.UseVisualStyleBackColor = True
        '
        'CommandNextCh
        '
        Me.CommandNextCh.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandNextCh.ForeColor = System.Drawing.Color.Blue
        Me.CommandNextCh.Location = New System.Drawing.Point(547, 4)
        Me.CommandNextCh.Name = "CommandNextCh"
        Me.CommandNextCh.Size = New System.Drawing.Size(40, 31)
        Me.CommandNextCh.TabIndex = 74
        Me.CommandNextCh.Text = "+"
        Me.CommandNextCh.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CommandNextCh.UseVisualStyleBackColor = True
        '
        'SweepView
        '
        Me.SweepView.Location = New System.Drawing.Point(489, 108)
        Me.SweepView.Name = "SweepView"
        Me.SweepView.Size = New System.Drawing.Size(481, 470)
        Me.SweepView.TabIndex = 47
        '
        'SystemView
        '
        Me.SystemView.BackColor = System.Drawing.Color.White
        Me.SystemView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SystemView.Cursor = System.Windows.Forms.Cursors.Cross
        Me.SystemView.Location = New System.Drawing.Point(12, 184)
        Me.SystemView.Name = "SystemView"
        Me.SystemView.Size = New System.Drawing.Size(464, 340)
        Me.SystemView.TabIndex = 27
        '
        'FormDiagnostic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(976, 626)
        Me.Controls.Add(Me.CommandPreviousCh)
        Me.Controls.Add(Me.CommandNextCh)
        Me.Controls.Add(Me.PictureRadarSignal)
        Me.Controls.Add(Me.PictureAntennaConnection)
        Me.Controls.Add(Me.PictureRadarCommunication)
        Me.Controls.Add(Me.CommandResize)
        Me.Controls.Add(Me.LabelRadarSignal)
        Me.Controls.Add(Me.LabelAntennaConnection)
        Me.Controls.Add(Me.LabelRadarCommunication)
        Me.Controls.Add(Me.LabelRx)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.LabelTx)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.LabelRange)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.LabelXcell)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LabelFreq)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LabelPolarization)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ComboChannel)
        Me.Controls.Add(Me.SweepView)
        Me.Controls.Add(Me.SystemView)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FormDiagnostic"
        Me.Text = "Test"
        CType(Me.PictureRadarCommunication, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureAntennaConnection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureRadarSignal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SystemView As SystemView
    Friend WithEvents SweepView As SweepView
    Friend WithEvents LabelRx As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents LabelTx As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents LabelXcell As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LabelFreq As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelPolarization As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboChannel As System.Windows.Forms.ComboBox
    Friend WithEvents LabelRadarCommunication As System.Windows.Forms.Label
    Friend WithEvents LabelAntennaConnection As System.Windows.Forms.Label
    Friend WithEvents LabelRadarSignal As System.Windows.Forms.Label
    Friend WithEvents CommandResize As System.Windows.Forms.Button
    Friend WithEvents PictureRadarCommunication As System.Windows.Forms.PictureBox
    Friend WithEvents PictureAntennaConnection As System.Windows.Forms.PictureBox
    Friend WithEvents PictureRadarSignal As System.Windows.Forms.PictureBox
    Friend WithEvents CommandPreviousCh As System.Windows.Forms.Button
    Friend WithEvents CommandNextCh As System.Windows.Forms.Button
End Class

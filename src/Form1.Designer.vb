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
        Me.components = New System.ComponentModel.Container()
        Me.cbMidiOut = New System.Windows.Forms.ComboBox()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.lblActivity = New System.Windows.Forms.Label()
        Me.btnNote0 = New System.Windows.Forms.Button()
        Me.btnNote1 = New System.Windows.Forms.Button()
        Me.btnNote2 = New System.Windows.Forms.Button()
        Me.btnNote3 = New System.Windows.Forms.Button()
        Me.btnNote4 = New System.Windows.Forms.Button()
        Me.btnNote5 = New System.Windows.Forms.Button()
        Me.btnNote6 = New System.Windows.Forms.Button()
        Me.btnNote7 = New System.Windows.Forms.Button()
        Me.btnScales = New System.Windows.Forms.Button()
        Me.tmrActivity = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'cbMidiOut
        '
        Me.cbMidiOut.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbMidiOut.FormattingEnabled = True
        Me.cbMidiOut.Location = New System.Drawing.Point(12, 12)
        Me.cbMidiOut.Name = "cbMidiOut"
        Me.cbMidiOut.Size = New System.Drawing.Size(200, 21)
        Me.cbMidiOut.TabIndex = 0
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(218, 11)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 23)
        Me.btnRefresh.TabIndex = 1
        Me.btnRefresh.Text = "Refresh"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(299, 11)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(75, 23)
        Me.btnReset.TabIndex = 2
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'lblActivity
        '
        Me.lblActivity.BackColor = System.Drawing.Color.DarkGreen
        Me.lblActivity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblActivity.Location = New System.Drawing.Point(386, 14)
        Me.lblActivity.Name = "lblActivity"
        Me.lblActivity.Size = New System.Drawing.Size(16, 16)
        Me.lblActivity.TabIndex = 12
        '
        'btnNote0
        '
        Me.btnNote0.Location = New System.Drawing.Point(12, 45)
        Me.btnNote0.Name = "btnNote0"
        Me.btnNote0.Size = New System.Drawing.Size(45, 35)
        Me.btnNote0.TabIndex = 3
        Me.btnNote0.UseVisualStyleBackColor = True
        '
        'btnNote1
        '
        Me.btnNote1.Location = New System.Drawing.Point(61, 45)
        Me.btnNote1.Name = "btnNote1"
        Me.btnNote1.Size = New System.Drawing.Size(45, 35)
        Me.btnNote1.TabIndex = 4
        Me.btnNote1.UseVisualStyleBackColor = True
        '
        'btnNote2
        '
        Me.btnNote2.Location = New System.Drawing.Point(110, 45)
        Me.btnNote2.Name = "btnNote2"
        Me.btnNote2.Size = New System.Drawing.Size(45, 35)
        Me.btnNote2.TabIndex = 5
        Me.btnNote2.UseVisualStyleBackColor = True
        '
        'btnNote3
        '
        Me.btnNote3.Location = New System.Drawing.Point(159, 45)
        Me.btnNote3.Name = "btnNote3"
        Me.btnNote3.Size = New System.Drawing.Size(45, 35)
        Me.btnNote3.TabIndex = 6
        Me.btnNote3.UseVisualStyleBackColor = True
        '
        'btnNote4
        '
        Me.btnNote4.Location = New System.Drawing.Point(208, 45)
        Me.btnNote4.Name = "btnNote4"
        Me.btnNote4.Size = New System.Drawing.Size(45, 35)
        Me.btnNote4.TabIndex = 7
        Me.btnNote4.UseVisualStyleBackColor = True
        '
        'btnNote5
        '
        Me.btnNote5.Location = New System.Drawing.Point(257, 45)
        Me.btnNote5.Name = "btnNote5"
        Me.btnNote5.Size = New System.Drawing.Size(45, 35)
        Me.btnNote5.TabIndex = 8
        Me.btnNote5.UseVisualStyleBackColor = True
        '
        'btnNote6
        '
        Me.btnNote6.Location = New System.Drawing.Point(306, 45)
        Me.btnNote6.Name = "btnNote6"
        Me.btnNote6.Size = New System.Drawing.Size(45, 35)
        Me.btnNote6.TabIndex = 9
        Me.btnNote6.UseVisualStyleBackColor = True
        '
        'btnNote7
        '
        Me.btnNote7.Location = New System.Drawing.Point(355, 45)
        Me.btnNote7.Name = "btnNote7"
        Me.btnNote7.Size = New System.Drawing.Size(45, 35)
        Me.btnNote7.TabIndex = 10
        Me.btnNote7.UseVisualStyleBackColor = True
        '
        'btnScales
        '
        Me.btnScales.Location = New System.Drawing.Point(12, 90)
        Me.btnScales.Name = "btnScales"
        Me.btnScales.Size = New System.Drawing.Size(75, 23)
        Me.btnScales.TabIndex = 11
        Me.btnScales.Text = "Scales..."
        Me.btnScales.UseVisualStyleBackColor = True
        '
        'tmrActivity
        '
        Me.tmrActivity.Interval = 150
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(414, 125)
        Me.Controls.Add(Me.cbMidiOut)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.lblActivity)
        Me.Controls.Add(Me.btnNote0)
        Me.Controls.Add(Me.btnNote1)
        Me.Controls.Add(Me.btnNote2)
        Me.Controls.Add(Me.btnNote3)
        Me.Controls.Add(Me.btnNote4)
        Me.Controls.Add(Me.btnNote5)
        Me.Controls.Add(Me.btnNote6)
        Me.Controls.Add(Me.btnNote7)
        Me.Controls.Add(Me.btnScales)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "EyePlayMusic"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cbMidiOut As System.Windows.Forms.ComboBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents lblActivity As System.Windows.Forms.Label
    Friend WithEvents btnNote0 As System.Windows.Forms.Button
    Friend WithEvents btnNote1 As System.Windows.Forms.Button
    Friend WithEvents btnNote2 As System.Windows.Forms.Button
    Friend WithEvents btnNote3 As System.Windows.Forms.Button
    Friend WithEvents btnNote4 As System.Windows.Forms.Button
    Friend WithEvents btnNote5 As System.Windows.Forms.Button
    Friend WithEvents btnNote6 As System.Windows.Forms.Button
    Friend WithEvents btnNote7 As System.Windows.Forms.Button
    Friend WithEvents btnScales As System.Windows.Forms.Button
    Friend WithEvents tmrActivity As System.Windows.Forms.Timer

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class pvModelChoice
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(pvModelChoice))
        Me.initialiseModel = New System.Windows.Forms.Button
        Me.modelChoice1 = New System.Windows.Forms.ListBox
        Me.resetModel = New System.Windows.Forms.Button
        Me.progBar = New System.Windows.Forms.ProgressBar
        Me.progBarText = New System.Windows.Forms.Label
        Me.versionNumber = New System.Windows.Forms.Label
        Me.cancelRun = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'initialiseModel
        '
        Me.initialiseModel.Location = New System.Drawing.Point(69, 205)
        Me.initialiseModel.Name = "initialiseModel"
        Me.initialiseModel.Size = New System.Drawing.Size(48, 40)
        Me.initialiseModel.TabIndex = 1
        Me.initialiseModel.Text = "Go"
        Me.initialiseModel.UseVisualStyleBackColor = True
        '
        'modelChoice1
        '
        Me.modelChoice1.FormattingEnabled = True
        Me.modelChoice1.Location = New System.Drawing.Point(60, 52)
        Me.modelChoice1.Name = "modelChoice1"
        Me.modelChoice1.Size = New System.Drawing.Size(175, 56)
        Me.modelChoice1.TabIndex = 2
        '
        'resetModel
        '
        Me.resetModel.Location = New System.Drawing.Point(177, 205)
        Me.resetModel.Name = "resetModel"
        Me.resetModel.Size = New System.Drawing.Size(48, 40)
        Me.resetModel.TabIndex = 3
        Me.resetModel.Text = "Reset"
        Me.resetModel.UseVisualStyleBackColor = True
        '
        'progBar
        '
        Me.progBar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.progBar.Location = New System.Drawing.Point(17, 177)
        Me.progBar.Name = "progBar"
        Me.progBar.Size = New System.Drawing.Size(266, 10)
        Me.progBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.progBar.TabIndex = 4
        Me.progBar.Visible = False
        '
        'progBarText
        '
        Me.progBarText.AutoSize = True
        Me.progBarText.BackColor = System.Drawing.Color.Transparent
        Me.progBarText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.progBarText.ForeColor = System.Drawing.Color.White
        Me.progBarText.Location = New System.Drawing.Point(17, 159)
        Me.progBarText.Name = "progBarText"
        Me.progBarText.Size = New System.Drawing.Size(0, 14)
        Me.progBarText.TabIndex = 5
        '
        'versionNumber
        '
        Me.versionNumber.AutoSize = True
        Me.versionNumber.BackColor = System.Drawing.Color.Transparent
        Me.versionNumber.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.versionNumber.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.versionNumber.ForeColor = System.Drawing.Color.White
        Me.versionNumber.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.versionNumber.Location = New System.Drawing.Point(248, 231)
        Me.versionNumber.Name = "versionNumber"
        Me.versionNumber.Size = New System.Drawing.Size(0, 14)
        Me.versionNumber.TabIndex = 6
        Me.versionNumber.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cancelRun
        '
        Me.cancelRun.Location = New System.Drawing.Point(123, 205)
        Me.cancelRun.Name = "cancelRun"
        Me.cancelRun.Size = New System.Drawing.Size(48, 40)
        Me.cancelRun.TabIndex = 7
        Me.cancelRun.Text = "Cancel"
        Me.cancelRun.UseVisualStyleBackColor = True
        '
        'pvModelChoice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.Gallemex_Ratings_Icon
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(301, 267)
        Me.Controls.Add(Me.cancelRun)
        Me.Controls.Add(Me.versionNumber)
        Me.Controls.Add(Me.progBarText)
        Me.Controls.Add(Me.progBar)
        Me.Controls.Add(Me.resetModel)
        Me.Controls.Add(Me.modelChoice1)
        Me.Controls.Add(Me.initialiseModel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "pvModelChoice"
        Me.Text = "Gallemex PCM Suite"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents initialiseModel As System.Windows.Forms.Button
    Friend WithEvents modelChoice1 As System.Windows.Forms.ListBox
    Friend WithEvents resetModel As System.Windows.Forms.Button
    Friend WithEvents progBar As System.Windows.Forms.ProgressBar
    Friend WithEvents progBarText As System.Windows.Forms.Label
    Friend WithEvents versionNumber As System.Windows.Forms.Label
    Friend WithEvents cancelRun As System.Windows.Forms.Button
End Class

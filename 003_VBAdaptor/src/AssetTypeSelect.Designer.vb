<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AssetTypeSelect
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AssetTypeSelect))
        Me.CheckBox_ABS = New System.Windows.Forms.CheckBox()
        Me.CheckBox_LCorp = New System.Windows.Forms.CheckBox()
        Me.CheckBox_SMECorp = New System.Windows.Forms.CheckBox()
        Me.initialiseModel = New System.Windows.Forms.Button()
        Me.CheckBox_PF = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'CheckBox_ABS
        '
        Me.CheckBox_ABS.AutoSize = True
        Me.CheckBox_ABS.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_ABS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.CheckBox_ABS.ForeColor = System.Drawing.Color.White
        Me.CheckBox_ABS.Location = New System.Drawing.Point(47, 22)
        Me.CheckBox_ABS.Name = "CheckBox_ABS"
        Me.CheckBox_ABS.Size = New System.Drawing.Size(150, 17)
        Me.CheckBox_ABS.TabIndex = 0
        Me.CheckBox_ABS.Text = "Asset Back Securities"
        Me.CheckBox_ABS.UseVisualStyleBackColor = False
        '
        'CheckBox_LCorp
        '
        Me.CheckBox_LCorp.AutoSize = True
        Me.CheckBox_LCorp.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_LCorp.Checked = True
        Me.CheckBox_LCorp.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_LCorp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.CheckBox_LCorp.ForeColor = System.Drawing.Color.White
        Me.CheckBox_LCorp.Location = New System.Drawing.Point(47, 45)
        Me.CheckBox_LCorp.Name = "CheckBox_LCorp"
        Me.CheckBox_LCorp.Size = New System.Drawing.Size(123, 17)
        Me.CheckBox_LCorp.TabIndex = 1
        Me.CheckBox_LCorp.Text = "Large Corporates"
        Me.CheckBox_LCorp.UseVisualStyleBackColor = False
        '
        'CheckBox_SMECorp
        '
        Me.CheckBox_SMECorp.AutoSize = True
        Me.CheckBox_SMECorp.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_SMECorp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.CheckBox_SMECorp.ForeColor = System.Drawing.Color.White
        Me.CheckBox_SMECorp.Location = New System.Drawing.Point(47, 68)
        Me.CheckBox_SMECorp.Name = "CheckBox_SMECorp"
        Me.CheckBox_SMECorp.Size = New System.Drawing.Size(228, 17)
        Me.CheckBox_SMECorp.TabIndex = 2
        Me.CheckBox_SMECorp.Text = "Small and Medium Sized Corporates"
        Me.CheckBox_SMECorp.UseVisualStyleBackColor = False
        '
        'initialiseModel
        '
        Me.initialiseModel.Location = New System.Drawing.Point(132, 157)
        Me.initialiseModel.Name = "initialiseModel"
        Me.initialiseModel.Size = New System.Drawing.Size(48, 40)
        Me.initialiseModel.TabIndex = 9
        Me.initialiseModel.Text = "Go"
        Me.initialiseModel.UseVisualStyleBackColor = True
        '
        'CheckBox_PF
        '
        Me.CheckBox_PF.AutoSize = True
        Me.CheckBox_PF.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_PF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.CheckBox_PF.ForeColor = System.Drawing.Color.White
        Me.CheckBox_PF.Location = New System.Drawing.Point(47, 91)
        Me.CheckBox_PF.Name = "CheckBox_PF"
        Me.CheckBox_PF.Size = New System.Drawing.Size(170, 17)
        Me.CheckBox_PF.TabIndex = 10
        Me.CheckBox_PF.Text = "Public Finance Securities"
        Me.CheckBox_PF.UseVisualStyleBackColor = False
        '
        'AssetTypeSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Controls.Add(Me.CheckBox_PF)
        Me.Controls.Add(Me.initialiseModel)
        Me.Controls.Add(Me.CheckBox_SMECorp)
        Me.Controls.Add(Me.CheckBox_LCorp)
        Me.Controls.Add(Me.CheckBox_ABS)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AssetTypeSelect"
        Me.Text = "AssetTypeSelection"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CheckBox_ABS As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_LCorp As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_SMECorp As System.Windows.Forms.CheckBox
    Friend WithEvents initialiseModel As System.Windows.Forms.Button
    Friend WithEvents CheckBox_PF As System.Windows.Forms.CheckBox
End Class

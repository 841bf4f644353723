<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSQLSetup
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
        Me.lblServer = New System.Windows.Forms.Label()
        Me.btnSetServer = New System.Windows.Forms.Button()
        Me.lblServerInstructions = New System.Windows.Forms.Label()
        Me.cmbServerName = New System.Windows.Forms.ComboBox()
        Me.btnAdvanced = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(20, 26)
        Me.lblServer.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(89, 18)
        Me.lblServer.TabIndex = 8
        Me.lblServer.Text = "SQL Server"
        '
        'btnSetServer
        '
        Me.btnSetServer.Location = New System.Drawing.Point(552, 19)
        Me.btnSetServer.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSetServer.Name = "btnSetServer"
        Me.btnSetServer.Size = New System.Drawing.Size(112, 32)
        Me.btnSetServer.TabIndex = 9
        Me.btnSetServer.Text = "Set Server"
        Me.btnSetServer.UseVisualStyleBackColor = True
        '
        'lblServerInstructions
        '
        Me.lblServerInstructions.AutoSize = True
        Me.lblServerInstructions.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblServerInstructions.Location = New System.Drawing.Point(135, 55)
        Me.lblServerInstructions.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblServerInstructions.Name = "lblServerInstructions"
        Me.lblServerInstructions.Size = New System.Drawing.Size(545, 19)
        Me.lblServerInstructions.TabIndex = 10
        Me.lblServerInstructions.Text = "Please select the name of the computer that hosts your main database."
        '
        'cmbServerName
        '
        Me.cmbServerName.FormattingEnabled = True
        Me.cmbServerName.Location = New System.Drawing.Point(138, 23)
        Me.cmbServerName.Name = "cmbServerName"
        Me.cmbServerName.Size = New System.Drawing.Size(407, 26)
        Me.cmbServerName.TabIndex = 11
        '
        'btnAdvanced
        '
        Me.btnAdvanced.Location = New System.Drawing.Point(782, 19)
        Me.btnAdvanced.Name = "btnAdvanced"
        Me.btnAdvanced.Size = New System.Drawing.Size(105, 32)
        Me.btnAdvanced.TabIndex = 12
        Me.btnAdvanced.Text = "Advanced"
        Me.btnAdvanced.UseVisualStyleBackColor = True
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(671, 19)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(105, 32)
        Me.btnTest.TabIndex = 13
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'frmSQLSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 89)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnAdvanced)
        Me.Controls.Add(Me.cmbServerName)
        Me.Controls.Add(Me.lblServerInstructions)
        Me.Controls.Add(Me.btnSetServer)
        Me.Controls.Add(Me.lblServer)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmSQLSetup"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL Server Setup"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents btnSetServer As System.Windows.Forms.Button
    Friend WithEvents lblServerInstructions As System.Windows.Forms.Label
    Friend WithEvents cmbServerName As System.Windows.Forms.ComboBox
    Friend WithEvents btnAdvanced As System.Windows.Forms.Button
    Friend WithEvents btnTest As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCAPDataConfiguration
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCAPDataConfiguration))
        Me.txtDBName = New System.Windows.Forms.TextBox()
        Me.txtDatapath = New System.Windows.Forms.TextBox()
        Me.lblDBName = New System.Windows.Forms.Label()
        Me.lblDatapath = New System.Windows.Forms.Label()
        Me.btnSaveSettings = New System.Windows.Forms.Button()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.lblStation = New System.Windows.Forms.Label()
        Me.txtStation = New System.Windows.Forms.TextBox()
        Me.lblUserID = New System.Windows.Forms.Label()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnTestConnection = New System.Windows.Forms.Button()
        Me.btnBrowseDatapath = New System.Windows.Forms.Button()
        Me.fbdDatapath = New System.Windows.Forms.FolderBrowserDialog()
        Me.cmbServerName = New System.Windows.Forms.ComboBox()
        Me.btnFixStation = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtDBName
        '
        Me.txtDBName.Location = New System.Drawing.Point(102, 79)
        Me.txtDBName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDBName.Name = "txtDBName"
        Me.txtDBName.Size = New System.Drawing.Size(363, 26)
        Me.txtDBName.TabIndex = 0
        '
        'txtDatapath
        '
        Me.txtDatapath.Location = New System.Drawing.Point(102, 45)
        Me.txtDatapath.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDatapath.Name = "txtDatapath"
        Me.txtDatapath.Size = New System.Drawing.Size(363, 26)
        Me.txtDatapath.TabIndex = 1
        '
        'lblDBName
        '
        Me.lblDBName.AutoSize = True
        Me.lblDBName.Location = New System.Drawing.Point(21, 82)
        Me.lblDBName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDBName.Name = "lblDBName"
        Me.lblDBName.Size = New System.Drawing.Size(73, 18)
        Me.lblDBName.TabIndex = 2
        Me.lblDBName.Text = "DBName"
        '
        'lblDatapath
        '
        Me.lblDatapath.AutoSize = True
        Me.lblDatapath.Location = New System.Drawing.Point(22, 48)
        Me.lblDatapath.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDatapath.Name = "lblDatapath"
        Me.lblDatapath.Size = New System.Drawing.Size(72, 18)
        Me.lblDatapath.TabIndex = 3
        Me.lblDatapath.Text = "Datapath"
        '
        'btnSaveSettings
        '
        Me.btnSaveSettings.Location = New System.Drawing.Point(102, 217)
        Me.btnSaveSettings.Margin = New System.Windows.Forms.Padding(4)
        Me.btnSaveSettings.Name = "btnSaveSettings"
        Me.btnSaveSettings.Size = New System.Drawing.Size(112, 32)
        Me.btnSaveSettings.TabIndex = 4
        Me.btnSaveSettings.Text = "Save"
        Me.btnSaveSettings.UseVisualStyleBackColor = True
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(41, 15)
        Me.lblServer.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Size = New System.Drawing.Size(54, 18)
        Me.lblServer.TabIndex = 6
        Me.lblServer.Text = "Server"
        '
        'lblStation
        '
        Me.lblStation.AutoSize = True
        Me.lblStation.Location = New System.Drawing.Point(38, 184)
        Me.lblStation.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStation.Name = "lblStation"
        Me.lblStation.Size = New System.Drawing.Size(57, 18)
        Me.lblStation.TabIndex = 10
        Me.lblStation.Text = "Station"
        '
        'txtStation
        '
        Me.txtStation.Location = New System.Drawing.Point(102, 181)
        Me.txtStation.Margin = New System.Windows.Forms.Padding(4)
        Me.txtStation.Name = "txtStation"
        Me.txtStation.Size = New System.Drawing.Size(148, 26)
        Me.txtStation.TabIndex = 9
        Me.txtStation.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblUserID
        '
        Me.lblUserID.AutoSize = True
        Me.lblUserID.Location = New System.Drawing.Point(34, 116)
        Me.lblUserID.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.Size = New System.Drawing.Size(60, 18)
        Me.lblUserID.TabIndex = 12
        Me.lblUserID.Text = "User ID"
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(102, 113)
        Me.txtUserID.Margin = New System.Windows.Forms.Padding(4)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(148, 26)
        Me.txtUserID.TabIndex = 11
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(16, 150)
        Me.lblPassword.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(78, 18)
        Me.lblPassword.TabIndex = 14
        Me.lblPassword.Text = "Password"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(102, 147)
        Me.txtPassword.Margin = New System.Windows.Forms.Padding(4)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(148, 26)
        Me.txtPassword.TabIndex = 13
        '
        'btnTestConnection
        '
        Me.btnTestConnection.Location = New System.Drawing.Point(221, 217)
        Me.btnTestConnection.Name = "btnTestConnection"
        Me.btnTestConnection.Size = New System.Drawing.Size(145, 32)
        Me.btnTestConnection.TabIndex = 15
        Me.btnTestConnection.Text = "Test Connection"
        Me.btnTestConnection.UseVisualStyleBackColor = True
        '
        'btnBrowseDatapath
        '
        Me.btnBrowseDatapath.Location = New System.Drawing.Point(472, 45)
        Me.btnBrowseDatapath.Name = "btnBrowseDatapath"
        Me.btnBrowseDatapath.Size = New System.Drawing.Size(30, 26)
        Me.btnBrowseDatapath.TabIndex = 16
        Me.btnBrowseDatapath.Text = "..."
        Me.btnBrowseDatapath.UseVisualStyleBackColor = True
        '
        'fbdDatapath
        '
        Me.fbdDatapath.SelectedPath = "C:\SW"
        '
        'cmbServerName
        '
        Me.cmbServerName.FormattingEnabled = True
        Me.cmbServerName.Location = New System.Drawing.Point(102, 12)
        Me.cmbServerName.Name = "cmbServerName"
        Me.cmbServerName.Size = New System.Drawing.Size(407, 26)
        Me.cmbServerName.TabIndex = 18
        '
        'btnFixStation
        '
        Me.btnFixStation.Location = New System.Drawing.Point(258, 178)
        Me.btnFixStation.Margin = New System.Windows.Forms.Padding(4)
        Me.btnFixStation.Name = "btnFixStation"
        Me.btnFixStation.Size = New System.Drawing.Size(108, 32)
        Me.btnFixStation.TabIndex = 19
        Me.btnFixStation.Text = "Fix Station"
        Me.btnFixStation.UseVisualStyleBackColor = True
        '
        'frmCAPDataConfiguration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 263)
        Me.Controls.Add(Me.btnFixStation)
        Me.Controls.Add(Me.cmbServerName)
        Me.Controls.Add(Me.btnBrowseDatapath)
        Me.Controls.Add(Me.btnTestConnection)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblUserID)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.lblStation)
        Me.Controls.Add(Me.txtStation)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.btnSaveSettings)
        Me.Controls.Add(Me.lblDatapath)
        Me.Controls.Add(Me.lblDBName)
        Me.Controls.Add(Me.txtDatapath)
        Me.Controls.Add(Me.txtDBName)
        Me.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmCAPDataConfiguration"
        Me.Text = "CAP Database Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtDBName As System.Windows.Forms.TextBox
    Friend WithEvents txtDatapath As System.Windows.Forms.TextBox
    Friend WithEvents lblDBName As System.Windows.Forms.Label
    Friend WithEvents lblDatapath As System.Windows.Forms.Label
    Friend WithEvents btnSaveSettings As System.Windows.Forms.Button
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents lblStation As System.Windows.Forms.Label
    Friend WithEvents txtStation As System.Windows.Forms.TextBox
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents btnTestConnection As System.Windows.Forms.Button
    Friend WithEvents btnBrowseDatapath As System.Windows.Forms.Button
    Friend WithEvents fbdDatapath As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cmbServerName As System.Windows.Forms.ComboBox
    Friend WithEvents btnFixStation As System.Windows.Forms.Button

End Class

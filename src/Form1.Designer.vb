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
        Me.BTN_SelectFolder = New System.Windows.Forms.Button()
        Me.CB_UseSubFolders = New System.Windows.Forms.CheckBox()
        Me.NUD_Volume = New System.Windows.Forms.NumericUpDown()
        Me.LBL_Volume = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NUD_StillDelay = New System.Windows.Forms.NumericUpDown()
        Me.BT_OK = New System.Windows.Forms.Button()
        Me.TB_Folder = New System.Windows.Forms.TextBox()
        Me.BIUI = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.NUD_Volume, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUD_StillDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BTN_SelectFolder
        '
        Me.BTN_SelectFolder.Location = New System.Drawing.Point(12, 12)
        Me.BTN_SelectFolder.Name = "BTN_SelectFolder"
        Me.BTN_SelectFolder.Size = New System.Drawing.Size(101, 23)
        Me.BTN_SelectFolder.TabIndex = 0
        Me.BTN_SelectFolder.Text = "Select Folder ..."
        Me.BTN_SelectFolder.UseVisualStyleBackColor = True
        '
        'CB_UseSubFolders
        '
        Me.CB_UseSubFolders.AutoSize = True
        Me.CB_UseSubFolders.Checked = True
        Me.CB_UseSubFolders.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CB_UseSubFolders.Location = New System.Drawing.Point(119, 16)
        Me.CB_UseSubFolders.Name = "CB_UseSubFolders"
        Me.CB_UseSubFolders.Size = New System.Drawing.Size(96, 17)
        Me.CB_UseSubFolders.TabIndex = 1
        Me.CB_UseSubFolders.Text = "Use subfolders"
        Me.CB_UseSubFolders.UseVisualStyleBackColor = True
        '
        'NUD_Volume
        '
        Me.NUD_Volume.Location = New System.Drawing.Point(12, 65)
        Me.NUD_Volume.Name = "NUD_Volume"
        Me.NUD_Volume.Size = New System.Drawing.Size(53, 20)
        Me.NUD_Volume.TabIndex = 3
        Me.NUD_Volume.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NUD_Volume.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'LBL_Volume
        '
        Me.LBL_Volume.AutoSize = True
        Me.LBL_Volume.Location = New System.Drawing.Point(71, 67)
        Me.LBL_Volume.Name = "LBL_Volume"
        Me.LBL_Volume.Size = New System.Drawing.Size(45, 13)
        Me.LBL_Volume.TabIndex = 4
        Me.LBL_Volume.Text = "Volume."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(71, 93)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Still delay."
        '
        'NUD_StillDelay
        '
        Me.NUD_StillDelay.Increment = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NUD_StillDelay.Location = New System.Drawing.Point(12, 91)
        Me.NUD_StillDelay.Maximum = New Decimal(New Integer() {600, 0, 0, 0})
        Me.NUD_StillDelay.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NUD_StillDelay.Name = "NUD_StillDelay"
        Me.NUD_StillDelay.Size = New System.Drawing.Size(53, 20)
        Me.NUD_StillDelay.TabIndex = 5
        Me.NUD_StillDelay.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NUD_StillDelay.Value = New Decimal(New Integer() {60, 0, 0, 0})
        '
        'BT_OK
        '
        Me.BT_OK.Location = New System.Drawing.Point(166, 88)
        Me.BT_OK.Name = "BT_OK"
        Me.BT_OK.Size = New System.Drawing.Size(93, 23)
        Me.BT_OK.TabIndex = 8
        Me.BT_OK.Text = "OK"
        Me.BT_OK.UseVisualStyleBackColor = True
        '
        'TB_Folder
        '
        Me.TB_Folder.Location = New System.Drawing.Point(12, 39)
        Me.TB_Folder.Name = "TB_Folder"
        Me.TB_Folder.Size = New System.Drawing.Size(247, 20)
        Me.TB_Folder.TabIndex = 2
        '
        'BIUI
        '
        Me.BIUI.AutoSize = True
        Me.BIUI.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BIUI.Location = New System.Drawing.Point(130, 71)
        Me.BIUI.Name = "BIUI"
        Me.BIUI.Size = New System.Drawing.Size(10, 9)
        Me.BIUI.TabIndex = 7
        Me.BIUI.Text = "~"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 114)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "N for next media."
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(271, 135)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BIUI)
        Me.Controls.Add(Me.TB_Folder)
        Me.Controls.Add(Me.BT_OK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NUD_StillDelay)
        Me.Controls.Add(Me.LBL_Volume)
        Me.Controls.Add(Me.NUD_Volume)
        Me.Controls.Add(Me.CB_UseSubFolders)
        Me.Controls.Add(Me.BTN_SelectFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "Form1"
        Me.ShowInTaskbar = False
        Me.Text = "hAVscr settings"
        CType(Me.NUD_Volume, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUD_StillDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BTN_SelectFolder As System.Windows.Forms.Button
    Friend WithEvents CB_UseSubFolders As System.Windows.Forms.CheckBox
    Friend WithEvents NUD_Volume As System.Windows.Forms.NumericUpDown
    Friend WithEvents LBL_Volume As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NUD_StillDelay As System.Windows.Forms.NumericUpDown
    Friend WithEvents BT_OK As System.Windows.Forms.Button
    Friend WithEvents TB_Folder As System.Windows.Forms.TextBox
    Friend WithEvents BIUI As System.Windows.Forms.Label
    Friend WithEvents Label2 As Label
End Class

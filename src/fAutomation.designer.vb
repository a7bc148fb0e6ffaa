<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fAutomation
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
        Me.FrameNewFolder = New System.Windows.Forms.GroupBox
        Me.cmdPickFolder = New System.Windows.Forms.Button
        Me.frameNew = New System.Windows.Forms.GroupBox
        Me.tbSiteList = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblFieldsCount = New System.Windows.Forms.Label
        Me.cmdAddFolder = New System.Windows.Forms.Button
        Me.lblConfirm = New System.Windows.Forms.Label
        Me.cmdFields = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtSelectedFolder = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.frameFolders = New System.Windows.Forms.GroupBox
        Me.lvFolders = New System.Windows.Forms.ListView
        Me.FolderPath = New System.Windows.Forms.ColumnHeader
        Me.ListName = New System.Windows.Forms.ColumnHeader
        Me.SharePointSite = New System.Windows.Forms.ColumnHeader
        Me.cmdRemoveFolder = New System.Windows.Forms.Button
        Me.cmdSave = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.FrameNewFolder.SuspendLayout()
        Me.frameNew.SuspendLayout()
        Me.frameFolders.SuspendLayout()
        Me.SuspendLayout()
        '
        'FrameNewFolder
        '
        Me.FrameNewFolder.Controls.Add(Me.cmdPickFolder)
        Me.FrameNewFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FrameNewFolder.Location = New System.Drawing.Point(8, 8)
        Me.FrameNewFolder.Name = "FrameNewFolder"
        Me.FrameNewFolder.Size = New System.Drawing.Size(563, 59)
        Me.FrameNewFolder.TabIndex = 0
        Me.FrameNewFolder.TabStop = False
        Me.FrameNewFolder.Text = "Specify an Outlook folder for automatic publishing to a SharePoint List"
        '
        'cmdPickFolder
        '
        Me.cmdPickFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdPickFolder.Location = New System.Drawing.Point(6, 19)
        Me.cmdPickFolder.Name = "cmdPickFolder"
        Me.cmdPickFolder.Size = New System.Drawing.Size(146, 28)
        Me.cmdPickFolder.TabIndex = 0
        Me.cmdPickFolder.Text = "Select Outlook Folder ..."
        Me.cmdPickFolder.UseVisualStyleBackColor = True
        '
        'frameNew
        '
        Me.frameNew.Controls.Add(Me.tbSiteList)
        Me.frameNew.Controls.Add(Me.Label5)
        Me.frameNew.Controls.Add(Me.lblFieldsCount)
        Me.frameNew.Controls.Add(Me.cmdAddFolder)
        Me.frameNew.Controls.Add(Me.lblConfirm)
        Me.frameNew.Controls.Add(Me.cmdFields)
        Me.frameNew.Controls.Add(Me.Label2)
        Me.frameNew.Controls.Add(Me.txtSelectedFolder)
        Me.frameNew.Controls.Add(Me.Label1)
        Me.frameNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frameNew.Location = New System.Drawing.Point(8, 73)
        Me.frameNew.Name = "frameNew"
        Me.frameNew.Size = New System.Drawing.Size(561, 151)
        Me.frameNew.TabIndex = 1
        Me.frameNew.TabStop = False
        Me.frameNew.Text = "Mapping Fields"
        '
        'tbSiteList
        '
        Me.tbSiteList.BackColor = System.Drawing.SystemColors.Info
        Me.tbSiteList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbSiteList.Location = New System.Drawing.Point(166, 78)
        Me.tbSiteList.Name = "tbSiteList"
        Me.tbSiteList.Size = New System.Drawing.Size(389, 21)
        Me.tbSiteList.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(42, 81)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(126, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Selected SharePoint List:"
        '
        'lblFieldsCount
        '
        Me.lblFieldsCount.AutoSize = True
        Me.lblFieldsCount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFieldsCount.ForeColor = System.Drawing.Color.Green
        Me.lblFieldsCount.Location = New System.Drawing.Point(307, 54)
        Me.lblFieldsCount.Name = "lblFieldsCount"
        Me.lblFieldsCount.Size = New System.Drawing.Size(103, 13)
        Me.lblFieldsCount.TabIndex = 6
        Me.lblFieldsCount.Text = "24 fields mapped"
        '
        'cmdAddFolder
        '
        Me.cmdAddFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAddFolder.Location = New System.Drawing.Point(406, 107)
        Me.cmdAddFolder.Name = "cmdAddFolder"
        Me.cmdAddFolder.Size = New System.Drawing.Size(149, 28)
        Me.cmdAddFolder.TabIndex = 5
        Me.cmdAddFolder.Text = "Confirm && Add Folder >>"
        Me.cmdAddFolder.UseVisualStyleBackColor = True
        '
        'lblConfirm
        '
        Me.lblConfirm.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConfirm.Location = New System.Drawing.Point(9, 114)
        Me.lblConfirm.Name = "lblConfirm"
        Me.lblConfirm.Size = New System.Drawing.Size(391, 21)
        Me.lblConfirm.TabIndex = 4
        Me.lblConfirm.Text = "Click 'Confirm' to add this folder/mailbox"
        Me.lblConfirm.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdFields
        '
        Me.cmdFields.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFields.Location = New System.Drawing.Point(166, 45)
        Me.cmdFields.Name = "cmdFields"
        Me.cmdFields.Size = New System.Drawing.Size(135, 28)
        Me.cmdFields.TabIndex = 3
        Me.cmdFields.Text = "Fields Mapping"
        Me.cmdFields.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Choose && Configure SharePoint"
        '
        'txtSelectedFolder
        '
        Me.txtSelectedFolder.BackColor = System.Drawing.SystemColors.Info
        Me.txtSelectedFolder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSelectedFolder.Location = New System.Drawing.Point(166, 23)
        Me.txtSelectedFolder.Name = "txtSelectedFolder"
        Me.txtSelectedFolder.Size = New System.Drawing.Size(389, 21)
        Me.txtSelectedFolder.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(42, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(118, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Selected folder/mailbox"
        '
        'frameFolders
        '
        Me.frameFolders.Controls.Add(Me.lvFolders)
        Me.frameFolders.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frameFolders.Location = New System.Drawing.Point(8, 230)
        Me.frameFolders.Name = "frameFolders"
        Me.frameFolders.Size = New System.Drawing.Size(563, 266)
        Me.frameFolders.TabIndex = 2
        Me.frameFolders.TabStop = False
        Me.frameFolders.Text = "Monitored Folders"
        '
        'lvFolders
        '
        Me.lvFolders.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvFolders.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.FolderPath, Me.ListName, Me.SharePointSite})
        Me.lvFolders.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvFolders.FullRowSelect = True
        Me.lvFolders.Location = New System.Drawing.Point(6, 19)
        Me.lvFolders.MultiSelect = False
        Me.lvFolders.Name = "lvFolders"
        Me.lvFolders.Size = New System.Drawing.Size(549, 241)
        Me.lvFolders.TabIndex = 0
        Me.lvFolders.UseCompatibleStateImageBehavior = False
        Me.lvFolders.View = System.Windows.Forms.View.Details
        '
        'FolderPath
        '
        Me.FolderPath.Text = "Folder Path"
        Me.FolderPath.Width = 167
        '
        'ListName
        '
        Me.ListName.Text = "List Name"
        Me.ListName.Width = 160
        '
        'SharePointSite
        '
        Me.SharePointSite.Text = "SharePoint Site"
        Me.SharePointSite.Width = 224
        '
        'cmdRemoveFolder
        '
        Me.cmdRemoveFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveFolder.Location = New System.Drawing.Point(577, 239)
        Me.cmdRemoveFolder.Name = "cmdRemoveFolder"
        Me.cmdRemoveFolder.Size = New System.Drawing.Size(117, 28)
        Me.cmdRemoveFolder.TabIndex = 1
        Me.cmdRemoveFolder.Text = "Remove"
        Me.cmdRemoveFolder.UseVisualStyleBackColor = True
        '
        'cmdSave
        '
        Me.cmdSave.Location = New System.Drawing.Point(577, 13)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(117, 28)
        Me.cmdSave.TabIndex = 3
        Me.cmdSave.Text = "Save Changes"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(577, 47)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(117, 28)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fAutomation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(703, 504)
        Me.Controls.Add(Me.cmdRemoveFolder)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.frameFolders)
        Me.Controls.Add(Me.frameNew)
        Me.Controls.Add(Me.FrameNewFolder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fAutomation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Automate Publishing"
        Me.TopMost = True
        Me.FrameNewFolder.ResumeLayout(False)
        Me.frameNew.ResumeLayout(False)
        Me.frameNew.PerformLayout()
        Me.frameFolders.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FrameNewFolder As System.Windows.Forms.GroupBox
    Friend WithEvents cmdPickFolder As System.Windows.Forms.Button
    Friend WithEvents frameNew As System.Windows.Forms.GroupBox
    Friend WithEvents cmdAddFolder As System.Windows.Forms.Button
    Friend WithEvents lblConfirm As System.Windows.Forms.Label
    Friend WithEvents cmdFields As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSelectedFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblFieldsCount As System.Windows.Forms.Label
    Friend WithEvents frameFolders As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRemoveFolder As System.Windows.Forms.Button
    Friend WithEvents lvFolders As System.Windows.Forms.ListView
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbSiteList As System.Windows.Forms.TextBox
    Friend WithEvents FolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents ListName As System.Windows.Forms.ColumnHeader
    Friend WithEvents SharePointSite As System.Windows.Forms.ColumnHeader
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fChooseLists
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
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.lvLists = New System.Windows.Forms.ListView()
        Me.colList = New System.Windows.Forms.ColumnHeader()
        Me.colSite = New System.Windows.Forms.ColumnHeader()
        Me.optExisting = New System.Windows.Forms.RadioButton()
        Me.optNew = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFolder = New System.Windows.Forms.TextBox()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(568, 106)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(110, 28)
        Me.cmdOK.TabIndex = 13
        Me.cmdOK.Text = "Launch Mapping..."
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(568, 143)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(110, 28)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "E&xit"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'lvLists
        '
        Me.lvLists.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colList, Me.colSite})
        Me.lvLists.FullRowSelect = True
        Me.lvLists.HideSelection = False
        Me.lvLists.Location = New System.Drawing.Point(31, 108)
        Me.lvLists.MultiSelect = False
        Me.lvLists.Name = "lvLists"
        Me.lvLists.Size = New System.Drawing.Size(531, 207)
        Me.lvLists.TabIndex = 11
        Me.lvLists.UseCompatibleStateImageBehavior = False
        Me.lvLists.View = System.Windows.Forms.View.Details
        '
        'colList
        '
        Me.colList.Text = "List Name"
        Me.colList.Width = 172
        '
        'colSite
        '
        Me.colSite.Text = "SharePoint Site"
        Me.colSite.Width = 342
        '
        'optExisting
        '
        Me.optExisting.AutoSize = True
        Me.optExisting.Checked = True
        Me.optExisting.Location = New System.Drawing.Point(13, 85)
        Me.optExisting.Name = "optExisting"
        Me.optExisting.Size = New System.Drawing.Size(331, 17)
        Me.optExisting.TabIndex = 10
        Me.optExisting.TabStop = True
        Me.optExisting.Text = "Existing SharePoint Lists that are already mapped for this folder"
        Me.optExisting.UseVisualStyleBackColor = True
        '
        'optNew
        '
        Me.optNew.AutoSize = True
        Me.optNew.Location = New System.Drawing.Point(13, 62)
        Me.optNew.Name = "optNew"
        Me.optNew.Size = New System.Drawing.Size(196, 17)
        Me.optNew.TabIndex = 9
        Me.optNew.Text = "Add New SharePoint List && Mapping"
        Me.optNew.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(95, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "For Outlook Folder"
        '
        'txtFolder
        '
        Me.txtFolder.BackColor = System.Drawing.Color.SeaShell
        Me.txtFolder.Location = New System.Drawing.Point(13, 28)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.ReadOnly = True
        Me.txtFolder.Size = New System.Drawing.Size(300, 20)
        Me.txtFolder.TabIndex = 15
        Me.txtFolder.TabStop = False
        '
        'lblWarning
        '
        Me.lblWarning.ForeColor = System.Drawing.Color.Red
        Me.lblWarning.Location = New System.Drawing.Point(28, 318)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(534, 19)
        Me.lblWarning.TabIndex = 16
        '
        'fChooseLists
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(687, 340)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.txtFolder)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lvLists)
        Me.Controls.Add(Me.optExisting)
        Me.Controls.Add(Me.optNew)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "fChooseLists"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configure SharePoint Lists for this Folder"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lvLists As System.Windows.Forms.ListView
    Friend WithEvents colList As System.Windows.Forms.ColumnHeader
    Friend WithEvents colSite As System.Windows.Forms.ColumnHeader
    Friend WithEvents optExisting As System.Windows.Forms.RadioButton
    Friend WithEvents optNew As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents lblWarning As System.Windows.Forms.Label
End Class

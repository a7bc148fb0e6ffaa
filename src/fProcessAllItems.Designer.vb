<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fProcessAllItems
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
        Me.lblNew = New System.Windows.Forms.Label()
        Me.optNewPublish = New System.Windows.Forms.RadioButton()
        Me.optNewNothing = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblModified = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.optModifiedUpdate = New System.Windows.Forms.RadioButton()
        Me.optModifiedNothing = New System.Windows.Forms.RadioButton()
        Me.lstNew = New System.Windows.Forms.ListBox()
        Me.lblNew2 = New System.Windows.Forms.Label()
        Me.lstModified = New System.Windows.Forms.ListBox()
        Me.lblModified2 = New System.Windows.Forms.Label()
        Me.cmdProceed = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblNew
        '
        Me.lblNew.AutoSize = True
        Me.lblNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNew.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblNew.Location = New System.Drawing.Point(11, 7)
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(303, 13)
        Me.lblNew.TabIndex = 0
        Me.lblNew.Text = "You have added new Outlook folders for automatic publishing: "
        '
        'optNewPublish
        '
        Me.optNewPublish.AutoSize = True
        Me.optNewPublish.Checked = True
        Me.optNewPublish.Location = New System.Drawing.Point(13, 3)
        Me.optNewPublish.Name = "optNewPublish"
        Me.optNewPublish.Size = New System.Drawing.Size(244, 17)
        Me.optNewPublish.TabIndex = 1
        Me.optNewPublish.TabStop = True
        Me.optNewPublish.Text = "Publish all existing Outlook items to SharePoint"
        Me.optNewPublish.UseVisualStyleBackColor = True
        '
        'optNewNothing
        '
        Me.optNewNothing.AutoSize = True
        Me.optNewNothing.Location = New System.Drawing.Point(13, 26)
        Me.optNewNothing.Name = "optNewNothing"
        Me.optNewNothing.Size = New System.Drawing.Size(79, 17)
        Me.optNewNothing.TabIndex = 2
        Me.optNewNothing.Text = "Do Nothing"
        Me.optNewNothing.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optNewPublish)
        Me.Panel1.Controls.Add(Me.optNewNothing)
        Me.Panel1.Location = New System.Drawing.Point(18, 113)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(491, 59)
        Me.Panel1.TabIndex = 3
        '
        'lblModified
        '
        Me.lblModified.AutoSize = True
        Me.lblModified.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblModified.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblModified.Location = New System.Drawing.Point(15, 194)
        Me.lblModified.Name = "lblModified"
        Me.lblModified.Size = New System.Drawing.Size(298, 13)
        Me.lblModified.TabIndex = 4
        Me.lblModified.Text = "You have modified existing mappings for automatic publishing:"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.optModifiedUpdate)
        Me.Panel2.Controls.Add(Me.optModifiedNothing)
        Me.Panel2.Location = New System.Drawing.Point(18, 302)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(496, 59)
        Me.Panel2.TabIndex = 5
        '
        'optModifiedUpdate
        '
        Me.optModifiedUpdate.AutoSize = True
        Me.optModifiedUpdate.Checked = True
        Me.optModifiedUpdate.Location = New System.Drawing.Point(13, 3)
        Me.optModifiedUpdate.Name = "optModifiedUpdate"
        Me.optModifiedUpdate.Size = New System.Drawing.Size(302, 17)
        Me.optModifiedUpdate.TabIndex = 1
        Me.optModifiedUpdate.TabStop = True
        Me.optModifiedUpdate.Text = "Update and publish all existing Outlook items to SharePoint"
        Me.optModifiedUpdate.UseVisualStyleBackColor = True
        '
        'optModifiedNothing
        '
        Me.optModifiedNothing.AutoSize = True
        Me.optModifiedNothing.Location = New System.Drawing.Point(13, 26)
        Me.optModifiedNothing.Name = "optModifiedNothing"
        Me.optModifiedNothing.Size = New System.Drawing.Size(79, 17)
        Me.optModifiedNothing.TabIndex = 2
        Me.optModifiedNothing.Text = "Do Nothing"
        Me.optModifiedNothing.UseVisualStyleBackColor = True
        '
        'lstNew
        '
        Me.lstNew.FormattingEnabled = True
        Me.lstNew.Location = New System.Drawing.Point(18, 25)
        Me.lstNew.Name = "lstNew"
        Me.lstNew.Size = New System.Drawing.Size(491, 69)
        Me.lstNew.TabIndex = 6
        '
        'lblNew2
        '
        Me.lblNew2.AutoSize = True
        Me.lblNew2.Location = New System.Drawing.Point(15, 97)
        Me.lblNew2.Name = "lblNew2"
        Me.lblNew2.Size = New System.Drawing.Size(306, 13)
        Me.lblNew2.TabIndex = 7
        Me.lblNew2.Text = "What do you want to do with the existing items in these folders?"
        '
        'lstModified
        '
        Me.lstModified.FormattingEnabled = True
        Me.lstModified.Location = New System.Drawing.Point(18, 210)
        Me.lstModified.Name = "lstModified"
        Me.lstModified.Size = New System.Drawing.Size(491, 69)
        Me.lstModified.TabIndex = 8
        '
        'lblModified2
        '
        Me.lblModified2.AutoSize = True
        Me.lblModified2.Location = New System.Drawing.Point(15, 286)
        Me.lblModified2.Name = "lblModified2"
        Me.lblModified2.Size = New System.Drawing.Size(306, 13)
        Me.lblModified2.TabIndex = 9
        Me.lblModified2.Text = "What do you want to do with the existing items in these folders?"
        '
        'cmdProceed
        '
        Me.cmdProceed.Location = New System.Drawing.Point(527, 25)
        Me.cmdProceed.Name = "cmdProceed"
        Me.cmdProceed.Size = New System.Drawing.Size(116, 28)
        Me.cmdProceed.TabIndex = 10
        Me.cmdProceed.Text = "Proceed"
        Me.cmdProceed.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(527, 59)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(116, 28)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'fProcessAllItems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(655, 370)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdProceed)
        Me.Controls.Add(Me.lblModified2)
        Me.Controls.Add(Me.lstModified)
        Me.Controls.Add(Me.lblNew2)
        Me.Controls.Add(Me.lstNew)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblModified)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblNew)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "fProcessAllItems"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "What do you want to do?"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNew As System.Windows.Forms.Label
    Friend WithEvents optNewPublish As System.Windows.Forms.RadioButton
    Friend WithEvents optNewNothing As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblModified As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optModifiedUpdate As System.Windows.Forms.RadioButton
    Friend WithEvents optModifiedNothing As System.Windows.Forms.RadioButton
    Friend WithEvents lstNew As System.Windows.Forms.ListBox
    Friend WithEvents lblNew2 As System.Windows.Forms.Label
    Friend WithEvents lstModified As System.Windows.Forms.ListBox
    Friend WithEvents lblModified2 As System.Windows.Forms.Label
    Friend WithEvents cmdProceed As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class

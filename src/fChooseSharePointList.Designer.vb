<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fChooseSharePointList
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
        Dim Sweep1 As AMTWebEditNET.cBlendItems = New AMTWebEditNET.cBlendItems
        Dim FocalPoints2 As AMTWebEditNET.cFocalPoints = New AMTWebEditNET.cFocalPoints
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fChooseSharePointList))
        Me.lblEnterChoose = New System.Windows.Forms.Label
        Me.tvSites = New System.Windows.Forms.TreeView
        Me.ilTree = New System.Windows.Forms.ImageList(Me.components)
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdConfirm = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdRetrieveLists = New System.Windows.Forms.Button
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.txtSiteURL = New System.Windows.Forms.ComboBox
        Me.lblWarning = New System.Windows.Forms.Label
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.lblWait = New System.Windows.Forms.Label
        Me.pb = New AMTWebEditNET.ProgBarPlus
        Me.tlpParent = New System.Windows.Forms.TableLayoutPanel
        Me.tmrRetrieve = New System.Windows.Forms.Timer(Me.components)
        Me.PanelTop.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.tlpParent.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblEnterChoose
        '
        Me.lblEnterChoose.AutoSize = True
        Me.lblEnterChoose.Location = New System.Drawing.Point(6, 6)
        Me.lblEnterChoose.Name = "lblEnterChoose"
        Me.lblEnterChoose.Size = New System.Drawing.Size(182, 13)
        Me.lblEnterChoose.TabIndex = 0
        Me.lblEnterChoose.Text = "Enter or Choose SharePoint site URL"
        '
        'tvSites
        '
        Me.tvSites.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tvSites.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSites.FullRowSelect = True
        Me.tvSites.HideSelection = False
        Me.tvSites.ImageKey = "site"
        Me.tvSites.ImageList = Me.ilTree
        Me.tvSites.Location = New System.Drawing.Point(3, 73)
        Me.tvSites.Name = "tvSites"
        Me.tvSites.SelectedImageKey = "selected"
        Me.tvSites.ShowLines = False
        Me.tvSites.Size = New System.Drawing.Size(508, 330)
        Me.tvSites.TabIndex = 3
        '
        'ilTree
        '
        Me.ilTree.ImageStream = CType(resources.GetObject("ilTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilTree.TransparentColor = System.Drawing.Color.Transparent
        Me.ilTree.Images.SetKeyName(0, "site")
        Me.ilTree.Images.SetKeyName(1, "list")
        Me.ilTree.Images.SetKeyName(2, "selected")
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(106, 14)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(95, 27)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdConfirm
        '
        Me.cmdConfirm.Location = New System.Drawing.Point(5, 14)
        Me.cmdConfirm.Name = "cmdConfirm"
        Me.cmdConfirm.Size = New System.Drawing.Size(95, 27)
        Me.cmdConfirm.TabIndex = 6
        Me.cmdConfirm.Text = "Confirm"
        Me.cmdConfirm.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(109, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Select a particular list"
        '
        'cmdRetrieveLists
        '
        Me.cmdRetrieveLists.Location = New System.Drawing.Point(406, 22)
        Me.cmdRetrieveLists.Name = "cmdRetrieveLists"
        Me.cmdRetrieveLists.Size = New System.Drawing.Size(95, 27)
        Me.cmdRetrieveLists.TabIndex = 8
        Me.cmdRetrieveLists.Text = "Retrieve"
        Me.cmdRetrieveLists.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.txtSiteURL)
        Me.PanelTop.Controls.Add(Me.lblWarning)
        Me.PanelTop.Controls.Add(Me.lblEnterChoose)
        Me.PanelTop.Controls.Add(Me.Label3)
        Me.PanelTop.Controls.Add(Me.cmdRetrieveLists)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(3, 3)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(508, 64)
        Me.PanelTop.TabIndex = 9
        '
        'txtSiteURL
        '
        Me.txtSiteURL.FormattingEnabled = True
        Me.txtSiteURL.Location = New System.Drawing.Point(6, 26)
        Me.txtSiteURL.Name = "txtSiteURL"
        Me.txtSiteURL.Size = New System.Drawing.Size(394, 21)
        Me.txtSiteURL.Sorted = True
        Me.txtSiteURL.TabIndex = 10
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.ForeColor = System.Drawing.Color.Coral
        Me.lblWarning.Location = New System.Drawing.Point(185, 50)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(130, 13)
        Me.lblWarning.TabIndex = 9
        Me.lblWarning.Text = "Enter SharePoint site URL"
        Me.lblWarning.Visible = False
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.lblWait)
        Me.PanelBottom.Controls.Add(Me.pb)
        Me.PanelBottom.Controls.Add(Me.cmdCancel)
        Me.PanelBottom.Controls.Add(Me.cmdConfirm)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(3, 409)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(508, 54)
        Me.PanelBottom.TabIndex = 10
        '
        'lblWait
        '
        Me.lblWait.AutoSize = True
        Me.lblWait.Location = New System.Drawing.Point(215, 14)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(143, 13)
        Me.lblWait.TabIndex = 11
        Me.lblWait.Text = "Please wait... retrieving lists"
        Me.lblWait.Visible = False
        '
        'pb
        '
        Sweep1.iColor = New System.Drawing.Color() {System.Drawing.Color.Navy, System.Drawing.Color.Blue}
        Sweep1.iPoint = New Single() {0.0!, 1.0!}
        Me.pb.BarColorBlend = Sweep1
        Me.pb.BarColorSolid = System.Drawing.Color.Blue
        Me.pb.BarColorSolidB = System.Drawing.Color.White
        Me.pb.BarLength = AMTWebEditNET.ProgBarPlus.eBarLength.None
        Me.pb.BarLengthValue = CType(25, Short)
        Me.pb.BarPadding = New System.Windows.Forms.Padding(0)
        Me.pb.BarStyleFill = AMTWebEditNET.ProgBarPlus.eBarStyle.PathGradient
        Me.pb.BarStyleHatch = System.Drawing.Drawing2D.HatchStyle.SmallCheckerBoard
        Me.pb.BarStyleLinear = System.Drawing.Drawing2D.LinearGradientMode.Horizontal
        Me.pb.BarStyleTexture = Nothing
        Me.pb.BarStyleWrapMode = System.Drawing.Drawing2D.WrapMode.Clamp
        Me.pb.BarType = AMTWebEditNET.ProgBarPlus.eBarType.Cylon
        Me.pb.BorderWidth = CType(1, Short)
        Me.pb.Corners.All = CType(0, Short)
        Me.pb.Corners.LowerLeft = CType(0, Short)
        Me.pb.Corners.LowerRight = CType(0, Short)
        Me.pb.Corners.UpperLeft = CType(0, Short)
        Me.pb.Corners.UpperRight = CType(0, Short)
        Me.pb.CornersApply = AMTWebEditNET.ProgBarPlus.eCornersApply.Bar
        Me.pb.CylonInterval = CType(2, Short)
        Me.pb.CylonMove = 3.0!
        Me.pb.CylonRun = True
        Me.pb.FillDirection = AMTWebEditNET.ProgBarPlus.eFillDirection.LeftToRight
        FocalPoints2.CenterPoint = CType(resources.GetObject("CFocalPoints1.CenterPoint"), System.Drawing.PointF)
        FocalPoints2.FocusScales = CType(resources.GetObject("CFocalPoints1.FocusScales"), System.Drawing.PointF)
        Me.pb.FocalPoints = FocalPoints2
        Me.pb.Location = New System.Drawing.Point(218, 31)
        Me.pb.Name = "pb"
        Me.pb.Orientation = AMTWebEditNET.ProgBarPlus.eOrientation.Horizontal
        Me.pb.Shape = AMTWebEditNET.ProgBarPlus.eShape.Square
        Me.pb.ShapeTextFont = New System.Drawing.Font("Arial Black", 30.0!)
        Me.pb.ShapeTextRotate = AMTWebEditNET.ProgBarPlus.eRotateText.None
        Me.pb.Size = New System.Drawing.Size(281, 10)
        Me.pb.TabIndex = 10
        Me.pb.TextAlignment = System.Drawing.StringAlignment.Center
        Me.pb.TextAlignmentVert = System.Drawing.StringAlignment.Center
        Me.pb.TextPlacement = AMTWebEditNET.ProgBarPlus.eTextPlacement.Inside
        Me.pb.TextRotate = AMTWebEditNET.ProgBarPlus.eRotateText.None
        Me.pb.TextShow = AMTWebEditNET.ProgBarPlus.eTextShow.PercentOneDec
        Me.pb.Value = 50
        Me.pb.Visible = False
        '
        'tlpParent
        '
        Me.tlpParent.ColumnCount = 1
        Me.tlpParent.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpParent.Controls.Add(Me.tvSites, 0, 1)
        Me.tlpParent.Controls.Add(Me.PanelBottom, 0, 2)
        Me.tlpParent.Controls.Add(Me.PanelTop, 0, 0)
        Me.tlpParent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpParent.Location = New System.Drawing.Point(0, 0)
        Me.tlpParent.Name = "tlpParent"
        Me.tlpParent.RowCount = 3
        Me.tlpParent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.tlpParent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpParent.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.tlpParent.Size = New System.Drawing.Size(514, 466)
        Me.tlpParent.TabIndex = 11
        '
        'tmrRetrieve
        '
        Me.tmrRetrieve.Interval = 1000
        '
        'fChooseSharePointList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(514, 466)
        Me.Controls.Add(Me.tlpParent)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "fChooseSharePointList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Choose a SharePoint List"
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelBottom.PerformLayout()
        Me.tlpParent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblEnterChoose As System.Windows.Forms.Label
    Friend WithEvents tvSites As System.Windows.Forms.TreeView
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdConfirm As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdRetrieveLists As System.Windows.Forms.Button
    Friend WithEvents ilTree As System.Windows.Forms.ImageList
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents tlpParent As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tmrRetrieve As System.Windows.Forms.Timer
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents lblWait As System.Windows.Forms.Label
    Public WithEvents pb As AMTWebEditNET.ProgBarPlus
    Friend WithEvents txtSiteURL As System.Windows.Forms.ComboBox
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InteropCopyThings
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InteropCopyThings))
        Me.lvCompare = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lvSourceClone = New System.Windows.Forms.ListView()
        Me.ColumnHeader25 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader26 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader27 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader28 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader29 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader30 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader31 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader32 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lvCompareClone = New System.Windows.Forms.ListView()
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader21 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader22 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader23 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader24 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SplitLV = New System.Windows.Forms.SplitContainer()
        Me.lvSource = New System.Windows.Forms.ListView()
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LabelInfo = New System.Windows.Forms.Label()
        Me.cmTools = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.btnInsertSelectedAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllSubtitlesWithDifferencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnTools = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ToolStripMain = New System.Windows.Forms.ToolStrip()
        Me.btnOpen = New System.Windows.Forms.ToolStripSplitButton()
        Me.btnImportCurrentFileTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCompare = New System.Windows.Forms.ToolStripButton()
        Me.btnLastDifference = New System.Windows.Forms.ToolStripButton()
        Me.btnNextDifference = New System.Windows.Forms.ToolStripButton()
        Me.btnShowDifferences = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.LabelTotalSubtitles = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnSplitCollapse = New System.Windows.Forms.ToolStripButton()
        Me.btnFullRowSelect = New System.Windows.Forms.ToolStripButton()
        Me.btnShowAllColumns = New System.Windows.Forms.ToolStripButton()
        Me.btnSync = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.txtFind = New System.Windows.Forms.ToolStripTextBox()
        Me.btnFind = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel2.SuspendLayout()
        CType(Me.SplitLV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitLV.Panel1.SuspendLayout()
        Me.SplitLV.Panel2.SuspendLayout()
        Me.SplitLV.SuspendLayout()
        Me.cmTools.SuspendLayout()
        Me.ToolStripMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvCompare
        '
        Me.lvCompare.Alignment = System.Windows.Forms.ListViewAlignment.[Default]
        Me.lvCompare.AllowColumnReorder = True
        Me.lvCompare.AllowDrop = True
        Me.lvCompare.BackColor = System.Drawing.SystemColors.Window
        Me.lvCompare.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvCompare.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3, Me.ColumnHeader8, Me.ColumnHeader2, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7})
        Me.lvCompare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvCompare.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvCompare.ForeColor = System.Drawing.Color.Black
        Me.lvCompare.FullRowSelect = True
        Me.lvCompare.GridLines = True
        Me.lvCompare.HideSelection = False
        Me.lvCompare.LabelWrap = False
        Me.lvCompare.Location = New System.Drawing.Point(0, 0)
        Me.lvCompare.Margin = New System.Windows.Forms.Padding(0)
        Me.lvCompare.Name = "lvCompare"
        Me.lvCompare.ShowGroups = False
        Me.lvCompare.Size = New System.Drawing.Size(564, 545)
        Me.lvCompare.TabIndex = 73
        Me.lvCompare.TileSize = New System.Drawing.Size(400, 50)
        Me.lvCompare.UseCompatibleStateImageBehavior = False
        Me.lvCompare.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Tag = "1"
        Me.ColumnHeader1.Text = "Nr"
        Me.ColumnHeader1.Width = 50
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Tag = "3"
        Me.ColumnHeader3.Text = "In"
        Me.ColumnHeader3.Width = 80
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Out"
        Me.ColumnHeader8.Width = 80
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Tag = "2"
        Me.ColumnHeader2.Text = "Subtitle"
        Me.ColumnHeader2.Width = 330
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Align"
        Me.ColumnHeader4.Width = 80
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Italics"
        Me.ColumnHeader5.Width = 80
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Outline"
        Me.ColumnHeader6.Width = 80
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Row"
        Me.ColumnHeader7.Width = 80
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.Panel2.Controls.Add(Me.lvSourceClone)
        Me.Panel2.Controls.Add(Me.lvCompareClone)
        Me.Panel2.Controls.Add(Me.SplitLV)
        Me.Panel2.Controls.Add(Me.LabelInfo)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 25)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Padding = New System.Windows.Forms.Padding(1)
        Me.Panel2.Size = New System.Drawing.Size(566, 582)
        Me.Panel2.TabIndex = 121
        '
        'lvSourceClone
        '
        Me.lvSourceClone.Alignment = System.Windows.Forms.ListViewAlignment.[Default]
        Me.lvSourceClone.AllowColumnReorder = True
        Me.lvSourceClone.AllowDrop = True
        Me.lvSourceClone.BackColor = System.Drawing.SystemColors.Window
        Me.lvSourceClone.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvSourceClone.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader25, Me.ColumnHeader26, Me.ColumnHeader27, Me.ColumnHeader28, Me.ColumnHeader29, Me.ColumnHeader30, Me.ColumnHeader31, Me.ColumnHeader32})
        Me.lvSourceClone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvSourceClone.ForeColor = System.Drawing.Color.Black
        Me.lvSourceClone.FullRowSelect = True
        Me.lvSourceClone.GridLines = True
        Me.lvSourceClone.HideSelection = False
        Me.lvSourceClone.LabelWrap = False
        Me.lvSourceClone.Location = New System.Drawing.Point(206, 418)
        Me.lvSourceClone.Margin = New System.Windows.Forms.Padding(0)
        Me.lvSourceClone.Name = "lvSourceClone"
        Me.lvSourceClone.ShowGroups = False
        Me.lvSourceClone.Size = New System.Drawing.Size(130, 103)
        Me.lvSourceClone.TabIndex = 126
        Me.lvSourceClone.TabStop = False
        Me.lvSourceClone.TileSize = New System.Drawing.Size(400, 50)
        Me.lvSourceClone.UseCompatibleStateImageBehavior = False
        Me.lvSourceClone.View = System.Windows.Forms.View.Details
        Me.lvSourceClone.Visible = False
        '
        'ColumnHeader25
        '
        Me.ColumnHeader25.Tag = "1"
        Me.ColumnHeader25.Text = "Nr"
        Me.ColumnHeader25.Width = 50
        '
        'ColumnHeader26
        '
        Me.ColumnHeader26.Tag = "3"
        Me.ColumnHeader26.Text = "In"
        Me.ColumnHeader26.Width = 80
        '
        'ColumnHeader27
        '
        Me.ColumnHeader27.Text = "Out"
        Me.ColumnHeader27.Width = 80
        '
        'ColumnHeader28
        '
        Me.ColumnHeader28.Tag = "2"
        Me.ColumnHeader28.Text = "Subtitle"
        Me.ColumnHeader28.Width = 330
        '
        'ColumnHeader29
        '
        Me.ColumnHeader29.Text = "Align"
        Me.ColumnHeader29.Width = 80
        '
        'ColumnHeader30
        '
        Me.ColumnHeader30.Text = "Italics"
        Me.ColumnHeader30.Width = 80
        '
        'ColumnHeader31
        '
        Me.ColumnHeader31.Text = "Outline"
        Me.ColumnHeader31.Width = 80
        '
        'ColumnHeader32
        '
        Me.ColumnHeader32.Text = "Row"
        Me.ColumnHeader32.Width = 80
        '
        'lvCompareClone
        '
        Me.lvCompareClone.Alignment = System.Windows.Forms.ListViewAlignment.[Default]
        Me.lvCompareClone.AllowColumnReorder = True
        Me.lvCompareClone.AllowDrop = True
        Me.lvCompareClone.BackColor = System.Drawing.SystemColors.Window
        Me.lvCompareClone.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvCompareClone.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader17, Me.ColumnHeader18, Me.ColumnHeader19, Me.ColumnHeader20, Me.ColumnHeader21, Me.ColumnHeader22, Me.ColumnHeader23, Me.ColumnHeader24})
        Me.lvCompareClone.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvCompareClone.ForeColor = System.Drawing.Color.Black
        Me.lvCompareClone.FullRowSelect = True
        Me.lvCompareClone.GridLines = True
        Me.lvCompareClone.HideSelection = False
        Me.lvCompareClone.LabelWrap = False
        Me.lvCompareClone.Location = New System.Drawing.Point(409, 418)
        Me.lvCompareClone.Margin = New System.Windows.Forms.Padding(0)
        Me.lvCompareClone.Name = "lvCompareClone"
        Me.lvCompareClone.ShowGroups = False
        Me.lvCompareClone.Size = New System.Drawing.Size(130, 103)
        Me.lvCompareClone.TabIndex = 125
        Me.lvCompareClone.TabStop = False
        Me.lvCompareClone.TileSize = New System.Drawing.Size(400, 50)
        Me.lvCompareClone.UseCompatibleStateImageBehavior = False
        Me.lvCompareClone.View = System.Windows.Forms.View.Details
        Me.lvCompareClone.Visible = False
        '
        'ColumnHeader17
        '
        Me.ColumnHeader17.Tag = "1"
        Me.ColumnHeader17.Text = "Nr"
        Me.ColumnHeader17.Width = 50
        '
        'ColumnHeader18
        '
        Me.ColumnHeader18.Tag = "3"
        Me.ColumnHeader18.Text = "In"
        Me.ColumnHeader18.Width = 80
        '
        'ColumnHeader19
        '
        Me.ColumnHeader19.Text = "Out"
        Me.ColumnHeader19.Width = 80
        '
        'ColumnHeader20
        '
        Me.ColumnHeader20.Tag = "2"
        Me.ColumnHeader20.Text = "Subtitle"
        Me.ColumnHeader20.Width = 330
        '
        'ColumnHeader21
        '
        Me.ColumnHeader21.Text = "Align"
        Me.ColumnHeader21.Width = 80
        '
        'ColumnHeader22
        '
        Me.ColumnHeader22.Text = "Italics"
        Me.ColumnHeader22.Width = 80
        '
        'ColumnHeader23
        '
        Me.ColumnHeader23.Text = "Outline"
        Me.ColumnHeader23.Width = 80
        '
        'ColumnHeader24
        '
        Me.ColumnHeader24.Text = "Row"
        Me.ColumnHeader24.Width = 80
        '
        'SplitLV
        '
        Me.SplitLV.BackColor = System.Drawing.Color.White
        Me.SplitLV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitLV.Location = New System.Drawing.Point(1, 1)
        Me.SplitLV.Name = "SplitLV"
        '
        'SplitLV.Panel1
        '
        Me.SplitLV.Panel1.Controls.Add(Me.lvSource)
        Me.SplitLV.Panel1Collapsed = True
        '
        'SplitLV.Panel2
        '
        Me.SplitLV.Panel2.Controls.Add(Me.lvCompare)
        Me.SplitLV.Size = New System.Drawing.Size(564, 545)
        Me.SplitLV.SplitterDistance = 330
        Me.SplitLV.SplitterWidth = 1
        Me.SplitLV.TabIndex = 124
        '
        'lvSource
        '
        Me.lvSource.Alignment = System.Windows.Forms.ListViewAlignment.[Default]
        Me.lvSource.AllowDrop = True
        Me.lvSource.BackColor = System.Drawing.SystemColors.Window
        Me.lvSource.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lvSource.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader13, Me.ColumnHeader14, Me.ColumnHeader15, Me.ColumnHeader16})
        Me.lvSource.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvSource.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvSource.ForeColor = System.Drawing.Color.Black
        Me.lvSource.FullRowSelect = True
        Me.lvSource.GridLines = True
        Me.lvSource.HideSelection = False
        Me.lvSource.LabelWrap = False
        Me.lvSource.Location = New System.Drawing.Point(0, 0)
        Me.lvSource.Margin = New System.Windows.Forms.Padding(0)
        Me.lvSource.Name = "lvSource"
        Me.lvSource.ShowGroups = False
        Me.lvSource.Size = New System.Drawing.Size(330, 100)
        Me.lvSource.TabIndex = 74
        Me.lvSource.TabStop = False
        Me.lvSource.TileSize = New System.Drawing.Size(400, 50)
        Me.lvSource.UseCompatibleStateImageBehavior = False
        Me.lvSource.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Tag = "1"
        Me.ColumnHeader9.Text = "Nr"
        Me.ColumnHeader9.Width = 50
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Tag = "3"
        Me.ColumnHeader10.Text = "In"
        Me.ColumnHeader10.Width = 80
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "Out"
        Me.ColumnHeader11.Width = 80
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Tag = "2"
        Me.ColumnHeader12.Text = "Subtitle"
        Me.ColumnHeader12.Width = 330
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Text = "Align"
        Me.ColumnHeader13.Width = 80
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.Text = "Italics"
        Me.ColumnHeader14.Width = 80
        '
        'ColumnHeader15
        '
        Me.ColumnHeader15.Text = "Outline"
        Me.ColumnHeader15.Width = 80
        '
        'ColumnHeader16
        '
        Me.ColumnHeader16.Text = "Row"
        Me.ColumnHeader16.Width = 80
        '
        'LabelInfo
        '
        Me.LabelInfo.BackColor = System.Drawing.Color.White
        Me.LabelInfo.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LabelInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelInfo.ForeColor = System.Drawing.Color.Black
        Me.LabelInfo.Location = New System.Drawing.Point(1, 546)
        Me.LabelInfo.Name = "LabelInfo"
        Me.LabelInfo.Padding = New System.Windows.Forms.Padding(2)
        Me.LabelInfo.Size = New System.Drawing.Size(564, 35)
        Me.LabelInfo.TabIndex = 75
        Me.LabelInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmTools
        '
        Me.cmTools.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnInsertSelectedAll, Me.ToolStripSeparator2, Me.SelectAllSubtitlesWithDifferencesToolStripMenuItem})
        Me.cmTools.Name = "cmTools"
        Me.cmTools.OwnerItem = Me.btnTools
        Me.cmTools.Size = New System.Drawing.Size(313, 54)
        '
        'btnInsertSelectedAll
        '
        Me.btnInsertSelectedAll.Name = "btnInsertSelectedAll"
        Me.btnInsertSelectedAll.Size = New System.Drawing.Size(312, 22)
        Me.btnInsertSelectedAll.Text = "Insert Selected Subtitles in Main File"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(309, 6)
        '
        'SelectAllSubtitlesWithDifferencesToolStripMenuItem
        '
        Me.SelectAllSubtitlesWithDifferencesToolStripMenuItem.Name = "SelectAllSubtitlesWithDifferencesToolStripMenuItem"
        Me.SelectAllSubtitlesWithDifferencesToolStripMenuItem.Size = New System.Drawing.Size(312, 22)
        Me.SelectAllSubtitlesWithDifferencesToolStripMenuItem.Text = "Copy Subtitles With Differences To Clipboard"
        '
        'btnTools
        '
        Me.btnTools.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTools.DropDown = Me.cmTools
        Me.btnTools.Image = CType(resources.GetObject("btnTools.Image"), System.Drawing.Image)
        Me.btnTools.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnTools.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTools.Name = "btnTools"
        Me.btnTools.Size = New System.Drawing.Size(29, 22)
        '
        'ToolStripMain
        '
        Me.ToolStripMain.AutoSize = False
        Me.ToolStripMain.BackColor = System.Drawing.Color.Transparent
        Me.ToolStripMain.BackgroundImage = CType(resources.GetObject("ToolStripMain.BackgroundImage"), System.Drawing.Image)
        Me.ToolStripMain.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStripMain.CanOverflow = False
        Me.ToolStripMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnOpen, Me.btnCompare, Me.btnLastDifference, Me.btnNextDifference, Me.btnShowDifferences, Me.ToolStripSeparator1, Me.LabelTotalSubtitles, Me.btnTools, Me.ToolStripSeparator4, Me.btnSplitCollapse, Me.btnFullRowSelect, Me.btnShowAllColumns, Me.btnSync, Me.ToolStripSeparator3, Me.txtFind, Me.btnFind})
        Me.ToolStripMain.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripMain.Name = "ToolStripMain"
        Me.ToolStripMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStripMain.Size = New System.Drawing.Size(566, 25)
        Me.ToolStripMain.TabIndex = 113
        Me.ToolStripMain.Text = "ToolStrip1"
        '
        'btnOpen
        '
        Me.btnOpen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpen.DropDownButtonWidth = 15
        Me.btnOpen.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnImportCurrentFileTool})
        Me.btnOpen.Image = CType(resources.GetObject("btnOpen.Image"), System.Drawing.Image)
        Me.btnOpen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnOpen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(36, 22)
        Me.btnOpen.ToolTipText = "Open a Spot file"
        '
        'btnImportCurrentFileTool
        '
        Me.btnImportCurrentFileTool.Name = "btnImportCurrentFileTool"
        Me.btnImportCurrentFileTool.Size = New System.Drawing.Size(174, 22)
        Me.btnImportCurrentFileTool.Text = "Import Current File"
        '
        'btnCompare
        '
        Me.btnCompare.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCompare.Image = CType(resources.GetObject("btnCompare.Image"), System.Drawing.Image)
        Me.btnCompare.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnCompare.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCompare.Name = "btnCompare"
        Me.btnCompare.Size = New System.Drawing.Size(23, 22)
        Me.btnCompare.Text = "ToolStripButton1"
        Me.btnCompare.ToolTipText = "Compare this file with the main file"
        '
        'btnLastDifference
        '
        Me.btnLastDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLastDifference.Image = CType(resources.GetObject("btnLastDifference.Image"), System.Drawing.Image)
        Me.btnLastDifference.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnLastDifference.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLastDifference.Name = "btnLastDifference"
        Me.btnLastDifference.Size = New System.Drawing.Size(23, 22)
        Me.btnLastDifference.Text = "Go to previous difference"
        '
        'btnNextDifference
        '
        Me.btnNextDifference.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNextDifference.Image = CType(resources.GetObject("btnNextDifference.Image"), System.Drawing.Image)
        Me.btnNextDifference.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnNextDifference.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNextDifference.Name = "btnNextDifference"
        Me.btnNextDifference.Size = New System.Drawing.Size(23, 22)
        Me.btnNextDifference.Text = "Go to next difference"
        '
        'btnShowDifferences
        '
        Me.btnShowDifferences.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnShowDifferences.Image = CType(resources.GetObject("btnShowDifferences.Image"), System.Drawing.Image)
        Me.btnShowDifferences.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnShowDifferences.Name = "btnShowDifferences"
        Me.btnShowDifferences.Size = New System.Drawing.Size(23, 22)
        Me.btnShowDifferences.Text = "ToolStripButton1"
        Me.btnShowDifferences.ToolTipText = "Only show subtitles with differences"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'LabelTotalSubtitles
        '
        Me.LabelTotalSubtitles.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.LabelTotalSubtitles.ForeColor = System.Drawing.Color.Gray
        Me.LabelTotalSubtitles.Name = "LabelTotalSubtitles"
        Me.LabelTotalSubtitles.Size = New System.Drawing.Size(106, 22)
        Me.LabelTotalSubtitles.Text = "0 subtitles selected"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'btnSplitCollapse
        '
        Me.btnSplitCollapse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSplitCollapse.Enabled = False
        Me.btnSplitCollapse.Image = CType(resources.GetObject("btnSplitCollapse.Image"), System.Drawing.Image)
        Me.btnSplitCollapse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSplitCollapse.Name = "btnSplitCollapse"
        Me.btnSplitCollapse.Size = New System.Drawing.Size(23, 22)
        Me.btnSplitCollapse.Text = "ToolStripButton1"
        Me.btnSplitCollapse.ToolTipText = "Split vertical"
        '
        'btnFullRowSelect
        '
        Me.btnFullRowSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFullRowSelect.Image = CType(resources.GetObject("btnFullRowSelect.Image"), System.Drawing.Image)
        Me.btnFullRowSelect.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnFullRowSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFullRowSelect.Name = "btnFullRowSelect"
        Me.btnFullRowSelect.Size = New System.Drawing.Size(23, 22)
        Me.btnFullRowSelect.Text = "ToolStripButton1"
        Me.btnFullRowSelect.ToolTipText = "Select full row"
        Me.btnFullRowSelect.Visible = False
        '
        'btnShowAllColumns
        '
        Me.btnShowAllColumns.Checked = True
        Me.btnShowAllColumns.CheckState = System.Windows.Forms.CheckState.Checked
        Me.btnShowAllColumns.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnShowAllColumns.Image = CType(resources.GetObject("btnShowAllColumns.Image"), System.Drawing.Image)
        Me.btnShowAllColumns.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnShowAllColumns.Name = "btnShowAllColumns"
        Me.btnShowAllColumns.Size = New System.Drawing.Size(23, 22)
        Me.btnShowAllColumns.Text = "ToolStripButton1"
        Me.btnShowAllColumns.ToolTipText = "Show all columns"
        '
        'btnSync
        '
        Me.btnSync.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSync.Image = CType(resources.GetObject("btnSync.Image"), System.Drawing.Image)
        Me.btnSync.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(23, 22)
        Me.btnSync.Text = "ToolStripButton1"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'txtFind
        '
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(100, 25)
        '
        'btnFind
        '
        Me.btnFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFind.Image = CType(resources.GetObject("btnFind.Image"), System.Drawing.Image)
        Me.btnFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(23, 22)
        Me.btnFind.Text = "ToolStripButton1"
        Me.btnFind.ToolTipText = "Find"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(262, 22)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(312, 22)
        '
        'InteropCopyThings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.ToolStripMain)
        Me.DoubleBuffered = True
        Me.Name = "InteropCopyThings"
        Me.Size = New System.Drawing.Size(566, 607)
        Me.Panel2.ResumeLayout(False)
        Me.SplitLV.Panel1.ResumeLayout(False)
        Me.SplitLV.Panel2.ResumeLayout(False)
        CType(Me.SplitLV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitLV.ResumeLayout(False)
        Me.cmTools.ResumeLayout(False)
        Me.ToolStripMain.ResumeLayout(False)
        Me.ToolStripMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMain As System.Windows.Forms.ToolStrip
    Friend WithEvents lvCompare As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LabelTotalSubtitles As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnTools As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents cmTools As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnInsertSelectedAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents SplitLV As System.Windows.Forms.SplitContainer
    Friend WithEvents lvSource As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader9 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader10 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader11 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader12 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader13 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader14 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader15 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader16 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnFullRowSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNextDifference As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLastDifference As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelInfo As System.Windows.Forms.Label
    Friend WithEvents SelectAllSubtitlesWithDifferencesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnShowDifferences As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSplitCollapse As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnShowAllColumns As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnCompare As System.Windows.Forms.ToolStripButton
    Friend WithEvents lvSourceClone As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader25 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader26 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader27 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader28 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader29 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader30 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader31 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader32 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvCompareClone As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader17 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader18 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader19 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader20 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader21 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader22 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader23 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader24 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnOpen As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents btnImportCurrentFileTool As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSync As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents txtFind As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents btnFind As System.Windows.Forms.ToolStripButton

End Class

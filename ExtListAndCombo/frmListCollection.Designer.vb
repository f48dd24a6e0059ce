<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmListCollection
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmListCollection))
        Me.ctmItemTemplate = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOriginalValues = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOriginalBackColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOriginalColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOriginalFont = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOriginalImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOriginalValue = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOriginalSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOriginalAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultValues = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultBackColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultFont = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultImage = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultValue = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDefaultSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDefaultAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnMoveUp = New System.Windows.Forms.Button()
        Me.btnMoveDown = New System.Windows.Forms.Button()
        Me.btnAddItem = New System.Windows.Forms.Button()
        Me.btnRemoveItem = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblList = New System.Windows.Forms.Label()
        Me.ofdImage = New System.Windows.Forms.OpenFileDialog()
        Me.fdFont = New System.Windows.Forms.FontDialog()
        Me.cdColorAndBackColor = New System.Windows.Forms.ColorDialog()
        Me.elbList = New ExtListAndCombo.ExtListBox()
        Me.ctmItemList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuAddItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMoveUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMoveDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ttListCollection = New System.Windows.Forms.ToolTip(Me.components)
        Me.pgItemTemplate = New System.Windows.Forms.PropertyGrid()
        Me.chkHighlightItem = New System.Windows.Forms.CheckBox()
        Me.mnuSep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuGoToGrid = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctmItemTemplate.SuspendLayout()
        Me.ctmItemList.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctmItemTemplate
        '
        Me.ctmItemTemplate.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.mnuSep1, Me.mnuOriginalValues, Me.mnuDefaultValues})
        Me.ctmItemTemplate.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ctmItemTemplate, "ctmItemTemplate")
        '
        'mnuUndo
        '
        resources.ApplyResources(Me.mnuUndo, "mnuUndo")
        Me.mnuUndo.Name = "mnuUndo"
        '
        'mnuRedo
        '
        resources.ApplyResources(Me.mnuRedo, "mnuRedo")
        Me.mnuRedo.Name = "mnuRedo"
        '
        'mnuSep1
        '
        Me.mnuSep1.Name = "mnuSep1"
        resources.ApplyResources(Me.mnuSep1, "mnuSep1")
        '
        'mnuOriginalValues
        '
        Me.mnuOriginalValues.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOriginalBackColor, Me.mnuOriginalColor, Me.mnuOriginalFont, Me.mnuOriginalImage, Me.mnuOriginalValue, Me.mnuOriginalSep1, Me.mnuOriginalAll})
        resources.ApplyResources(Me.mnuOriginalValues, "mnuOriginalValues")
        Me.mnuOriginalValues.Name = "mnuOriginalValues"
        '
        'mnuOriginalBackColor
        '
        resources.ApplyResources(Me.mnuOriginalBackColor, "mnuOriginalBackColor")
        Me.mnuOriginalBackColor.Name = "mnuOriginalBackColor"
        Me.mnuOriginalBackColor.Tag = "BackColor"
        '
        'mnuOriginalColor
        '
        resources.ApplyResources(Me.mnuOriginalColor, "mnuOriginalColor")
        Me.mnuOriginalColor.Name = "mnuOriginalColor"
        Me.mnuOriginalColor.Tag = "Color"
        '
        'mnuOriginalFont
        '
        resources.ApplyResources(Me.mnuOriginalFont, "mnuOriginalFont")
        Me.mnuOriginalFont.Name = "mnuOriginalFont"
        Me.mnuOriginalFont.Tag = "Font"
        '
        'mnuOriginalImage
        '
        resources.ApplyResources(Me.mnuOriginalImage, "mnuOriginalImage")
        Me.mnuOriginalImage.Name = "mnuOriginalImage"
        Me.mnuOriginalImage.Tag = "Image"
        '
        'mnuOriginalValue
        '
        resources.ApplyResources(Me.mnuOriginalValue, "mnuOriginalValue")
        Me.mnuOriginalValue.Name = "mnuOriginalValue"
        Me.mnuOriginalValue.Tag = "Value"
        '
        'mnuOriginalSep1
        '
        Me.mnuOriginalSep1.Name = "mnuOriginalSep1"
        resources.ApplyResources(Me.mnuOriginalSep1, "mnuOriginalSep1")
        '
        'mnuOriginalAll
        '
        resources.ApplyResources(Me.mnuOriginalAll, "mnuOriginalAll")
        Me.mnuOriginalAll.Name = "mnuOriginalAll"
        Me.mnuOriginalAll.Tag = "ALL"
        '
        'mnuDefaultValues
        '
        Me.mnuDefaultValues.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDefaultBackColor, Me.mnuDefaultColor, Me.mnuDefaultFont, Me.mnuDefaultImage, Me.mnuDefaultValue, Me.mnuDefaultSep1, Me.mnuDefaultAll})
        resources.ApplyResources(Me.mnuDefaultValues, "mnuDefaultValues")
        Me.mnuDefaultValues.Name = "mnuDefaultValues"
        '
        'mnuDefaultBackColor
        '
        resources.ApplyResources(Me.mnuDefaultBackColor, "mnuDefaultBackColor")
        Me.mnuDefaultBackColor.Name = "mnuDefaultBackColor"
        Me.mnuDefaultBackColor.Tag = "BackColor"
        '
        'mnuDefaultColor
        '
        resources.ApplyResources(Me.mnuDefaultColor, "mnuDefaultColor")
        Me.mnuDefaultColor.Name = "mnuDefaultColor"
        Me.mnuDefaultColor.Tag = "Color"
        '
        'mnuDefaultFont
        '
        resources.ApplyResources(Me.mnuDefaultFont, "mnuDefaultFont")
        Me.mnuDefaultFont.Name = "mnuDefaultFont"
        Me.mnuDefaultFont.Tag = "Font"
        '
        'mnuDefaultImage
        '
        resources.ApplyResources(Me.mnuDefaultImage, "mnuDefaultImage")
        Me.mnuDefaultImage.Name = "mnuDefaultImage"
        Me.mnuDefaultImage.Tag = "Image"
        '
        'mnuDefaultValue
        '
        resources.ApplyResources(Me.mnuDefaultValue, "mnuDefaultValue")
        Me.mnuDefaultValue.Name = "mnuDefaultValue"
        Me.mnuDefaultValue.Tag = "Value"
        '
        'mnuDefaultSep1
        '
        Me.mnuDefaultSep1.Name = "mnuDefaultSep1"
        resources.ApplyResources(Me.mnuDefaultSep1, "mnuDefaultSep1")
        '
        'mnuDefaultAll
        '
        resources.ApplyResources(Me.mnuDefaultAll, "mnuDefaultAll")
        Me.mnuDefaultAll.Name = "mnuDefaultAll"
        Me.mnuDefaultAll.Tag = "ALL"
        '
        'btnMoveUp
        '
        Me.btnMoveUp.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.btnMoveUp, "btnMoveUp")
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Tag = ""
        Me.ttListCollection.SetToolTip(Me.btnMoveUp, resources.GetString("btnMoveUp.ToolTip"))
        Me.btnMoveUp.UseVisualStyleBackColor = False
        '
        'btnMoveDown
        '
        Me.btnMoveDown.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.btnMoveDown, "btnMoveDown")
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Tag = ""
        Me.ttListCollection.SetToolTip(Me.btnMoveDown, resources.GetString("btnMoveDown.ToolTip"))
        Me.btnMoveDown.UseVisualStyleBackColor = False
        '
        'btnAddItem
        '
        resources.ApplyResources(Me.btnAddItem, "btnAddItem")
        Me.btnAddItem.Name = "btnAddItem"
        Me.ttListCollection.SetToolTip(Me.btnAddItem, resources.GetString("btnAddItem.ToolTip"))
        Me.btnAddItem.UseVisualStyleBackColor = True
        '
        'btnRemoveItem
        '
        resources.ApplyResources(Me.btnRemoveItem, "btnRemoveItem")
        Me.btnRemoveItem.Name = "btnRemoveItem"
        Me.ttListCollection.SetToolTip(Me.btnRemoveItem, resources.GetString("btnRemoveItem.ToolTip"))
        Me.btnRemoveItem.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        resources.ApplyResources(Me.btnOk, "btnOk")
        Me.btnOk.Name = "btnOk"
        Me.ttListCollection.SetToolTip(Me.btnOk, resources.GetString("btnOk.ToolTip"))
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.ttListCollection.SetToolTip(Me.btnCancel, resources.GetString("btnCancel.ToolTip"))
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblList
        '
        resources.ApplyResources(Me.lblList, "lblList")
        Me.lblList.Name = "lblList"
        '
        'ofdImage
        '
        Me.ofdImage.FileName = "*.bmp"
        resources.ApplyResources(Me.ofdImage, "ofdImage")
        Me.ofdImage.RestoreDirectory = True
        '
        'fdFont
        '
        Me.fdFont.AllowVerticalFonts = False
        Me.fdFont.FontMustExist = True
        '
        'elbList
        '
        Me.elbList.AlignText = True
        Me.elbList.CaretIndex = -1
        Me.elbList.ContextMenuStrip = Me.ctmItemList
        Me.elbList.DefaultImage = Nothing
        Me.elbList.DisplayMode = ExtListAndCombo.DisplayMode.ShowImageAndText
        Me.elbList.DrawMode = ExtListAndCombo.DrawMode.UseVariableHeight
        Me.elbList.FormattingEnabled = True
        Me.elbList.HighlightBackColor = System.Drawing.SystemColors.Highlight
        Me.elbList.HighlightTextColor = System.Drawing.SystemColors.HighlightText
        resources.ApplyResources(Me.elbList, "elbList")
        Me.elbList.ImagePadding = New System.Windows.Forms.Padding(1)
        Me.elbList.ImageSize = New System.Drawing.Size(0, 0)
        Me.elbList.Name = "elbList"
        Me.elbList.SelectedItemInfo = Nothing
        Me.elbList.SpacingBetweenColumns = 1
        Me.elbList.Tag = ""
        Me.ttListCollection.SetToolTip(Me.elbList, resources.GetString("elbList.ToolTip"))
        Me.elbList.UseCustomTabOffsets = True
        '
        'ctmItemList
        '
        Me.ctmItemList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddItem, Me.mnuRemoveItem, Me.mnuSep2, Me.mnuMoveUp, Me.mnuMoveDown, Me.mnuSep3, Me.mnuGoToGrid})
        Me.ctmItemList.Name = "ctmItemList"
        resources.ApplyResources(Me.ctmItemList, "ctmItemList")
        '
        'mnuAddItem
        '
        resources.ApplyResources(Me.mnuAddItem, "mnuAddItem")
        Me.mnuAddItem.Name = "mnuAddItem"
        '
        'mnuRemoveItem
        '
        resources.ApplyResources(Me.mnuRemoveItem, "mnuRemoveItem")
        Me.mnuRemoveItem.Name = "mnuRemoveItem"
        '
        'mnuSep2
        '
        Me.mnuSep2.Name = "mnuSep2"
        resources.ApplyResources(Me.mnuSep2, "mnuSep2")
        '
        'mnuMoveUp
        '
        resources.ApplyResources(Me.mnuMoveUp, "mnuMoveUp")
        Me.mnuMoveUp.Name = "mnuMoveUp"
        '
        'mnuMoveDown
        '
        resources.ApplyResources(Me.mnuMoveDown, "mnuMoveDown")
        Me.mnuMoveDown.Name = "mnuMoveDown"
        '
        'pgItemTemplate
        '
        Me.pgItemTemplate.CommandsBackColor = System.Drawing.SystemColors.Control
        Me.pgItemTemplate.ContextMenuStrip = Me.ctmItemTemplate
        Me.pgItemTemplate.LineColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.pgItemTemplate, "pgItemTemplate")
        Me.pgItemTemplate.Name = "pgItemTemplate"
        '
        'chkHighlightItem
        '
        resources.ApplyResources(Me.chkHighlightItem, "chkHighlightItem")
        Me.chkHighlightItem.Checked = True
        Me.chkHighlightItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHighlightItem.Name = "chkHighlightItem"
        Me.chkHighlightItem.UseVisualStyleBackColor = True
        '
        'mnuSep3
        '
        Me.mnuSep3.Name = "mnuSep3"
        resources.ApplyResources(Me.mnuSep3, "mnuSep3")
        '
        'mnuGoToGrid
        '
        Me.mnuGoToGrid.Name = "mnuGoToGrid"
        resources.ApplyResources(Me.mnuGoToGrid, "mnuGoToGrid")
        '
        'frmListCollection
        '
        Me.AcceptButton = Me.btnOk
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.chkHighlightItem)
        Me.Controls.Add(Me.pgItemTemplate)
        Me.Controls.Add(Me.elbList)
        Me.Controls.Add(Me.lblList)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnRemoveItem)
        Me.Controls.Add(Me.btnAddItem)
        Me.Controls.Add(Me.btnMoveDown)
        Me.Controls.Add(Me.btnMoveUp)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmListCollection"
        Me.ctmItemTemplate.ResumeLayout(False)
        Me.ctmItemList.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnMoveUp As System.Windows.Forms.Button
    Friend WithEvents btnMoveDown As System.Windows.Forms.Button
    Friend WithEvents btnAddItem As System.Windows.Forms.Button
    Friend WithEvents btnRemoveItem As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblList As System.Windows.Forms.Label
    Friend WithEvents ofdImage As System.Windows.Forms.OpenFileDialog
    Friend WithEvents fdFont As System.Windows.Forms.FontDialog
    Friend WithEvents cdColorAndBackColor As System.Windows.Forms.ColorDialog
    Friend WithEvents elbList As ExtListBox
    Friend WithEvents ttListCollection As System.Windows.Forms.ToolTip
    Friend WithEvents ctmItemTemplate As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOriginalValues As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOriginalBackColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOriginalColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOriginalFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOriginalImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOriginalValue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuOriginalSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOriginalAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaultValues As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaultBackColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaultColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaultFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaultImage As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaultValue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDefaultSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDefaultAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pgItemTemplate As System.Windows.Forms.PropertyGrid
    Friend WithEvents ctmItemList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAddItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRemoveItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMoveDown As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkHighlightItem As System.Windows.Forms.CheckBox
    Friend WithEvents mnuSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuGoToGrid As System.Windows.Forms.ToolStripMenuItem
End Class

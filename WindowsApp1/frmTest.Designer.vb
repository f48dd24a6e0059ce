<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTest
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTest))
		Me.elbExtListBox = New ExtListAndCombo.ExtListBox()
		Me.ecbExtComboBox = New ExtListAndCombo.ExtComboBox()
		Me.imglstExtComboBoxImages = New System.Windows.Forms.ImageList(Me.components)
		Me.lblDropDownButton = New System.Windows.Forms.Label()
		Me.chkDropDownButton = New System.Windows.Forms.CheckBox()
		Me.pbxDropDownButton = New System.Windows.Forms.PictureBox()
		Me.lblDropDownListMouseStatus = New System.Windows.Forms.Label()
		Me.tltpExtListBox = New System.Windows.Forms.ToolTip(Me.components)
		Me.tltpExtComboBox = New System.Windows.Forms.ToolTip(Me.components)
		CType(Me.pbxDropDownButton, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'elbExtListBox
		'
		Me.elbExtListBox.AlignText = True
		Me.elbExtListBox.CaretIndex = -1
		Me.elbExtListBox.DefaultImage = CType(resources.GetObject("elbExtListBox.DefaultImage"), System.Drawing.Image)
		Me.elbExtListBox.DisplayMode = CType(3, ExtListAndCombo.DisplayMode)
		Me.elbExtListBox.DrawMode = CType(2, ExtListAndCombo.DrawMode)
		Me.elbExtListBox.FormattingEnabled = True
		Me.elbExtListBox.HighlightBackColor = System.Drawing.SystemColors.Highlight
		Me.elbExtListBox.HighlightTextColor = System.Drawing.SystemColors.HighlightText
		Me.elbExtListBox.HorizontalExtent = -1
		Me.elbExtListBox.HorizontalScrollbar = True
		Me.elbExtListBox.ImagePadding = New System.Windows.Forms.Padding(1)
		Me.elbExtListBox.ImageSize = New System.Drawing.Size(11, 11)
		Me.elbExtListBox.InitialListItems = CType(resources.GetObject("elbExtListBox.InitialListItems"), ExtListAndCombo.ItemInfoCollection)
		Me.elbExtListBox.Location = New System.Drawing.Point(12, 12)
		Me.elbExtListBox.Name = "elbExtListBox"
		Me.elbExtListBox.SelectedItemInfo = Nothing
		Me.elbExtListBox.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
		Me.elbExtListBox.Size = New System.Drawing.Size(275, 121)
		Me.elbExtListBox.SpacingBetweenColumns = 15
		Me.elbExtListBox.TabIndex = 0
		Me.elbExtListBox.UseCustomTabOffsets = True
		'
		'ecbExtComboBox
		'
		Me.ecbExtComboBox.AlignText = True
		Me.ecbExtComboBox.CustomDropDownButton = Nothing
		Me.ecbExtComboBox.DefaultImage = Nothing
		Me.ecbExtComboBox.DisplayMode = CType(3, ExtListAndCombo.DisplayMode)
		Me.ecbExtComboBox.DrawMode = CType(1, ExtListAndCombo.DrawMode)
		Me.ecbExtComboBox.DropDownHorizontalExtent = -1
		Me.ecbExtComboBox.DropDownHorizontalScrollbar = True
		Me.ecbExtComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ecbExtComboBox.FormattingEnabled = True
		Me.ecbExtComboBox.HighlightBackColor = System.Drawing.SystemColors.Highlight
		Me.ecbExtComboBox.HighlightTextColor = System.Drawing.SystemColors.HighlightText
		Me.ecbExtComboBox.ImagePadding = New System.Windows.Forms.Padding(1)
		Me.ecbExtComboBox.ImageSize = New System.Drawing.Size(13, 13)
		Me.ecbExtComboBox.InitialListItems = CType(resources.GetObject("ecbExtComboBox.InitialListItems"), ExtListAndCombo.ItemInfoCollection)
		Me.ecbExtComboBox.Location = New System.Drawing.Point(12, 210)
		Me.ecbExtComboBox.Name = "ecbExtComboBox"
		Me.ecbExtComboBox.SelectedItemInfo = Nothing
		Me.ecbExtComboBox.Size = New System.Drawing.Size(169, 21)
		Me.ecbExtComboBox.TabIndex = 1
		'
		'imglstExtComboBoxImages
		'
		Me.imglstExtComboBoxImages.ImageStream = CType(resources.GetObject("imglstExtComboBoxImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imglstExtComboBoxImages.TransparentColor = System.Drawing.Color.Black
		Me.imglstExtComboBoxImages.Images.SetKeyName(0, "Color_fillHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(1, "CopyHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(2, "CutHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(3, "Edit_redoHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(4, "Edit_UndoHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(5, "eps_openHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(6, "FolderHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(7, "FontColorHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(8, "FullScreenHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(9, "GraphHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(10, "OpenHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(11, "IndentPL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(12, "PrintPreviewHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(13, "PreviousPageHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(14, "SaveHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(15, "PasteHL.bmp")
		Me.imglstExtComboBoxImages.Images.SetKeyName(16, "Custom Drop-Down Button")
		'
		'lblDropDownButton
		'
		Me.lblDropDownButton.AutoSize = True
		Me.lblDropDownButton.Location = New System.Drawing.Point(187, 229)
		Me.lblDropDownButton.Name = "lblDropDownButton"
		Me.lblDropDownButton.Size = New System.Drawing.Size(130, 13)
		Me.lblDropDownButton.TabIndex = 3
		Me.lblDropDownButton.Text = "Current drop-down button:"
		'
		'chkDropDownButton
		'
		Me.chkDropDownButton.AutoSize = True
		Me.chkDropDownButton.Location = New System.Drawing.Point(190, 209)
		Me.chkDropDownButton.Name = "chkDropDownButton"
		Me.chkDropDownButton.Size = New System.Drawing.Size(153, 17)
		Me.chkDropDownButton.TabIndex = 2
		Me.chkDropDownButton.Text = "Custom drop-down button?"
		Me.chkDropDownButton.UseVisualStyleBackColor = True
		'
		'pbxDropDownButton
		'
		Me.pbxDropDownButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pbxDropDownButton.Location = New System.Drawing.Point(318, 232)
		Me.pbxDropDownButton.Name = "pbxDropDownButton"
		Me.pbxDropDownButton.Size = New System.Drawing.Size(100, 50)
		Me.pbxDropDownButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pbxDropDownButton.TabIndex = 15
		Me.pbxDropDownButton.TabStop = False
		'
		'lblDropDownListMouseStatus
		'
		Me.lblDropDownListMouseStatus.AutoSize = True
		Me.lblDropDownListMouseStatus.Location = New System.Drawing.Point(6, 145)
		Me.lblDropDownListMouseStatus.Name = "lblDropDownListMouseStatus"
		Me.lblDropDownListMouseStatus.Size = New System.Drawing.Size(0, 13)
		Me.lblDropDownListMouseStatus.TabIndex = 4
		'
		'frmTest
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(354, 266)
		Me.Controls.Add(Me.lblDropDownButton)
		Me.Controls.Add(Me.chkDropDownButton)
		Me.Controls.Add(Me.pbxDropDownButton)
		Me.Controls.Add(Me.lblDropDownListMouseStatus)
		Me.Controls.Add(Me.ecbExtComboBox)
		Me.Controls.Add(Me.elbExtListBox)
		Me.Location = New System.Drawing.Point(5, 5)
		Me.Name = "frmTest"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Extended List And Combo Boxes"
		CType(Me.pbxDropDownButton, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents elbExtListBox As ExtListAndCombo.ExtListBox
	Friend WithEvents ecbExtComboBox As ExtListAndCombo.ExtComboBox
	Friend WithEvents imglstExtComboBoxImages As System.Windows.Forms.ImageList
	Friend WithEvents lblDropDownButton As System.Windows.Forms.Label
	Friend WithEvents chkDropDownButton As System.Windows.Forms.CheckBox
	Friend WithEvents pbxDropDownButton As PictureBox
	Friend WithEvents lblDropDownListMouseStatus As Label
	Friend WithEvents tltpExtListBox As ToolTip
	Friend WithEvents tltpExtComboBox As ToolTip
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
	Inherits System.Windows.Forms.Form

	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

	'Windowsフォーム デザイナーで必要です。
	Private components As System.ComponentModel.IContainer

	'メモ: 以下のプロシージャは Windowsフォーム デザイナーで必要です。
	'Windowsフォーム デザイナーを使用して変更できます。  
	'コード エディターを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
		Me.lvwPorts = New System.Windows.Forms.ListView()
		Me.colPortName = New System.Windows.Forms.ColumnHeader()
		Me.colMfg = New System.Windows.Forms.ColumnHeader()
		Me.colDescription = New System.Windows.Forms.ColumnHeader()
		Me.colDeviceID = New System.Windows.Forms.ColumnHeader()
		Me.mnuPortListView = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.mnuRefreshList = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuShowPropertySheet = New System.Windows.Forms.ToolStripMenuItem()
		Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
		Me.mnuShowDetails = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuSHowLargeIcon = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuShowSmallIcon = New System.Windows.Forms.ToolStripMenuItem()
		Me.mnuShowList = New System.Windows.Forms.ToolStripMenuItem()
		Me.imlLargeIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.imlSmallIcons = New System.Windows.Forms.ImageList(Me.components)
		Me.chkShowHiddenDevice = New System.Windows.Forms.CheckBox()
		Me.cmdRefresh = New System.Windows.Forms.Button()
		Me.cmdShowProperty = New System.Windows.Forms.Button()
		Me.cmdClose = New System.Windows.Forms.Button()
		Me.mnuPortListView.SuspendLayout()
		Me.SuspendLayout()
		'
		'lvwPorts
		'
		Me.lvwPorts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lvwPorts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPortName, Me.colMfg, Me.colDescription, Me.colDeviceID})
		Me.lvwPorts.ContextMenuStrip = Me.mnuPortListView
		Me.lvwPorts.FullRowSelect = True
		Me.lvwPorts.HideSelection = False
		Me.lvwPorts.LargeImageList = Me.imlLargeIcons
		Me.lvwPorts.Location = New System.Drawing.Point(12, 12)
		Me.lvwPorts.MultiSelect = False
		Me.lvwPorts.Name = "lvwPorts"
		Me.lvwPorts.Size = New System.Drawing.Size(432, 193)
		Me.lvwPorts.SmallImageList = Me.imlSmallIcons
		Me.lvwPorts.TabIndex = 0
		Me.lvwPorts.UseCompatibleStateImageBehavior = False
		Me.lvwPorts.View = System.Windows.Forms.View.Details
		'
		'colPortName
		'
		Me.colPortName.Text = "ポート名"
		'
		'colMfg
		'
		Me.colMfg.Text = "製造元"
		Me.colMfg.Width = 68
		'
		'colDescription
		'
		Me.colDescription.Text = "説明"
		Me.colDescription.Width = 172
		'
		'colDeviceID
		'
		Me.colDeviceID.Text = "デバイスID"
		Me.colDeviceID.Width = 127
		'
		'mnuPortListView
		'
		Me.mnuPortListView.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRefreshList, Me.ToolStripMenuItem1, Me.mnuShowPropertySheet, Me.ToolStripMenuItem2, Me.mnuShowDetails, Me.mnuSHowLargeIcon, Me.mnuShowSmallIcon, Me.mnuShowList})
		Me.mnuPortListView.Name = "mnuPortListView"
		Me.mnuPortListView.Size = New System.Drawing.Size(273, 148)
		'
		'mnuRefreshList
		'
		Me.mnuRefreshList.Name = "mnuRefreshList"
		Me.mnuRefreshList.ShortcutKeys = System.Windows.Forms.Keys.F5
		Me.mnuRefreshList.Size = New System.Drawing.Size(272, 22)
		Me.mnuRefreshList.Text = "最新の情報に更新(&R)"
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		Me.ToolStripMenuItem1.Size = New System.Drawing.Size(269, 6)
		'
		'mnuShowPropertySheet
		'
		Me.mnuShowPropertySheet.Name = "mnuShowPropertySheet"
		Me.mnuShowPropertySheet.ShortcutKeyDisplayString = "ENTER"
		Me.mnuShowPropertySheet.Size = New System.Drawing.Size(272, 22)
		Me.mnuShowPropertySheet.Text = "プロパティシートを表示(&P)"
		'
		'ToolStripMenuItem2
		'
		Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
		Me.ToolStripMenuItem2.Size = New System.Drawing.Size(269, 6)
		'
		'mnuShowDetails
		'
		Me.mnuShowDetails.Name = "mnuShowDetails"
		Me.mnuShowDetails.Size = New System.Drawing.Size(272, 22)
		Me.mnuShowDetails.Text = "詳細を表示(&D)"
		'
		'mnuSHowLargeIcon
		'
		Me.mnuSHowLargeIcon.Name = "mnuSHowLargeIcon"
		Me.mnuSHowLargeIcon.Size = New System.Drawing.Size(272, 22)
		Me.mnuSHowLargeIcon.Text = "大きいアイコンで表示(&L)"
		'
		'mnuShowSmallIcon
		'
		Me.mnuShowSmallIcon.Name = "mnuShowSmallIcon"
		Me.mnuShowSmallIcon.Size = New System.Drawing.Size(272, 22)
		Me.mnuShowSmallIcon.Text = "小さいアイコンで表示(&S)"
		'
		'mnuShowList
		'
		Me.mnuShowList.Name = "mnuShowList"
		Me.mnuShowList.Size = New System.Drawing.Size(272, 22)
		Me.mnuShowList.Text = "リストで表示(&I)"
		'
		'imlLargeIcons
		'
		Me.imlLargeIcons.ImageStream = CType(resources.GetObject("imlLargeIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imlLargeIcons.TransparentColor = System.Drawing.Color.Transparent
		Me.imlLargeIcons.Images.SetKeyName(0, "blank-32x32.png")
		Me.imlLargeIcons.Images.SetKeyName(1, "serial-32x32x32.png")
		Me.imlLargeIcons.Images.SetKeyName(2, "modem-32x32x32.png")
		Me.imlLargeIcons.Images.SetKeyName(3, "multifunction-32x32x32.png")
		Me.imlLargeIcons.Images.SetKeyName(4, "multiserial-32x32x32.png")
		'
		'imlSmallIcons
		'
		Me.imlSmallIcons.ImageStream = CType(resources.GetObject("imlSmallIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
		Me.imlSmallIcons.TransparentColor = System.Drawing.Color.Transparent
		Me.imlSmallIcons.Images.SetKeyName(0, "blank-16x16.png")
		Me.imlSmallIcons.Images.SetKeyName(1, "serial-16x16x32.png")
		Me.imlSmallIcons.Images.SetKeyName(2, "modem-16x16x32.png")
		Me.imlSmallIcons.Images.SetKeyName(3, "multifunction-16x16x32.png")
		Me.imlSmallIcons.Images.SetKeyName(4, "multiserial-16x16x32.png")
		'
		'chkShowHiddenDevice
		'
		Me.chkShowHiddenDevice.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkShowHiddenDevice.AutoSize = True
		Me.chkShowHiddenDevice.Location = New System.Drawing.Point(12, 211)
		Me.chkShowHiddenDevice.Name = "chkShowHiddenDevice"
		Me.chkShowHiddenDevice.Size = New System.Drawing.Size(202, 16)
		Me.chkShowHiddenDevice.TabIndex = 2
		Me.chkShowHiddenDevice.Text = "接続されていないポートも表示する(&H)"
		Me.chkShowHiddenDevice.UseVisualStyleBackColor = True
		'
		'cmdRefresh
		'
		Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdRefresh.Location = New System.Drawing.Point(450, 12)
		Me.cmdRefresh.Name = "cmdRefresh"
		Me.cmdRefresh.Size = New System.Drawing.Size(102, 39)
		Me.cmdRefresh.TabIndex = 3
		Me.cmdRefresh.Text = "リスト更新(&R)"
		Me.cmdRefresh.UseVisualStyleBackColor = True
		'
		'cmdShowProperty
		'
		Me.cmdShowProperty.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdShowProperty.Location = New System.Drawing.Point(450, 57)
		Me.cmdShowProperty.Name = "cmdShowProperty"
		Me.cmdShowProperty.Size = New System.Drawing.Size(102, 39)
		Me.cmdShowProperty.TabIndex = 4
		Me.cmdShowProperty.Text = "プロパティ表示(&O)"
		Me.cmdShowProperty.UseVisualStyleBackColor = True
		'
		'cmdClose
		'
		Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdClose.Location = New System.Drawing.Point(450, 102)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(102, 39)
		Me.cmdClose.TabIndex = 5
		Me.cmdClose.Text = "閉じる"
		Me.cmdClose.UseVisualStyleBackColor = True
		'
		'MainForm
		'
		Me.AcceptButton = Me.cmdShowProperty
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.cmdClose
		Me.ClientSize = New System.Drawing.Size(564, 239)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.cmdShowProperty)
		Me.Controls.Add(Me.cmdRefresh)
		Me.Controls.Add(Me.chkShowHiddenDevice)
		Me.Controls.Add(Me.lvwPorts)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "MainForm"
		Me.Text = "シリアルポート一覧.NET"
		Me.mnuPortListView.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents lvwPorts As System.Windows.Forms.ListView
	Friend WithEvents colPortName As System.Windows.Forms.ColumnHeader
	Friend WithEvents colMfg As System.Windows.Forms.ColumnHeader
	Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
	Friend WithEvents colDeviceID As System.Windows.Forms.ColumnHeader
	Friend WithEvents chkShowHiddenDevice As System.Windows.Forms.CheckBox
	Friend WithEvents cmdRefresh As System.Windows.Forms.Button
	Friend WithEvents cmdShowProperty As System.Windows.Forms.Button
	Friend WithEvents cmdClose As System.Windows.Forms.Button
	Friend WithEvents imlSmallIcons As System.Windows.Forms.ImageList
	Friend WithEvents imlLargeIcons As System.Windows.Forms.ImageList
	Friend WithEvents mnuPortListView As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnuRefreshList As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnuShowPropertySheet As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnuShowDetails As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuSHowLargeIcon As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuShowSmallIcon As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnuShowList As System.Windows.Forms.ToolStripMenuItem

End Class

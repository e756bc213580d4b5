' Lists serial ports from PortInfo.GetAllPortsInfo in a ListView and opens the system device
' property sheet for the selected ones. m_CurrentPorts keeps the previous listing so that each
' rebuild can mark ports not seen before. The load event, the hidden-device checkbox, the refresh
' button and the refresh menu item all rebuild through UpdateList, which ends by calling
' UpdateButtons. Each row's Tag carries its PortInfo for ShowPropertySheet to read.
#Region " 使用するインポート "

Imports MultiPortSerial.API.Win32API
Imports MultiPortSerial.API

#End Region

''' <summary>
''' メインフォーム
''' </summary>
Public Class MainForm

#Region " メンバー変数 "

	''' <summary>
	''' 現在のシリアルポート合致用
	''' </summary>
	Private m_CurrentPorts As New List(Of PortInfo)

#End Region

#Region " メソッド "

	''' <summary>
	''' シリアルポートの一覧を更新
	''' </summary>
	Private Sub UpdateList()
		' The hidden-device checkbox is read on every rebuild, so toggling it changes which ports
		' come back.
		Dim ports As List(Of PortInfo) = PortInfo.GetAllPortsInfo(chkShowHiddenDevice.Checked)

		'新規ポートの設定
		For Each pit As PortInfo In ports
			' On the first load m_CurrentPorts is empty, so Contains is false for every port and
			' every one is flagged new; matching relies on whatever equality PortInfo defines.
			If Not m_CurrentPorts.Contains(pit) Then
				pit.NewDevice = True
			End If
		Next

		'アイテムをいったんクリア
		lvwPorts.Items.Clear()

		'新しいアイテムの追加
		For i As Integer = 0 To ports.Count - 1

			'ポート名
			Dim lvi As ListViewItem = lvwPorts.Items.Add(ports(i).PortName)

			'種類ごとに画像を設定
			Select Case ports(i).PortType
				Case PortInfo.PortTypes.PhysicalPort
					lvi.ImageIndex = 1
				Case PortInfo.PortTypes.ModemPort
					lvi.ImageIndex = 2
				Case PortInfo.PortTypes.MultifunctionPort
					lvi.ImageIndex = 3
				Case PortInfo.PortTypes.MultiportPort
					lvi.ImageIndex = 4
				' Port types not listed above get image 0.
				Case Else
					'Blank
					lvi.ImageIndex = 0
			End Select

			'接続されていない場合はグレー表示
			lvi.ForeColor = CType(IIf(ports(i).Connected, Color.Black, Color.Gray), Color)

			'新しいポートの場合はシアン色で表示
			lvi.BackColor = CType(IIf(ports(i).NewDevice, _
															 Color.LightCyan, _
															 IIf((i And 1) <> 0, Color.LightGray, Color.White) _
															 ), Color _
														)

			'他の項目
			lvi.SubItems.Add(ports(i).Mfg)
			lvi.SubItems.Add(ports(i).Description)
			' The subitems are added in the same order as the detail columns: maker, description,
			' instance ID.
			lvi.SubItems.Add(ports(i).DeviceInstanceId)

			'情報を載せておく
			lvi.Tag = ports(i)
		Next

		'情報の差し替え
		m_CurrentPorts = ports

		'ボタンの設定
		UpdateButtons()
	End Sub

	''' <summary>
	''' ボタンの有効化・無効化を設定
	''' </summary>
	Private Sub UpdateButtons()
		cmdShowProperty.Enabled = lvwPorts.SelectedItems.Count > 0
	End Sub

	''' <summary>
	''' プロパティシートを表示
	''' </summary>
	Private Sub ShowPropertySheet()
		'ポートが選択されている場合
		For Each lvi As ListViewItem In lvwPorts.SelectedItems
			' The instance ID is wrapped in double quotes in the argument. With Tag typed as
			' Object, the property is resolved late at run time. One sheet opens per selected row.
			DeviceProperties_RunDLL(Me.Handle, _
																		IntPtr.Zero, "/DeviceID """ & lvi.Tag.DeviceInstanceId & """", _
																		User32.SHOW_WINDOW.SW_SHOWDEFAULT _
																	 )
		Next
	End Sub

#End Region

#Region " イベント "

	''' <summary>
	''' Mono runs no shortcut key of a ContextMenuStrip, so F5 on the list is handed to
	''' mnuRefreshList here, as Windows does.
	''' </summary>
	Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
		' Returning True marks the key as handled, so F5 pressed while the list has focus runs the
		' refresh only once.
		If keyData = mnuRefreshList.ShortcutKeys AndAlso lvwPorts.Focused Then
			mnuRefreshList.PerformClick()
			Return True
		End If
		Return MyBase.ProcessCmdKey(msg, keyData)
	End Function

	Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdClose.Click
		Me.Close()
	End Sub

	Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		'終了確認
		If MsgBox("終了しますか?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then
			' Every close path comes through here, including cmdClose, so answering No keeps the
			' form open.
			e.Cancel = True
		End If
	End Sub

	Private Sub lvwPorts_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles lvwPorts.SelectedIndexChanged
		UpdateButtons()
	End Sub

	Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As EventArgs) Handles MyBase.Load
		UpdateList()
	End Sub


	''' <summary>
	''' Ports that only become visible after toggling are missing from m_CurrentPorts, so they show
	''' as new.
	''' </summary>
	Private Sub chkShowHiddenDevice_CheckedChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles chkShowHiddenDevice.CheckedChanged
		UpdateList()
	End Sub

	Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdRefresh.Click
		UpdateList()
	End Sub

	Private Sub cmdShowProperty_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles cmdShowProperty.Click
		ShowPropertySheet()
	End Sub

	Private Sub mnuRefreshList_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuRefreshList.Click
		UpdateList()
	End Sub

	Private Sub mnuShowPropertySheet_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuShowPropertySheet.Click
		ShowPropertySheet()
	End Sub

	Private Sub mnuShowDetails_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuShowDetails.Click
		' These four menu items only switch the ListView view and leave the port data as it is.
		lvwPorts.View = View.Details
	End Sub

	Private Sub mnuSHowLargeIcon_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuSHowLargeIcon.Click
		lvwPorts.View = View.LargeIcon
	End Sub

	Private Sub mnuShowSmallIcon_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuShowSmallIcon.Click
		lvwPorts.View = View.SmallIcon
	End Sub

	Private Sub mnuShowList_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuShowList.Click
		lvwPorts.View = View.List
	End Sub

#End Region

End Class

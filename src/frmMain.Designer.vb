<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMain
	Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナで生成されたコード "
	'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents cmdCopy As System.Windows.Forms.Button
	Public WithEvents _cmdPoListExe_1 As System.Windows.Forms.Button
	Public WithEvents _cmdPoListRef_1 As System.Windows.Forms.Button
	Public WithEvents _txtPoList_1 As System.Windows.Forms.TextBox
	Public WithEvents _cbxPoList_1 As System.Windows.Forms.CheckBox
	Public WithEvents _cbxPoList_0 As System.Windows.Forms.CheckBox
	Public WithEvents txtPickList As System.Windows.Forms.TextBox
	Public WithEvents cmdPickUp As System.Windows.Forms.Button
	Public WithEvents cmdQuit As System.Windows.Forms.Button
	Public WithEvents _txtPoList_0 As System.Windows.Forms.TextBox
	Public WithEvents _cmdPoListRef_0 As System.Windows.Forms.Button
	Public WithEvents _cmdPoListExe_0 As System.Windows.Forms.Button
	Public dlgPoListOpen As System.Windows.Forms.OpenFileDialog
	Public WithEvents WebBrowser1 As MSHTML.WebBrowser
    Public WithEvents lblResult As System.Windows.Forms.Label
    Public WithEvents _lblPoList_1 As System.Windows.Forms.Label
	Public WithEvents _lblPoList_0 As System.Windows.Forms.Label
	Public WithEvents lblState As System.Windows.Forms.Label
	Public WithEvents cbxPoList As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Public WithEvents cmdPoListExe As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
	Public WithEvents cmdPoListRef As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
	Public WithEvents lblPoList As Microsoft.VisualBasic.Compatibility.VB6.LabelArray
	Public WithEvents txtPoList As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdCopy = New System.Windows.Forms.Button
        Me._cmdPoListExe_1 = New System.Windows.Forms.Button
        Me._cmdPoListRef_1 = New System.Windows.Forms.Button
        Me._txtPoList_1 = New System.Windows.Forms.TextBox
        Me._cbxPoList_1 = New System.Windows.Forms.CheckBox
        Me._cbxPoList_0 = New System.Windows.Forms.CheckBox
        Me.txtPickList = New System.Windows.Forms.TextBox
        Me.cmdPickUp = New System.Windows.Forms.Button
        Me.cmdQuit = New System.Windows.Forms.Button
        Me._txtPoList_0 = New System.Windows.Forms.TextBox
        Me._cmdPoListRef_0 = New System.Windows.Forms.Button
        Me._cmdPoListExe_0 = New System.Windows.Forms.Button
        Me.dlgPoListOpen = New System.Windows.Forms.OpenFileDialog
        Me.WebBrowser1 = New MSHTML.WebBrowser
        Me.lblResult = New System.Windows.Forms.Label
        Me._lblPoList_1 = New System.Windows.Forms.Label
        Me._lblPoList_0 = New System.Windows.Forms.Label
        Me.lblState = New System.Windows.Forms.Label
        Me.cbxPoList = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.cmdPoListExe = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.cmdPoListRef = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.lblPoList = New Microsoft.VisualBasic.Compatibility.VB6.LabelArray(Me.components)
        Me.txtPoList = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        CType(Me.cbxPoList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdPoListExe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmdPoListRef, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPoList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPoList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCopy
        '
        Me.cmdCopy.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCopy.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCopy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCopy.Location = New System.Drawing.Point(536, 520)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCopy.Size = New System.Drawing.Size(81, 33)
        Me.cmdCopy.TabIndex = 2
        Me.cmdCopy.Text = "コピー"
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        '_cmdPoListExe_1
        '
        Me._cmdPoListExe_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdPoListExe_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdPoListExe_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPoListExe.SetIndex(Me._cmdPoListExe_1, CType(1, Short))
        Me._cmdPoListExe_1.Location = New System.Drawing.Point(664, 32)
        Me._cmdPoListExe_1.Name = "_cmdPoListExe_1"
        Me._cmdPoListExe_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdPoListExe_1.Size = New System.Drawing.Size(49, 19)
        Me._cmdPoListExe_1.TabIndex = 11
        Me._cmdPoListExe_1.Text = "表示"
        Me._cmdPoListExe_1.UseVisualStyleBackColor = True
        '
        '_cmdPoListRef_1
        '
        Me._cmdPoListRef_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdPoListRef_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdPoListRef_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPoListRef.SetIndex(Me._cmdPoListRef_1, CType(1, Short))
        Me._cmdPoListRef_1.Location = New System.Drawing.Point(616, 32)
        Me._cmdPoListRef_1.Name = "_cmdPoListRef_1"
        Me._cmdPoListRef_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdPoListRef_1.Size = New System.Drawing.Size(49, 19)
        Me._cmdPoListRef_1.TabIndex = 10
        Me._cmdPoListRef_1.Text = "参照"
        Me._cmdPoListRef_1.UseVisualStyleBackColor = True
        '
        '_txtPoList_1
        '
        Me._txtPoList_1.AcceptsReturn = True
        Me._txtPoList_1.AllowDrop = True
        Me._txtPoList_1.BackColor = System.Drawing.SystemColors.Window
        Me._txtPoList_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtPoList_1.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me._txtPoList_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPoList.SetIndex(Me._txtPoList_1, CType(1, Short))
        Me._txtPoList_1.Location = New System.Drawing.Point(176, 32)
        Me._txtPoList_1.MaxLength = 0
        Me._txtPoList_1.Name = "_txtPoList_1"
        Me._txtPoList_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtPoList_1.Size = New System.Drawing.Size(433, 19)
        Me._txtPoList_1.TabIndex = 9
        '
        '_cbxPoList_1
        '
        Me._cbxPoList_1.BackColor = System.Drawing.SystemColors.Control
        Me._cbxPoList_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cbxPoList_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxPoList.SetIndex(Me._cbxPoList_1, CType(1, Short))
        Me._cbxPoList_1.Location = New System.Drawing.Point(157, 34)
        Me._cbxPoList_1.Name = "_cbxPoList_1"
        Me._cbxPoList_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cbxPoList_1.Size = New System.Drawing.Size(17, 17)
        Me._cbxPoList_1.TabIndex = 8
        Me._cbxPoList_1.UseVisualStyleBackColor = True
        '
        '_cbxPoList_0
        '
        Me._cbxPoList_0.BackColor = System.Drawing.SystemColors.Control
        Me._cbxPoList_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cbxPoList_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cbxPoList.SetIndex(Me._cbxPoList_0, CType(0, Short))
        Me._cbxPoList_0.Location = New System.Drawing.Point(157, 10)
        Me._cbxPoList_0.Name = "_cbxPoList_0"
        Me._cbxPoList_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cbxPoList_0.Size = New System.Drawing.Size(17, 17)
        Me._cbxPoList_0.TabIndex = 4
        Me._cbxPoList_0.UseVisualStyleBackColor = True
        '
        'txtPickList
        '
        Me.txtPickList.AcceptsReturn = True
        Me.txtPickList.BackColor = System.Drawing.SystemColors.Window
        Me.txtPickList.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPickList.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtPickList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPickList.Location = New System.Drawing.Point(8, 64)
        Me.txtPickList.MaxLength = 0
        Me.txtPickList.Multiline = True
        Me.txtPickList.Name = "txtPickList"
        Me.txtPickList.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPickList.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtPickList.Size = New System.Drawing.Size(705, 438)
        Me.txtPickList.TabIndex = 0
        Me.txtPickList.WordWrap = False
        '
        'cmdPickUp
        '
        Me.cmdPickUp.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPickUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdPickUp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPickUp.Location = New System.Drawing.Point(440, 520)
        Me.cmdPickUp.Name = "cmdPickUp"
        Me.cmdPickUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdPickUp.Size = New System.Drawing.Size(81, 33)
        Me.cmdPickUp.TabIndex = 1
        Me.cmdPickUp.Text = "検索"
        Me.cmdPickUp.UseVisualStyleBackColor = True
        '
        'cmdQuit
        '
        Me.cmdQuit.BackColor = System.Drawing.SystemColors.Control
        Me.cmdQuit.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdQuit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdQuit.Location = New System.Drawing.Point(632, 520)
        Me.cmdQuit.Name = "cmdQuit"
        Me.cmdQuit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdQuit.Size = New System.Drawing.Size(81, 33)
        Me.cmdQuit.TabIndex = 3
        Me.cmdQuit.Text = "終了"
        Me.cmdQuit.UseVisualStyleBackColor = True
        '
        '_txtPoList_0
        '
        Me._txtPoList_0.AcceptsReturn = True
        Me._txtPoList_0.AllowDrop = True
        Me._txtPoList_0.BackColor = System.Drawing.SystemColors.Window
        Me._txtPoList_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtPoList_0.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me._txtPoList_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPoList.SetIndex(Me._txtPoList_0, CType(0, Short))
        Me._txtPoList_0.Location = New System.Drawing.Point(176, 8)
        Me._txtPoList_0.MaxLength = 0
        Me._txtPoList_0.Name = "_txtPoList_0"
        Me._txtPoList_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtPoList_0.Size = New System.Drawing.Size(433, 19)
        Me._txtPoList_0.TabIndex = 5
        '
        '_cmdPoListRef_0
        '
        Me._cmdPoListRef_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdPoListRef_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdPoListRef_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPoListRef.SetIndex(Me._cmdPoListRef_0, CType(0, Short))
        Me._cmdPoListRef_0.Location = New System.Drawing.Point(616, 8)
        Me._cmdPoListRef_0.Name = "_cmdPoListRef_0"
        Me._cmdPoListRef_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdPoListRef_0.Size = New System.Drawing.Size(49, 19)
        Me._cmdPoListRef_0.TabIndex = 6
        Me._cmdPoListRef_0.Text = "参照"
        Me._cmdPoListRef_0.UseVisualStyleBackColor = True
        '
        '_cmdPoListExe_0
        '
        Me._cmdPoListExe_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdPoListExe_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdPoListExe_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdPoListExe.SetIndex(Me._cmdPoListExe_0, CType(0, Short))
        Me._cmdPoListExe_0.Location = New System.Drawing.Point(664, 8)
        Me._cmdPoListExe_0.Name = "_cmdPoListExe_0"
        Me._cmdPoListExe_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdPoListExe_0.Size = New System.Drawing.Size(49, 19)
        Me._cmdPoListExe_0.TabIndex = 7
        Me._cmdPoListExe_0.Text = "表示"
        Me._cmdPoListExe_0.UseVisualStyleBackColor = True
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(24, 72)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(73, 25)
        Me.WebBrowser1.TabIndex = 16
        Me.WebBrowser1.TabStop = False
        '
        'lblResult
        '
        Me.lblResult.BackColor = System.Drawing.SystemColors.Control
        Me.lblResult.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblResult.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblResult.Location = New System.Drawing.Point(72, 525)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblResult.Size = New System.Drawing.Size(353, 25)
        Me.lblResult.TabIndex = 14
        '
        '_lblPoList_1
        '
        Me._lblPoList_1.BackColor = System.Drawing.SystemColors.Control
        Me._lblPoList_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblPoList_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPoList.SetIndex(Me._lblPoList_1, CType(1, Short))
        Me._lblPoList_1.Location = New System.Drawing.Point(8, 35)
        Me._lblPoList_1.Name = "_lblPoList_1"
        Me._lblPoList_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblPoList_1.Size = New System.Drawing.Size(145, 17)
        Me._lblPoList_1.TabIndex = 13
        Me._lblPoList_1.Text = "PO馬一覧テキストの場所 B "
        Me._lblPoList_1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        '_lblPoList_0
        '
        Me._lblPoList_0.BackColor = System.Drawing.SystemColors.Control
        Me._lblPoList_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._lblPoList_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPoList.SetIndex(Me._lblPoList_0, CType(0, Short))
        Me._lblPoList_0.Location = New System.Drawing.Point(8, 11)
        Me._lblPoList_0.Name = "_lblPoList_0"
        Me._lblPoList_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._lblPoList_0.Size = New System.Drawing.Size(145, 17)
        Me._lblPoList_0.TabIndex = 12
        Me._lblPoList_0.Text = "PO馬一覧テキストの場所 A "
        Me._lblPoList_0.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblState
        '
        Me.lblState.BackColor = System.Drawing.SystemColors.Control
        Me.lblState.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblState.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblState.Location = New System.Drawing.Point(8, 530)
        Me.lblState.Name = "lblState"
        Me.lblState.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblState.Size = New System.Drawing.Size(57, 17)
        Me.lblState.TabIndex = 15
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(721, 561)
        Me.Controls.Add(Me.cmdCopy)
        Me.Controls.Add(Me._cmdPoListExe_1)
        Me.Controls.Add(Me._cmdPoListRef_1)
        Me.Controls.Add(Me._txtPoList_1)
        Me.Controls.Add(Me._cbxPoList_1)
        Me.Controls.Add(Me._cbxPoList_0)
        Me.Controls.Add(Me.txtPickList)
        Me.Controls.Add(Me.cmdPickUp)
        Me.Controls.Add(Me.cmdQuit)
        Me.Controls.Add(Me._txtPoList_0)
        Me.Controls.Add(Me._cmdPoListRef_0)
        Me.Controls.Add(Me._cmdPoListExe_0)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.lblResult)
        Me.Controls.Add(Me._lblPoList_1)
        Me.Controls.Add(Me._lblPoList_0)
        Me.Controls.Add(Me.lblState)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "POG Pick Up Version 4.05"
        CType(Me.cbxPoList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdPoListExe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmdPoListRef, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPoList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPoList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region 
End Class

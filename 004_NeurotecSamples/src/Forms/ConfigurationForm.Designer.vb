Namespace Forms
	Partial Class ConfigurationForm
		''' <summary>
		''' Required designer variable.
		''' </summary>
		Private components As System.ComponentModel.IContainer = Nothing

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso (components IsNot Nothing) Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

#Region "Windows Form Designer generated code"

		Private Sub InitializeComponent()
			Me.rbSources = New System.Windows.Forms.RadioButton()
			Me.sourcesPanel = New Neurotec.Samples.Forms.SourcesPanel()
			Me.rbConfigFile = New System.Windows.Forms.RadioButton()
			Me.txtConfigFile = New System.Windows.Forms.TextBox()
			Me.btnBrowse = New System.Windows.Forms.Button()
			Me.btnOk = New System.Windows.Forms.Button()
			Me.btnCancel = New System.Windows.Forms.Button()
			Me.openConfigDialog = New System.Windows.Forms.OpenFileDialog()
			Me.SuspendLayout()
			'
			'rbSources
			'
			Me.rbSources.AutoSize = True
			Me.rbSources.Checked = True
			Me.rbSources.Location = New System.Drawing.Point(12, 12)
			Me.rbSources.Name = "rbSources"
			Me.rbSources.Size = New System.Drawing.Size(85, 17)
			Me.rbSources.TabIndex = 0
			Me.rbSources.TabStop = True
			Me.rbSources.Text = "Use sources"
			Me.rbSources.UseVisualStyleBackColor = True
			'
			'sourcesPanel
			'
			Me.sourcesPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
				Or System.Windows.Forms.AnchorStyles.Left) _
				Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.sourcesPanel.Location = New System.Drawing.Point(12, 35)
			Me.sourcesPanel.Name = "sourcesPanel"
			Me.sourcesPanel.Size = New System.Drawing.Size(600, 250)
			Me.sourcesPanel.TabIndex = 1
			'
			'rbConfigFile
			'
			Me.rbConfigFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
			Me.rbConfigFile.AutoSize = True
			Me.rbConfigFile.Location = New System.Drawing.Point(12, 296)
			Me.rbConfigFile.Name = "rbConfigFile"
			Me.rbConfigFile.Size = New System.Drawing.Size(143, 17)
			Me.rbConfigFile.TabIndex = 2
			Me.rbConfigFile.Text = "Use configuration file"
			Me.rbConfigFile.UseVisualStyleBackColor = True
			'
			'txtConfigFile
			'
			Me.txtConfigFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
				Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.txtConfigFile.Location = New System.Drawing.Point(30, 319)
			Me.txtConfigFile.Name = "txtConfigFile"
			Me.txtConfigFile.Size = New System.Drawing.Size(501, 20)
			Me.txtConfigFile.TabIndex = 3
			'
			'btnBrowse
			'
			Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnBrowse.Location = New System.Drawing.Point(537, 317)
			Me.btnBrowse.Name = "btnBrowse"
			Me.btnBrowse.Size = New System.Drawing.Size(75, 23)
			Me.btnBrowse.TabIndex = 4
			Me.btnBrowse.Text = "Browse..."
			Me.btnBrowse.UseVisualStyleBackColor = True
			'
			'btnOk
			'
			Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnOk.Location = New System.Drawing.Point(456, 355)
			Me.btnOk.Name = "btnOk"
			Me.btnOk.Size = New System.Drawing.Size(75, 23)
			Me.btnOk.TabIndex = 5
			Me.btnOk.Text = "OK"
			Me.btnOk.UseVisualStyleBackColor = True
			'
			'btnCancel
			'
			Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnCancel.Location = New System.Drawing.Point(537, 355)
			Me.btnCancel.Name = "btnCancel"
			Me.btnCancel.Size = New System.Drawing.Size(75, 23)
			Me.btnCancel.TabIndex = 6
			Me.btnCancel.Text = "Cancel"
			Me.btnCancel.UseVisualStyleBackColor = True
			'
			'openConfigDialog
			'
			Me.openConfigDialog.Filter = "Configuration files (*.xml)|*.xml|All files (*.*)|*.*"
			'
			'ConfigurationForm
			'
			Me.AcceptButton = Me.btnOk
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.btnCancel
			Me.ClientSize = New System.Drawing.Size(624, 390)
			Me.Controls.Add(Me.rbSources)
			Me.Controls.Add(Me.sourcesPanel)
			Me.Controls.Add(Me.rbConfigFile)
			Me.Controls.Add(Me.txtConfigFile)
			Me.Controls.Add(Me.btnBrowse)
			Me.Controls.Add(Me.btnOk)
			Me.Controls.Add(Me.btnCancel)
			Me.Name = "ConfigurationForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Configuration"
			Me.ResumeLayout(False)
			Me.PerformLayout()
		End Sub

#End Region

		Private WithEvents rbSources As System.Windows.Forms.RadioButton
		Private sourcesPanel As Neurotec.Samples.Forms.SourcesPanel
		Private WithEvents rbConfigFile As System.Windows.Forms.RadioButton
		Private txtConfigFile As System.Windows.Forms.TextBox
		Private WithEvents btnBrowse As System.Windows.Forms.Button
		Private WithEvents btnOk As System.Windows.Forms.Button
		Private btnCancel As System.Windows.Forms.Button
		Private openConfigDialog As System.Windows.Forms.OpenFileDialog
	End Class
End Namespace

Namespace Forms
	Partial Class EnrollForm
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
			Me.lvResults = New System.Windows.Forms.ListView()
			Me.colFile = New System.Windows.Forms.ColumnHeader()
			Me.colResult = New System.Windows.Forms.ColumnHeader()
			Me.btnClose = New System.Windows.Forms.Button()
			Me.SuspendLayout()
			'
			'lvResults
			'
			Me.lvResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.lvResults.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colFile, Me.colResult})
			Me.lvResults.FullRowSelect = True
			Me.lvResults.Location = New System.Drawing.Point(12, 12)
			Me.lvResults.Name = "lvResults"
			Me.lvResults.Size = New System.Drawing.Size(460, 260)
			Me.lvResults.TabIndex = 0
			Me.lvResults.UseCompatibleStateImageBehavior = False
			Me.lvResults.View = System.Windows.Forms.View.Details
			'
			'colFile
			'
			Me.colFile.Text = "File"
			Me.colFile.Width = 250
			'
			'colResult
			'
			Me.colResult.Text = "Result"
			Me.colResult.Width = 200
			'
			'btnClose
			'
			Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnClose.Enabled = False
			Me.btnClose.Location = New System.Drawing.Point(397, 280)
			Me.btnClose.Name = "btnClose"
			Me.btnClose.Size = New System.Drawing.Size(75, 23)
			Me.btnClose.TabIndex = 1
			Me.btnClose.Text = "Close"
			Me.btnClose.UseVisualStyleBackColor = True
			'
			'EnrollForm
			'
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.btnClose
			Me.ClientSize = New System.Drawing.Size(484, 315)
			Me.Controls.Add(Me.lvResults)
			Me.Controls.Add(Me.btnClose)
			Me.Name = "EnrollForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Enroll"
			Me.ResumeLayout(False)
			Me.PerformLayout()
		End Sub

#End Region

		Private lvResults As System.Windows.Forms.ListView
		Private colFile As System.Windows.Forms.ColumnHeader
		Private colResult As System.Windows.Forms.ColumnHeader
		Private btnClose As System.Windows.Forms.Button
	End Class
End Namespace

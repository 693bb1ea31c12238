Namespace Forms
	Partial Class WatchListForm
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
			Me.dgvRecords = New System.Windows.Forms.DataGridView()
			Me.colImage = New System.Windows.Forms.DataGridViewImageColumn()
			Me.colFaceId = New System.Windows.Forms.DataGridViewTextBoxColumn()
			Me.colEnrollTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
			Me.btnClose = New System.Windows.Forms.Button()
			CType(Me.dgvRecords, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'dgvRecords
			'
			Me.dgvRecords.AllowUserToAddRows = False
			Me.dgvRecords.AllowUserToDeleteRows = False
			Me.dgvRecords.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.dgvRecords.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
			Me.dgvRecords.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colImage, Me.colFaceId, Me.colEnrollTime})
			Me.dgvRecords.Location = New System.Drawing.Point(12, 12)
			Me.dgvRecords.Name = "dgvRecords"
			Me.dgvRecords.ReadOnly = True
			Me.dgvRecords.RowHeadersVisible = False
			Me.dgvRecords.RowTemplate.Height = 64
			Me.dgvRecords.Size = New System.Drawing.Size(460, 300)
			Me.dgvRecords.TabIndex = 0
			'
			'colImage
			'
			Me.colImage.HeaderText = "Image"
			Me.colImage.ImageLayout = System.Windows.Forms.DataGridViewImageCellLayout.Zoom
			Me.colImage.Name = "colImage"
			Me.colImage.Width = 64
			'
			'colFaceId
			'
			Me.colFaceId.HeaderText = "Id"
			Me.colFaceId.Name = "colFaceId"
			Me.colFaceId.Width = 200
			'
			'colEnrollTime
			'
			Me.colEnrollTime.HeaderText = "Enrolled"
			Me.colEnrollTime.Name = "colEnrollTime"
			Me.colEnrollTime.Width = 170
			'
			'btnClose
			'
			Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
			Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
			Me.btnClose.Location = New System.Drawing.Point(397, 320)
			Me.btnClose.Name = "btnClose"
			Me.btnClose.Size = New System.Drawing.Size(75, 23)
			Me.btnClose.TabIndex = 1
			Me.btnClose.Text = "Close"
			Me.btnClose.UseVisualStyleBackColor = True
			'
			'WatchListForm
			'
			Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.CancelButton = Me.btnClose
			Me.ClientSize = New System.Drawing.Size(484, 355)
			Me.Controls.Add(Me.dgvRecords)
			Me.Controls.Add(Me.btnClose)
			Me.Name = "WatchListForm"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Watch list"
			CType(Me.dgvRecords, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)
			Me.PerformLayout()
		End Sub

#End Region

		Private dgvRecords As System.Windows.Forms.DataGridView
		Private colImage As System.Windows.Forms.DataGridViewImageColumn
		Private colFaceId As System.Windows.Forms.DataGridViewTextBoxColumn
		Private colEnrollTime As System.Windows.Forms.DataGridViewTextBoxColumn
		Private btnClose As System.Windows.Forms.Button
	End Class
End Namespace

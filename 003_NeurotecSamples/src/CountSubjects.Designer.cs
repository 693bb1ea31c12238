namespace Neurotec.Samples
{
	partial class CountSubjects
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CountSubjects));
			this.btnStopsurveillance = new System.Windows.Forms.Button();
			this.btnStartSurveillance = new System.Windows.Forms.Button();
			this.lbStatus = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.lbSubjectCount = new System.Windows.Forms.Label();
			this.openFileDialog = new System.Windows.Forms.OpenFileDialog();
			this.gbSource = new System.Windows.Forms.GroupBox();
			this.txtVideo = new System.Windows.Forms.TextBox();
			this.btnDisconnect = new System.Windows.Forms.Button();
			this.cbCameras = new System.Windows.Forms.ComboBox();
			this.rbVideo = new System.Windows.Forms.RadioButton();
			this.btnConnect = new System.Windows.Forms.Button();
			this.rbCamera = new System.Windows.Forms.RadioButton();
			this.licensePanel = new Neurotec.Samples.LicensePanel();
			this.surveillanceView = new Neurotec.Samples.SurveillanceView();
			this.btnRefresh = new System.Windows.Forms.Button();
			this.panel1.SuspendLayout();
			this.gbSource.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnStopsurveillance
			// 
			this.btnStopsurveillance.Enabled = false;
			this.btnStopsurveillance.Location = new System.Drawing.Point(369, 173);
			this.btnStopsurveillance.Name = "btnStopsurveillance";
			this.btnStopsurveillance.Size = new System.Drawing.Size(80, 23);
			this.btnStopsurveillance.TabIndex = 10;
			this.btnStopsurveillance.Text = "Stop";
			this.btnStopsurveillance.UseVisualStyleBackColor = true;
			this.btnStopsurveillance.Click += new System.EventHandler(this.StopSurveillanceClick);
			// 
			// btnStartSurveillance
			// 
			this.btnStartSurveillance.Location = new System.Drawing.Point(283, 173);
			this.btnStartSurveillance.Name = "btnStartSurveillance";
			this.btnStartSurveillance.Size = new System.Drawing.Size(80, 23);
			this.btnStartSurveillance.TabIndex = 9;
			this.btnStartSurveillance.Text = "Start";
			this.btnStartSurveillance.UseVisualStyleBackColor = true;
			this.btnStartSurveillance.Click += new System.EventHandler(this.StartSurveillanceClick);
			// 
			// lbStatus
			// 
			this.lbStatus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.lbStatus.AutoSize = true;
			this.lbStatus.Location = new System.Drawing.Point(0, 387);
			this.lbStatus.Name = "lbStatus";
			this.lbStatus.Size = new System.Drawing.Size(38, 13);
			this.lbStatus.TabIndex = 12;
			this.lbStatus.Text = "Ready";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(6, 178);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(91, 13);
			this.label1.TabIndex = 1;
			this.label1.Text = "Subjects Counter:";
			// 
			// panel1
			// 
			this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.panel1.Controls.Add(this.lbSubjectCount);
			this.panel1.Location = new System.Drawing.Point(103, 173);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(46, 20);
			this.panel1.TabIndex = 2;
			// 
			// lbSubjectCount
			// 
			this.lbSubjectCount.AutoSize = true;
			this.lbSubjectCount.Location = new System.Drawing.Point(3, 3);
			this.lbSubjectCount.Name = "lbSubjectCount";
			this.lbSubjectCount.Size = new System.Drawing.Size(13, 13);
			this.lbSubjectCount.TabIndex = 0;
			this.lbSubjectCount.Text = "0";
			// 
			// gbSource
			// 
			this.gbSource.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.gbSource.Controls.Add(this.btnRefresh);
			this.gbSource.Controls.Add(this.txtVideo);
			this.gbSource.Controls.Add(this.btnDisconnect);
			this.gbSource.Controls.Add(this.cbCameras);
			this.gbSource.Controls.Add(this.rbVideo);
			this.gbSource.Controls.Add(this.btnConnect);
			this.gbSource.Controls.Add(this.rbCamera);
			this.gbSource.Location = new System.Drawing.Point(3, 56);
			this.gbSource.Name = "gbSource";
			this.gbSource.Size = new System.Drawing.Size(456, 104);
			this.gbSource.TabIndex = 23;
			this.gbSource.TabStop = false;
			this.gbSource.Text = "Source";
			// 
			// txtVideo
			// 
			this.txtVideo.BackColor = System.Drawing.SystemColors.Window;
			this.txtVideo.Enabled = false;
			this.txtVideo.Location = new System.Drawing.Point(92, 75);
			this.txtVideo.Name = "txtVideo";
			this.txtVideo.Size = new System.Drawing.Size(354, 20);
			this.txtVideo.TabIndex = 5;
			this.txtVideo.Click += new System.EventHandler(this.VideoClick);
			// 
			// btnDisconnect
			// 
			this.btnDisconnect.Enabled = false;
			this.btnDisconnect.Location = new System.Drawing.Point(264, 46);
			this.btnDisconnect.Name = "btnDisconnect";
			this.btnDisconnect.Size = new System.Drawing.Size(80, 23);
			this.btnDisconnect.TabIndex = 10;
			this.btnDisconnect.Text = "Disconnect";
			this.btnDisconnect.UseVisualStyleBackColor = true;
			this.btnDisconnect.Click += new System.EventHandler(this.DisconnectClick);
			// 
			// cbCameras
			// 
			this.cbCameras.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbCameras.FormattingEnabled = true;
			this.cbCameras.Location = new System.Drawing.Point(92, 19);
			this.cbCameras.Name = "cbCameras";
			this.cbCameras.Size = new System.Drawing.Size(354, 21);
			this.cbCameras.TabIndex = 3;
			this.cbCameras.SelectedIndexChanged += new System.EventHandler(this.CamerasSelectedIndexChanged);
			// 
			// rbVideo
			// 
			this.rbVideo.AutoSize = true;
			this.rbVideo.Location = new System.Drawing.Point(6, 76);
			this.rbVideo.Name = "rbVideo";
			this.rbVideo.Size = new System.Drawing.Size(52, 17);
			this.rbVideo.TabIndex = 2;
			this.rbVideo.TabStop = true;
			this.rbVideo.Text = "Video";
			this.rbVideo.UseVisualStyleBackColor = true;
			this.rbVideo.Click += new System.EventHandler(this.RadioButtonCheckedChanged);
			// 
			// btnConnect
			// 
			this.btnConnect.Location = new System.Drawing.Point(178, 46);
			this.btnConnect.Name = "btnConnect";
			this.btnConnect.Size = new System.Drawing.Size(80, 23);
			this.btnConnect.TabIndex = 9;
			this.btnConnect.Text = "Connect";
			this.btnConnect.UseVisualStyleBackColor = true;
			this.btnConnect.Click += new System.EventHandler(this.ConnectClick);
			// 
			// rbCamera
			// 
			this.rbCamera.AutoSize = true;
			this.rbCamera.Checked = true;
			this.rbCamera.Location = new System.Drawing.Point(6, 20);
			this.rbCamera.Name = "rbCamera";
			this.rbCamera.Size = new System.Drawing.Size(61, 17);
			this.rbCamera.TabIndex = 0;
			this.rbCamera.TabStop = true;
			this.rbCamera.Text = "Camera";
			this.rbCamera.UseVisualStyleBackColor = true;
			this.rbCamera.Click += new System.EventHandler(this.RadioButtonCheckedChanged);
			// 
			// licensePanel
			// 
			this.licensePanel.Dock = System.Windows.Forms.DockStyle.Top;
			this.licensePanel.Location = new System.Drawing.Point(0, 0);
			this.licensePanel.Name = "licensePanel";
			this.licensePanel.OptionalComponents = "";
			this.licensePanel.RequiredComponents = "Surveillance";
			this.licensePanel.Size = new System.Drawing.Size(464, 50);
			this.licensePanel.TabIndex = 14;
			// 
			// surveillanceView
			// 
			this.surveillanceView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.surveillanceView.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.surveillanceView.DrawZones = false;
			this.surveillanceView.Face = null;
			this.surveillanceView.FaceIds = null;
			this.surveillanceView.Location = new System.Drawing.Point(3, 202);
			this.surveillanceView.Name = "surveillanceView";
			this.surveillanceView.Size = new System.Drawing.Size(456, 182);
			this.surveillanceView.TabIndex = 11;
			this.surveillanceView.ZonePoints = ((System.Collections.Generic.List<System.Drawing.Point>)(resources.GetObject("surveillanceView.ZonePoints")));
			this.surveillanceView.ZoneType = Neurotec.Surveillance.NSurveillanceZoneType.Patch;
			// 
			// btnRefresh
			// 
			this.btnRefresh.Location = new System.Drawing.Point(92, 46);
			this.btnRefresh.Name = "btnRefresh";
			this.btnRefresh.Size = new System.Drawing.Size(80, 23);
			this.btnRefresh.TabIndex = 14;
			this.btnRefresh.Text = "Refresh";
			this.btnRefresh.UseVisualStyleBackColor = true;
			this.btnRefresh.Click += new System.EventHandler(this.RefreshClick);
			// 
			// CountSubjects
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.gbSource);
			this.Controls.Add(this.btnStopsurveillance);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.btnStartSurveillance);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.licensePanel);
			this.Controls.Add(this.surveillanceView);
			this.Controls.Add(this.lbStatus);
			this.Name = "CountSubjects";
			this.Size = new System.Drawing.Size(464, 400);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.gbSource.ResumeLayout(false);
			this.gbSource.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion

		private LicensePanel licensePanel;
		private System.Windows.Forms.Button btnStopsurveillance;
		private System.Windows.Forms.Button btnStartSurveillance;
		private SurveillanceView surveillanceView;
		private System.Windows.Forms.Label lbStatus;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label lbSubjectCount;
		private System.Windows.Forms.OpenFileDialog openFileDialog;
		private System.Windows.Forms.GroupBox gbSource;
		private System.Windows.Forms.TextBox txtVideo;
		private System.Windows.Forms.ComboBox cbCameras;
		private System.Windows.Forms.RadioButton rbVideo;
		private System.Windows.Forms.RadioButton rbCamera;
		private System.Windows.Forms.Button btnDisconnect;
		private System.Windows.Forms.Button btnConnect;
		private System.Windows.Forms.Button btnRefresh;
	}
}

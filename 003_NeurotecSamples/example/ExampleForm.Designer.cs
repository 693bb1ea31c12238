namespace Neurotec.Samples
{
	partial class ExampleForm
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			this.countSubjects = new Neurotec.Samples.CountSubjects();
			this.SuspendLayout();
			// 
			// countSubjects
			// 
			this.countSubjects.Dock = System.Windows.Forms.DockStyle.Fill;
			this.countSubjects.Location = new System.Drawing.Point(0, 0);
			this.countSubjects.Name = "countSubjects";
			this.countSubjects.Size = new System.Drawing.Size(640, 560);
			this.countSubjects.TabIndex = 0;
			// 
			// ExampleForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(640, 560);
			this.Controls.Add(this.countSubjects);
			this.Name = "ExampleForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Count Subjects (C#)";
			this.Load += new System.EventHandler(this.ExampleFormLoad);
			this.Shown += new System.EventHandler(this.ExampleFormShown);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ExampleFormClosing);
			this.ResumeLayout(false);
		}

		#endregion

		private Neurotec.Samples.CountSubjects countSubjects;
	}
}

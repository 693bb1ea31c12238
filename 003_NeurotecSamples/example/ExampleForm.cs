using System;
using System.Windows.Forms;
using Neurotec.Surveillance;

namespace Neurotec.Samples
{
	/// <summary>
	/// Hosts the Count Subjects control as the 001 main window hosts its tabs: one engine, its
	/// running state handed to the control, the control opened when shown and closed on close.
	/// </summary>
	public partial class ExampleForm : Form
	{
		private NSurveillance _surveillance;

		public ExampleForm()
		{
			InitializeComponent();
		}

		private void OnSurveillanceIsRunningChanged(object sender, EventArgs e)
		{
			if (InvokeRequired)
			{
				Invoke(new EventHandler<EventArgs>(OnSurveillanceIsRunningChanged), sender, e);
				return;
			}
			countSubjects.SurveillanceIsRunningChanged(_surveillance.IsRunning);
		}

		private void ExampleFormLoad(object sender, EventArgs e)
		{
			_surveillance = new NSurveillance();
			_surveillance.IsRunningChanged += OnSurveillanceIsRunningChanged;
			countSubjects.Surveillance = _surveillance;
		}

		private void ExampleFormShown(object sender, EventArgs e)
		{
			countSubjects.OnTabOpening();
		}

		private void ExampleFormClosing(object sender, FormClosingEventArgs e)
		{
			countSubjects.OnTabClosing();
			_surveillance.Dispose();
		}
	}
}

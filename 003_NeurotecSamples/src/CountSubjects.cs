/*
 * Lets the user pick a camera or a video file as a face-tracking source, starts and stops an
 * NSurveillance engine, and counts subjects as they appear. The host must assign Surveillance
 * before the tab opens, because OnTabOpening and the camera list read it, and the setter moves the
 * device-list handler onto the new engine. Engine events enter through ForwardSurveillanceEvent,
 * which wraps each one in SurveillanceEventData and posts it with BeginInvoke to the On* handlers
 * on the UI thread. Those handlers update the view and the counter. The public
 * SurveillanceIsRunningChanged switches the controls and resets or clears state on each start and
 * stop.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;

using Neurotec.Biometrics;
using Neurotec.Biometrics.Gui;
using Neurotec.Devices;
using Neurotec.Media;
using Neurotec.Licensing;
using Neurotec.Gui;
using Neurotec.Surveillance;

namespace Neurotec.Samples
{
	public partial class CountSubjects : UserControl, ISurveillanceTab
	{
		#region Private Fields

		private NSurveillance _surveillance;

		/// <summary>
		/// Counts subjects since the last start. It only goes up on SubjectAppeared and is not
		/// lowered when a subject disappears.
		/// </summary>
		private int _subjectCount;

		#endregion

		#region Private properties

		private int SubjectCount
		{
			get
			{
				return _subjectCount;
			}

			// Writes to a label, so it must run on the UI thread; OnSubjectAppeared reaches it
			// through BeginInvoke.
			set
			{
				_subjectCount = value;
				lbSubjectCount.Text = value.ToString();
			}
		}

		#endregion

		#region Public constructor

		public CountSubjects()
		{
			InitializeComponent();
		}

		#endregion

		#region Private methods

		private void OpenVideo()
		{
			if (openFileDialog.ShowDialog() != DialogResult.OK)
				return;

			txtVideo.Text = openFileDialog.FileName;
		}

		/// <summary>
		/// Rebuilds the combo from the engine's device manager and selects the first entry. The
		/// Disconnect state is set in finally, so it is updated even if enumeration throws. With an
		/// empty list SelectedItem is null and the button keeps its previous state.
		/// </summary>
		private void RefreshCamerasList()
		{
			cbCameras.BeginUpdate();
			try
			{
				cbCameras.Items.Clear();
				foreach (NDevice device in Surveillance.DeviceManager.Devices)
				{
					cbCameras.Items.Add(device);
				}
				if (cbCameras.Items.Count > 0) cbCameras.SelectedIndex = 0;
			}
			finally
			{
				cbCameras.EndUpdate();
				NDevice device = cbCameras.SelectedItem as NDevice;
				if (device != null)
				{
					btnDisconnect.Enabled = device.IsDisconnectable;
				}
			}
		}

		/// <summary>
		/// Adds at most one source, chosen by the checked radio button. A missing camera or file
		/// only shows an error and leaves Sources as it was, so StartSurveillanceClick then skips
		/// Start.
		/// </summary>
		private void SetSurveillanceData()
		{
			NSurveillanceSource source = null;

			if (rbCamera.Checked)
			{
				// The combo holds NDevice items; only those that are NCamera can become a source.
				NCamera camera = cbCameras.SelectedItem as NCamera;
				if (camera != null)
				{
					source = new NSurveillanceSource(NSurveillanceTrackingType.Faces, camera);
				}
				else
				{
					Utilities.ShowError("Failed to create surveillance source using specified camera");
				}
			} 
			else if (rbVideo.Checked) 
			{
				string path = txtVideo.Text;
				if (File.Exists(path))
				{
					NMediaReader mediaReader = new NMediaReader(path, NMediaType.Video, false);
					source = new NSurveillanceSource(NSurveillanceTrackingType.Faces, mediaReader);
				}
				else
				{
					Utilities.ShowError("Failed to create surveillance source using specified file path");
				}
			}

			if (source != null)
			{
				Surveillance.Sources.Add(source);
			}
		}

		private void StopSurveillance()
		{
			try
			{
				Surveillance.Stop();
			}
			catch (Exception ex)
			{
				Utilities.ShowError(ex);
			}
		}

		private bool IsSelectedDeviceDisconnectable()
		{
			NDevice device = cbCameras.SelectedItem as NDevice;
			return device != null && device.IsDisconnectable;
		}

		#endregion

		#region ISurveillanceTab methods

		/// <summary>
		/// Each call adds the handlers again; delegates do not drop duplicates, so this must pair
		/// with OnTabClosing or every event would be forwarded twice.
		/// </summary>
		public void OnTabOpening()
		{
			RefreshCamerasList();
			Surveillance.ImageCaptured += ForwardSurveillanceEvent;
			Surveillance.SubjectAppeared += ForwardSurveillanceEvent;
			Surveillance.SubjectTrack += ForwardSurveillanceEvent;
			Surveillance.SubjectDisappeared += ForwardSurveillanceEvent;
		}

		public void OnTabClosing()
		{
			if (Surveillance.IsRunning)
			{
				StopSurveillance();
			}
			Surveillance.ImageCaptured -= ForwardSurveillanceEvent;
			Surveillance.SubjectAppeared -= ForwardSurveillanceEvent;
			Surveillance.SubjectTrack -= ForwardSurveillanceEvent;
			Surveillance.SubjectDisappeared -= ForwardSurveillanceEvent;
		}

		#endregion


		public NSurveillance Surveillance
		{
			get
			{
				return _surveillance;
			}
			set
			{
				// Only the old value is null-checked; the new value is dereferenced at once, so it
				// must not be null.
				if (_surveillance != null) _surveillance.DeviceManager.Devices.CollectionChanged -= OnDevicesCollectionChanged;
				_surveillance = value;
				_surveillance.DeviceManager.Devices.CollectionChanged += OnDevicesCollectionChanged;
			}
		}

		#region Events

		public void SurveillanceIsRunningChanged(bool isRunning)
		{
			lbStatus.Text = string.Format("Surveillance status: {0}", isRunning ? "Running." : "Finished.");

			btnStartSurveillance.Enabled = !isRunning;
			btnStopsurveillance.Enabled = isRunning;

			rbCamera.Enabled = !isRunning;
			// Controls for a source are enabled only while idle and only for the checked source.
			cbCameras.Enabled = rbCamera.Checked && !isRunning;
			rbVideo.Enabled = !isRunning;
			txtVideo.Enabled = rbVideo.Checked && !isRunning;
			btnConnect.Enabled = rbCamera.Checked && !isRunning;
			btnDisconnect.Enabled = rbCamera.Checked && !isRunning && IsSelectedDeviceDisconnectable();
			btnRefresh.Enabled = rbCamera.Checked && !isRunning;

			// A start resets the counter to 0. A stop clears the drawn subjects and the sources,
			// so the next start builds a fresh source in SetSurveillanceData.
			if (isRunning)
			{
				SubjectCount = 0;
			}
			else
			{
				surveillanceView.ClearSubjects();
				Surveillance.Sources.Clear();
			}
		}

		/// <summary>
		/// Wired to Click on both buttons and sets both Checked states by hand. Choosing Video
		/// opens the file dialog at once.
		/// </summary>
		private void RadioButtonCheckedChanged(object sender, EventArgs e)
		{
			bool isCamera = sender == rbCamera;
			rbCamera.Checked = isCamera;
			cbCameras.Enabled = isCamera;
			btnConnect.Enabled = isCamera;
			btnRefresh.Enabled = isCamera;
			rbVideo.Checked = !isCamera;
			txtVideo.Enabled = !isCamera;
			btnDisconnect.Enabled = isCamera && IsSelectedDeviceDisconnectable();

			if (!isCamera)
			{
				OpenVideo();
			}
		}

		private void VideoClick(object sender, EventArgs e)
		{
			btnStartSurveillance.Focus(); //otherwise "Select Video" control gets focus and this method is called infinitely
			OpenVideo();
		}

		private void StartSurveillanceClick(object sender, EventArgs e)
		{
			try
			{
				surveillanceView.ClearSubjects();
				SetSurveillanceData();

				if (Surveillance.Sources.Count > 0)
				{
					Surveillance.Start();
				}
			}
			catch (Exception ex)
			{
				Utilities.ShowError(ex);
			}
		}

		private void StopSurveillanceClick(object sender, EventArgs e)
		{
			StopSurveillance();
		}

		private void ConnectClick(object sender, EventArgs e)
		{
			using (ConnectToDeviceForm form = new ConnectToDeviceForm())
			{
				if (form.ShowDialog() != DialogResult.OK) return;

				try
				{
					NDevice device = Surveillance.DeviceManager.ConnectToDevice(form.SelectedPlugin, form.Parameters);
					RefreshCamerasList();
					// Selects the new device if the refreshed list has it; otherwise the first
					// entry set by RefreshCamerasList stays selected.
					if (cbCameras.Items.Contains(device)) cbCameras.SelectedItem = device;
				}
				catch (Exception ex)
				{
					Utilities.ShowError(ex);
				}
			}
		}

		private void DisconnectClick(object sender, EventArgs e)
		{
			NDevice device = cbCameras.SelectedItem as NDevice;
			if (device != null && device.IsDisconnectable)
			{
				try
				{
					Surveillance.DeviceManager.DisconnectFromDevice(device);
					RefreshCamerasList();
				}
				catch (Exception ex)
				{
					Utilities.ShowError(ex);
				}
			}
		}

		private void RefreshClick(object sender, EventArgs e)
		{
			// RefreshCamerasList resets the selection to index 0, so the old item is saved here
			// and restored if it is still listed.
			object device = cbCameras.SelectedItem;
			RefreshCamerasList();
			if (device != null && cbCameras.Items.Contains(device)) cbCameras.SelectedItem = device;
		}

		private void CamerasSelectedIndexChanged(object sender, EventArgs e)
		{
			btnDisconnect.Enabled = IsSelectedDeviceDisconnectable();
		}

		private void OnDevicesCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
		{
			RefreshCamerasList();
		}

		#endregion

		private void OnImageCaptured(SurveillanceEventData e)
		{			
			surveillanceView.SetFrame(e.Image, e.TimeStamp);
			// Clears the image reference after handing the frame to the view, then disposes the
			// event data.
			e.Image = null;
			e.Dispose();
		}

		private void OnSubjectAppeared(SurveillanceEventData e)
		{
			// TraceIndex is the key that GetSubject and RemoveSubject later use for this subject.
			Subject subject = new Subject { Id = e.TraceIndex };
			subject.Rectangle = e.Rectangle;
			subject.LastUpdate = e.TimeStamp;
			surveillanceView.AddSubject(subject);
			SubjectCount++;
		}

		private void OnSubjectTrack(SurveillanceEventData e)
		{
			Subject subject = surveillanceView.GetSubject(e.TraceIndex);
			// Applies only updates from newer frames: a subject at frame 12 ignores updates for
			// frames 10 or 12.
			if (subject != null && subject.FrameIndex < e.FrameIndex)
			{
				subject.Rectangle = e.Rectangle;
				subject.LastUpdate = e.TimeStamp;
				subject.FrameIndex = e.FrameIndex;
			}
		}

		private void OnSubjectDisappeared(SurveillanceEventData e)
		{
			surveillanceView.RemoveSubject(e.TraceIndex);
		}

		/// <summary>
		/// Runs on the thread that raises the event. It builds the event data there and queues the
		/// matching handler with BeginInvoke; unknown event types are dropped.
		/// </summary>
		private void ForwardSurveillanceEvent(object sender, NSurveillanceEventArgs e)
		{
			try
			{
				Action<SurveillanceEventData> action = null;

				switch (e.EventType)
				{
					case NSurveillanceEventType.ImageCaptured:
						action = OnImageCaptured;
						break;

					case NSurveillanceEventType.SubjectAppeared:
						action = OnSubjectAppeared;
						break;

					case NSurveillanceEventType.SubjectTrack:
						action = OnSubjectTrack;
						break;

					case NSurveillanceEventType.SubjectDisappeared:
						action = OnSubjectDisappeared;
						break;
				}

				if (action != null)
				{
					SurveillanceEventData eventData = new SurveillanceEventData(e);
					BeginInvoke(action, eventData);
				}
			}
			catch (Exception ex)
			{
				// The error message is also posted to the UI thread; after that the engine is
				// stopped if it is still running.
				BeginInvoke(new Action<Exception>(Utilities.ShowError), ex);
				if (Surveillance.IsRunning)
				{
					StopSurveillance();
				}
			}
		}
	}
}

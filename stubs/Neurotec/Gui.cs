// Stand-in for the SDK's WinForms parts the samples use: Neurotec.Biometrics.Gui.NFaceView,
// Neurotec.Gui (ConnectToDeviceForm, LongActionDialog) and the samples' shared LicensePanel.
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Neurotec.Devices;

namespace Neurotec.Biometrics.Gui
{
	public enum NViewImage
	{
		Original = 0,
		Transform = 1,
	}

	/// <summary>A view of an image fitted to the control: centred and scaled by Zoom.</summary>
	public class NFaceView : Control
	{
		private Size imageSize = new Size(1, 1);

		public NFaceView()
		{
			DoubleBuffered = true;
			Zoom = 1;
			FaceRectangleColor = Color.Lime;
			FaceRectangleWidth = 2;
		}

		public NFace Face { get; set; }

		public string[] FaceIds { get; set; }

		public Color FaceRectangleColor { get; set; }

		public int FaceRectangleWidth { get; set; }

		public BorderStyle BorderStyle { get; set; }

		public float Zoom { get; private set; }

		/// <summary>Takes the size of the image shown and fits the zoom to it.</summary>
		protected void DataChanged(int width, int height)
		{
			imageSize = new Size(Math.Max(1, width), Math.Max(1, height));
			FitZoom();
			Invalidate();
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			FitZoom();
		}

		private void FitZoom()
		{
			float zoom = Math.Min(Width / (float)imageSize.Width, Height / (float)imageSize.Height);
			Zoom = zoom > 0 ? zoom : 1;
		}

		/// <summary>Image coordinates to control coordinates: the image centred and scaled by Zoom.</summary>
		protected void PrepareGraphics(Graphics g, NViewImage image)
		{
			g.TranslateTransform(Width / 2f, Height / 2f);
			g.ScaleTransform(Zoom, Zoom);
			g.TranslateTransform(-imageSize.Width / 2f, -imageSize.Height / 2f);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (BorderStyle == BorderStyle.Fixed3D) ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle);
		}
	}
}

namespace Neurotec.Gui
{
	/// <summary>Asks for a device plugin and the parameters of the device to connect.</summary>
	public class ConnectToDeviceForm : Form
	{
		private readonly ComboBox plugins = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Left = 100, Top = 12, Width = 260 };
		private readonly TextBox parameters = new TextBox { Left = 100, Top = 42, Width = 260 };

		public ConnectToDeviceForm()
		{
			Text = "Connect to device";
			ClientSize = new Size(372, 110);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			plugins.Items.AddRange(NDeviceManager.AllPlugins);
			plugins.SelectedIndex = 0;
			var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 204, Top = 76 };
			var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 285, Top = 76 };
			Controls.AddRange(new Control[]
			{
				new Label { Text = "Plugin:", Left = 12, Top = 15, AutoSize = true }, plugins,
				new Label { Text = "Frame file:", Left = 12, Top = 45, AutoSize = true }, parameters, ok, cancel
			});
			AcceptButton = ok;
			CancelButton = cancel;
		}

		public NPlugin SelectedPlugin
		{
			get { return (NPlugin)plugins.SelectedItem; }
		}

		/// <summary>The parameters: the file whose frames the camera shows.</summary>
		public string Parameters
		{
			get { return parameters.Text; }
			set { parameters.Text = value; }
		}
	}

	public static class LongActionDialog
	{
		/// <summary>Runs the action with the arguments and returns its result; its exception is rethrown.</summary>
		public static object ShowDialog(IWin32Window owner, string text, Delegate action, params object[] args)
		{
			Cursor previous = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			try
			{
				return action.DynamicInvoke(args);
			}
			catch (TargetInvocationException ex)
			{
				throw ex.InnerException;
			}
			finally
			{
				Cursor.Current = previous;
			}
		}
	}
}

namespace Neurotec.Samples
{
	/// <summary>Shows the licence state of the components; the licence server stand-in grants none.</summary>
	public class LicensePanel : UserControl
	{
		private readonly Label label = new Label { Dock = DockStyle.Fill, ForeColor = Color.Red, TextAlign = ContentAlignment.MiddleLeft };
		private string required = string.Empty;

		public LicensePanel()
		{
			Controls.Add(label);
		}

		public string OptionalComponents { get; set; }

		public string RequiredComponents
		{
			get { return required; }
			set
			{
				required = value ?? string.Empty;
				label.Text = required.Length == 0 ? string.Empty : "Required components not activated: " + required;
			}
		}
	}
}

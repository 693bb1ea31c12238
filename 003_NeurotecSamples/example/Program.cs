/*
 * Obtains the Surveillance licence from "/local" and runs ExampleForm only if that succeeds; a
 * failure or exception is shown in a message box instead.
 */
using System;
using System.Windows.Forms;
using Neurotec.Licensing;

namespace Neurotec.Samples
{
	internal static class Program
	{
		private const string Component = "Surveillance";

		/// <summary>
		/// As the samples do, the control is shown only when the Surveillance licence is obtained.
		/// </summary>
		[STAThread]
		private static void Main()
		{
			try
			{
				if (!NLicense.ObtainComponents("/local", 5000, Component))
				{
					MessageBox.Show("Failed to obtained Surveillance license. Closing application.", "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return;
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.ToString(), "Error:", MessageBoxButtons.OK, MessageBoxIcon.Error);
				return;
			}

			try
			{
				Application.EnableVisualStyles();
				Application.SetCompatibleTextRenderingDefault(false);
				Application.Run(new ExampleForm());
			}
			finally
			{
				// This runs only after ObtainComponents has succeeded, because both failure paths
				// return before this try block.
				NLicense.ReleaseComponents(Component);
			}
		}
	}
}

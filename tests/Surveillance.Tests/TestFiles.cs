using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Surveillance.Tests
{
	/// <summary>Files the tests write into a fresh temporary directory.</summary>
	internal sealed class TestFiles : IDisposable
	{
		public TestFiles()
		{
			Directory = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "surveillance-tests-" + Guid.NewGuid().ToString("N"));
			System.IO.Directory.CreateDirectory(Directory);
		}

		public string Directory { get; private set; }

		public string Path(string name)
		{
			return System.IO.Path.Combine(Directory, name);
		}

		/// <summary>A single-frame image of the given size on a white background.</summary>
		public string Image(string name, int width, int height)
		{
			using (var bitmap = new Bitmap(width, height))
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.Clear(Color.White);
				bitmap.Save(Path(name), ImageFormat.Png);
			}
			return Path(name);
		}

		public string Text(string name, string content)
		{
			File.WriteAllText(Path(name), content);
			return Path(name);
		}

		public void Dispose()
		{
			try { System.IO.Directory.Delete(Directory, true); } catch (IOException) { }
		}
	}
}

// Engine stand-in: detection, templates and matching, computed from the frames. Pixels that
// differ from the frame's top-left pixel by more than a threshold are foreground; each
// 4-connected foreground region of at least MinimalArea pixels is a subject.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Runtime.InteropServices;

namespace Neurotec.Engine
{
	/// <summary>A frame's pixels, 3 bytes (B, G, R) a pixel.</summary>
	internal sealed class Pixels
	{
		public Pixels(Bitmap bitmap)
		{
			Width = bitmap.Width;
			Height = bitmap.Height;
			Data = new byte[Width * Height * 3];
			lock (bitmap)
			{
				BitmapData data = bitmap.LockBits(new Rectangle(0, 0, Width, Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
				for (int y = 0; y < Height; y++) Marshal.Copy(data.Scan0 + y * data.Stride, Data, y * Width * 3, Width * 3);
				bitmap.UnlockBits(data);
			}
		}

		public int Width { get; private set; }
		public int Height { get; private set; }
		public byte[] Data { get; private set; }
	}

	internal sealed class Region
	{
		public Rectangle Bounds;
		public int Area;
		public byte[] Template;
		public int Red, Green, Blue;

		public Point Centre
		{
			get { return new Point(Bounds.X + Bounds.Width / 2, Bounds.Y + Bounds.Height / 2); }
		}
	}

	internal static class Detector
	{
		public const int MinimalArea = 16;
		private const int Grid = 8;

		/// <summary>Colour distance from the background (top-left pixel) above which a pixel is foreground.</summary>
		public static int Threshold(double sensitivity)
		{
			return (int)Math.Round(255 * (1 - Math.Max(0, Math.Min(1, sensitivity))) / 2);
		}

		public static List<Region> Detect(Pixels frame, int threshold)
		{
			int w = frame.Width, h = frame.Height;
			byte[] d = frame.Data;
			var foreground = new bool[w * h];
			for (int i = 0; i < w * h; i++)
			{
				int diff = Math.Max(Math.Abs(d[3 * i] - d[0]), Math.Max(Math.Abs(d[3 * i + 1] - d[1]), Math.Abs(d[3 * i + 2] - d[2])));
				foreground[i] = diff > threshold;
			}
			var regions = new List<Region>();
			var seen = new bool[w * h];
			var stack = new Stack<int>();
			for (int start = 0; start < w * h; start++)
			{
				if (!foreground[start] || seen[start]) continue;
				int minX = w, minY = h, maxX = 0, maxY = 0, area = 0;
				long red = 0, green = 0, blue = 0;
				seen[start] = true;
				stack.Push(start);
				while (stack.Count > 0)
				{
					int p = stack.Pop(), x = p % w, y = p / w;
					area++;
					blue += d[3 * p];
					green += d[3 * p + 1];
					red += d[3 * p + 2];
					minX = Math.Min(minX, x); maxX = Math.Max(maxX, x);
					minY = Math.Min(minY, y); maxY = Math.Max(maxY, y);
					if (x > 0) Visit(p - 1, foreground, seen, stack);
					if (x < w - 1) Visit(p + 1, foreground, seen, stack);
					if (y > 0) Visit(p - w, foreground, seen, stack);
					if (y < h - 1) Visit(p + w, foreground, seen, stack);
				}
				if (area < MinimalArea) continue;
				var region = new Region
				{
					Bounds = new Rectangle(minX, minY, maxX - minX + 1, maxY - minY + 1),
					Area = area,
					Red = (int)(red / area), Green = (int)(green / area), Blue = (int)(blue / area)
				};
				region.Template = Template(frame, region.Bounds);
				regions.Add(region);
			}
			return regions;
		}

		private static void Visit(int p, bool[] foreground, bool[] seen, Stack<int> stack)
		{
			if (!foreground[p] || seen[p]) return;
			seen[p] = true;
			stack.Push(p);
		}

		/// <summary>The mean colour of each cell of an 8 x 8 grid over the rectangle: 192 bytes.</summary>
		public static byte[] Template(Pixels frame, Rectangle bounds)
		{
			var template = new byte[Grid * Grid * 3];
			for (int cy = 0; cy < Grid; cy++)
			for (int cx = 0; cx < Grid; cx++)
			{
				int x0 = bounds.X + cx * bounds.Width / Grid, x1 = Math.Max(x0 + 1, bounds.X + (cx + 1) * bounds.Width / Grid);
				int y0 = bounds.Y + cy * bounds.Height / Grid, y1 = Math.Max(y0 + 1, bounds.Y + (cy + 1) * bounds.Height / Grid);
				var sum = new long[3];
				int n = 0;
				for (int y = y0; y < y1; y++)
				for (int x = x0; x < x1; x++, n++)
				for (int c = 0; c < 3; c++) sum[c] += frame.Data[3 * (y * frame.Width + x) + c];
				for (int c = 0; c < 3; c++) template[3 * (cy * Grid + cx) + c] = (byte)(sum[c] / n);
			}
			return template;
		}

		/// <summary>0 to 100: 100 for equal templates, 0 at a root mean square difference of 64 or more.</summary>
		public static int Score(byte[] a, byte[] b)
		{
			if (a == null || b == null || a.Length != b.Length || a.Length == 0) return 0;
			double sum = 0;
			for (int i = 0; i < a.Length; i++) sum += (a[i] - b[i]) * (a[i] - b[i]);
			return (int)Math.Round(100 * Math.Max(0, 1 - Math.Sqrt(sum / a.Length) / 64));
		}

		/// <summary>Watch-list templates scoring at least the threshold, best first, at most count of them.</summary>
		public static List<MatchObj> Match(byte[] template, IEnumerable<KeyValuePair<string, byte[]>> watchList, int threshold, int count)
		{
			return watchList.Select(x => new MatchObj(x.Key, Score(template, x.Value)))
				.Where(x => x.Score >= threshold).OrderByDescending(x => x.Score).Take(Math.Max(0, count)).ToList();
		}

		/// <summary>The template and attributes of the largest subject of a still image, or null when it has none.</summary>
		public static Region Largest(Bitmap image, double sensitivity)
		{
			using (Bitmap copy = ImageObj.Copy(image))
			{
				return Detect(new Pixels(copy), Threshold(sensitivity)).OrderByDescending(x => x.Area).FirstOrDefault();
			}
		}
	}
}

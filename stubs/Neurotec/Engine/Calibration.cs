// Engine stand-in: camera calibration. A pinhole camera at InstallationHeight above the ground
// plane (z = 0), looking along +y, tilted down by Tilt and rolled by Roll (degrees), with a
// horizontal field of view; Calibrate searches the parameter ranges for the camera that best
// explains the measured segments.
using System;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;

namespace Neurotec.Engine
{
	/// <summary>A measured segment: two image points and its real length (ground length or height).</summary>
	internal struct Segment
	{
		public Point First;
		public Point Second;
		public double Length;

		public static Segment[] Read(IntPtr array, int count)
		{
			int size = Marshal.SizeOf(typeof(Segment));
			return Enumerable.Range(0, count).Select(i => (Segment)Marshal.PtrToStructure(array + i * size, typeof(Segment))).ToArray();
		}
	}

	/// <summary>Search ranges and steps, in the order of the native struct.</summary>
	internal sealed class CalibrationParams
	{
		public const int FieldCount = 11;
		public double MinHeight = 1, MaxHeight = 10, HeightStep = 0.5;
		public double MinTilt = 0, MaxTilt = 60, TiltStep = 1;
		public double MinRoll = -5, MaxRoll = 5;
		public double MinFieldOfView = 30, MaxFieldOfView = 90, FieldOfViewStep = 2;

		public const double RollStep = 1;

		public static CalibrationParams Default
		{
			get { return new CalibrationParams(); }
		}

		public double[] ToArray()
		{
			return new[] { MinHeight, MaxHeight, HeightStep, MinTilt, MaxTilt, TiltStep, MinRoll, MaxRoll, MinFieldOfView, MaxFieldOfView, FieldOfViewStep };
		}

		public static CalibrationParams Read(IntPtr p)
		{
			var v = new double[FieldCount];
			Marshal.Copy(p, v, 0, FieldCount);
			return new CalibrationParams
			{
				MinHeight = v[0], MaxHeight = v[1], HeightStep = v[2],
				MinTilt = v[3], MaxTilt = v[4], TiltStep = v[5],
				MinRoll = v[6], MaxRoll = v[7],
				MinFieldOfView = v[8], MaxFieldOfView = v[9], FieldOfViewStep = v[10]
			};
		}
	}

	internal sealed class CalibrationObj : NativeObject
	{
		public override string WrapperTypeName
		{
			get { return "Neurotec.Surveillance.NCameraCalibration"; }
		}

		public int Width { get; set; }
		public int Height { get; set; }
		public double InstallationHeight { get; set; }
		public double Tilt { get; set; }
		public double Roll { get; set; }
		public double HorizontalFieldOfView { get; set; }

		private double Focal
		{
			get { return Width / 2.0 / Math.Tan(HorizontalFieldOfView * Math.PI / 360); }
		}

		private void Axes(out double[] forward, out double[] up)
		{
			double t = Tilt * Math.PI / 180;
			forward = new[] { 0, Math.Cos(t), -Math.Sin(t) };
			up = new[] { 0, Math.Sin(t), Math.Cos(t) };
		}

		/// <summary>Projects a world point to the image; false when it lies behind the camera.</summary>
		public bool TryProject(double x, double y, double z, out double px, out double py)
		{
			double[] forward, up;
			Axes(out forward, out up);
			double vy = y, vz = z - InstallationHeight;
			double cx = x, cy = vy * up[1] + vz * up[2], cz = vy * forward[1] + vz * forward[2];
			px = py = 0;
			if (cz <= 1e-9) return false;
			double u = Focal * cx / cz, v = -Focal * cy / cz;
			double r = Roll * Math.PI / 180;
			px = Width / 2.0 + u * Math.Cos(r) - v * Math.Sin(r);
			py = Height / 2.0 + u * Math.Sin(r) + v * Math.Cos(r);
			return true;
		}

		/// <summary>The ground point (z = 0) seen at an image point; false above the horizon.</summary>
		public bool TryGround(double px, double py, out double x, out double y)
		{
			double r = Roll * Math.PI / 180;
			double du = px - Width / 2.0, dv = py - Height / 2.0;
			double u = du * Math.Cos(r) + dv * Math.Sin(r), v = -du * Math.Sin(r) + dv * Math.Cos(r);
			double[] forward, up;
			Axes(out forward, out up);
			double f = Focal;
			double dx = u / f, dy = -v / f * up[1] + forward[1], dz = -v / f * up[2] + forward[2];
			x = y = 0;
			if (dz >= -1e-9) return false;
			double s = -InstallationHeight / dz;
			x = s * dx;
			y = s * dy;
			return true;
		}

		/// <summary>Squared relative errors of ground lengths and of heights' tops; infinite where a point is not on the ground.</summary>
		private double Error(Segment[] lengths, Segment[] heights)
		{
			double error = 0;
			foreach (Segment s in lengths)
			{
				double x1, y1, x2, y2;
				if (!TryGround(s.First.X, s.First.Y, out x1, out y1) || !TryGround(s.Second.X, s.Second.Y, out x2, out y2)) return double.PositiveInfinity;
				double d = Math.Sqrt((x1 - x2) * (x1 - x2) + (y1 - y2) * (y1 - y2));
				error += Math.Pow((d - s.Length) / s.Length, 2);
			}
			foreach (Segment s in heights)
			{
				double x, y, px, py;
				if (!TryGround(s.First.X, s.First.Y, out x, out y) || !TryProject(x, y, s.Length, out px, out py)) return double.PositiveInfinity;
				double measured = Math.Max(1, Math.Sqrt(Math.Pow(s.Second.X - s.First.X, 2) + Math.Pow(s.Second.Y - s.First.Y, 2)));
				error += (Math.Pow(px - s.Second.X, 2) + Math.Pow(py - s.Second.Y, 2)) / (measured * measured);
			}
			return error;
		}

		public static CalibrationObj Calibrate(int width, int height, Segment[] lengths, Segment[] heights, CalibrationParams p)
		{
			if (width <= 0 || height <= 0) throw new ArgumentOutOfRangeException("width", "The image size must be positive");
			if (lengths.Length + heights.Length == 0) throw new ArgumentException("Calibration needs measured lengths or heights");
			if (p.HeightStep <= 0 || p.TiltStep <= 0 || p.FieldOfViewStep <= 0) throw new ArgumentException("Calibration steps must be positive");
			var candidate = new CalibrationObj { Width = width, Height = height };
			CalibrationObj best = null;
			double bestError = double.PositiveInfinity;
			for (double h = p.MinHeight; h <= p.MaxHeight + 1e-9; h += p.HeightStep)
			for (double t = p.MinTilt; t <= p.MaxTilt + 1e-9; t += p.TiltStep)
			for (double r = p.MinRoll; r <= p.MaxRoll + 1e-9; r += CalibrationParams.RollStep)
			for (double f = p.MinFieldOfView; f <= p.MaxFieldOfView + 1e-9; f += p.FieldOfViewStep)
			{
				candidate.InstallationHeight = h;
				candidate.Tilt = t;
				candidate.Roll = r;
				candidate.HorizontalFieldOfView = f;
				double error = candidate.Error(lengths, heights);
				if (error < bestError)
				{
					bestError = error;
					best = (CalibrationObj)candidate.MemberwiseClone();
				}
			}
			if (best == null) throw new InvalidOperationException("No camera in the given ranges sees the measured segments on the ground");
			return best;
		}
	}
}

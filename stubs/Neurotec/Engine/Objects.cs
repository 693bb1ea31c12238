// Engine stand-in: the surveillance engine's objects (engine, sources, zones, media, devices).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Neurotec.Biometrics;

namespace Neurotec.Engine
{
	internal sealed class SurveillanceObj : NativeObject
	{
		public readonly List<SourceObj> Sources = new List<SourceObj>();
		public readonly DeviceManagerObj DeviceManager = new DeviceManagerObj();
		public readonly List<KeyValuePair<string, byte[]>> Templates = new List<KeyValuePair<string, byte[]>>();
		public readonly Dictionary<int, CallbackList> Events = new Dictionary<int, CallbackList>();
		public readonly CallbackList IsRunningChanged = new CallbackList();
		private readonly NativeProperties properties = new NativeProperties()
			.Define("MaxThreadCount", 1)
			.Define("Faces.MinimalInterOcularDistance", 8)
			.Define("Faces.ConfidenceThreshold", (byte)50)
			.Define("Faces.MaximalRoll", 15f)
			.Define("Faces.MaximalYaw", 15f)
			.Define("Faces.QualityThreshold", (byte)0)
			.Define("Faces.TemplateSize", NTemplateSize.Medium)
			.Define("Faces.DetermineGender", false)
			.Define("Faces.RecognizeExpression", false)
			.Define("Faces.DetectBlink", false)
			.Define("Faces.DetectMouthOpen", false)
			.Define("Faces.DetectGlasses", false)
			.Define("Faces.DetectDarkGlasses", false)
			.Define("Faces.RecognizeEmotion", false)
			.Define("Faces.DetermineAge", false)
			.Define("Matching.Threshold", 60)
			.Define("Matching.MaximalResultCount", 3)
			.Define("MotionDetection.Sensitivity", 0.5);

		public SurveillanceObj()
		{
			DeviceManager.Owner = this;
		}

		public override string WrapperTypeName
		{
			get { return "Neurotec.Surveillance.NSurveillance"; }
		}

		public override NativeProperties Properties
		{
			get { return properties; }
		}

		public CallbackList EventCallbacks(int eventType)
		{
			lock (Events)
			{
				CallbackList list;
				if (!Events.TryGetValue(eventType, out list)) Events.Add(eventType, list = new CallbackList());
				return list;
			}
		}

		public int AddSource(SourceObj source)
		{
			lock (Sources)
			{
				if (source.Owner != null) throw new InvalidOperationException("The source already belongs to an engine");
				source.Owner = this;
				Sources.Add(source);
				return Sources.Count - 1;
			}
		}

		private Worker run;

		public bool IsRunning
		{
			get { lock (Events) return run != null; }
		}

		public void Start()
		{
			var started = new Worker(this);
			lock (Events)
			{
				if (run != null) throw new InvalidOperationException("The engine is already running");
				run = started;
			}
			started.Start();
		}

		/// <summary>Asks the running worker to end; it raises IsRunningChanged when it has.</summary>
		public void Stop()
		{
			lock (Events)
			{
				if (run != null) run.Stop();
			}
		}

		public void EndRun(Worker ended)
		{
			lock (Events)
			{
				if (run == ended) run = null;
			}
		}

		public void RemoveSourceAt(int index)
		{
			lock (Sources)
			{
				Sources[index].Owner = null;
				Sources.RemoveAt(index);
			}
		}
	}

	/// <summary>Surveillance source type (Camera 1, Video 2, Unknown -1) and media states.</summary>
	internal enum SourceType { Camera = 1, Video = 2, Unknown = -1 }

	internal sealed class SourceObj : NativeObject
	{
		public readonly List<ZoneObj> Zones = new List<ZoneObj>();
		private CameraObj camera;
		private MediaReaderObj video;
		private Neurotec.Media.NMediaState state;

		public SourceObj(int trackingType)
		{
			TrackingType = trackingType;
		}

		public override string WrapperTypeName
		{
			get { return "Neurotec.Surveillance.NSurveillanceSource"; }
		}

		public int TrackingType { get; set; }

		public FormatObj CurrentFormat { get; set; }

		public Exception Error { get; set; }

		public TimeSpan Position { get; set; }

		public readonly CallbackList IsCapturingChanged = new CallbackList();

		public CameraObj Camera
		{
			get { return camera; }
			set { camera = value; video = null; CurrentFormat = null; }
		}

		public MediaReaderObj Video
		{
			get { return video; }
			set { video = value; camera = null; CurrentFormat = null; }
		}

		public FrameFile Frames
		{
			get { return camera != null ? camera.Frames : video != null ? video.Frames : null; }
		}

		public SourceType Type
		{
			get { return camera != null ? SourceType.Camera : video != null ? SourceType.Video : SourceType.Unknown; }
		}

		public Neurotec.Media.NMediaState State
		{
			get { return state; }
			set
			{
				if (state == value) return;
				state = value;
				OnPropertyChanged("State");
				IsCapturingChanged.Invoke(this);
			}
		}

		/// <summary>A source offers the one format of its frames.</summary>
		public FormatObj[] GetFormats()
		{
			FrameFile frames = Frames;
			if (frames == null) return new FormatObj[0];
			return new[] { frames.Format };
		}

		public override string ToString()
		{
			return camera != null ? camera.ToString() : video != null ? video.ToString() : "Source";
		}
	}

	internal sealed class ZoneObj : NativeObject
	{
		public readonly List<Point> Points = new List<Point>();
		private int type = 2;

		public override string WrapperTypeName
		{
			get { return "Neurotec.Surveillance.NSurveillanceZone"; }
		}

		public string Id { get; set; }

		/// <summary>Tripwire (1) or Patch (2).</summary>
		public int Type
		{
			get { return type; }
			set
			{
				if (value != 1 && value != 2) throw new ArgumentOutOfRangeException("value", "Zone type must be Tripwire or Patch");
				type = value;
			}
		}

		public override string ToString()
		{
			return Id ?? "Zone";
		}
	}

	/// <summary>The frames of a video or stand-in camera file: a multi-frame GIF or TIFF, or one image.</summary>
	internal sealed class FrameFile
	{
		private List<KeyValuePair<Bitmap, int>> frames;
		private FormatObj format;

		public FrameFile(string fileName)
		{
			FileName = fileName;
		}

		public string FileName { get; private set; }

		/// <summary>Each frame with its delay in milliseconds (GIF delays, else 100 ms).</summary>
		public List<KeyValuePair<Bitmap, int>> Frames
		{
			get
			{
				lock (this) return frames ?? (frames = Load(FileName));
			}
		}

		public FormatObj Format
		{
			get
			{
				lock (this)
				{
					if (format == null)
					{
						var all = Frames;
						double delay = all.Average(x => x.Value);
						format = new FormatObj(all[0].Key.Width, all[0].Key.Height, 1000.0 / delay);
					}
					return format;
				}
			}
		}

		public TimeSpan Length
		{
			get { return TimeSpan.FromMilliseconds(Frames.Sum(x => x.Value)); }
		}

		private static List<KeyValuePair<Bitmap, int>> Load(string fileName)
		{
			if (!File.Exists(fileName)) throw new FileNotFoundException("Video file not found", fileName);
			var result = new List<KeyValuePair<Bitmap, int>>();
			using (Image image = Image.FromFile(fileName))
			{
				FrameDimension dimension = image.FrameDimensionsList.Select(x => new FrameDimension(x)).FirstOrDefault() ?? FrameDimension.Page;
				int count = image.GetFrameCount(dimension);
				for (int i = 0; i < count; i++)
				{
					image.SelectActiveFrame(dimension, i);
					Bitmap frame = ImageObj.Copy(image);
					// The delays (1/100 s) come for all frames, or (Mono) for the active frame only.
					byte[] delays = image.PropertyIdList.Contains(0x5100) ? image.GetPropertyItem(0x5100).Value : new byte[4];
					int delay = BitConverter.ToInt32(delays, delays.Length >= 4 * (i + 1) ? 4 * i : 0) * 10;
					result.Add(new KeyValuePair<Bitmap, int>(frame, delay > 0 ? delay : 100));
				}
			}
			return result;
		}
	}

	internal sealed class ImageObj : NativeObject
	{
		public ImageObj(Bitmap bitmap)
		{
			Bitmap = bitmap;
		}

		public Bitmap Bitmap { get; private set; }

		public override Type WrapperType
		{
			get { return typeof(Neurotec.Images.NImage); }
		}

		/// <summary>A 24-bit copy of an image.</summary>
		public static Bitmap Copy(Image image)
		{
			var copy = new Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb);
			using (Graphics g = Graphics.FromImage(copy))
			{
				g.DrawImage(image, 0, 0, image.Width, image.Height);
			}
			return copy;
		}
	}

	internal sealed class FormatObj : NativeObject
	{
		public FormatObj(int width, int height, double frameRate)
		{
			Width = width;
			Height = height;
			FrameRate = frameRate;
		}

		public int Width { get; private set; }

		public int Height { get; private set; }

		public double FrameRate { get; private set; }

		public override Type WrapperType
		{
			get { return typeof(Neurotec.Media.NVideoFormat); }
		}

		public override string ToString()
		{
			return string.Format("{0} x {1}, {2:0.#} fps", Width, Height, FrameRate);
		}
	}

	internal sealed class MediaReaderObj : NativeObject
	{
		/// <summary>
		/// Frames are read only as System.Drawing images (a multi-frame GIF or TIFF, or a single
		/// picture), so a common video file such as an AVI or MP4 fails to load here, whereas a
		/// real media reader decodes such video.
		/// </summary>
		public MediaReaderObj(string fileName)
		{
			Frames = new FrameFile(fileName);
		}

		public FrameFile Frames { get; private set; }

		public override Type WrapperType
		{
			get { return typeof(Neurotec.Media.NMediaReader); }
		}

		public override string ToString()
		{
			return Frames.FileName;
		}
	}

	/// <summary>A stand-in camera: it shows the frames of a file, looped until stopped.</summary>
	internal sealed class CameraObj : NativeObject
	{
		public CameraObj(string fileName, bool disconnectable)
		{
			Frames = new FrameFile(fileName);
			IsDisconnectable = disconnectable;
			IsAvailable = true;
		}

		public FrameFile Frames { get; private set; }

		public bool IsDisconnectable { get; private set; }

		public bool IsAvailable { get; set; }

		public override Type WrapperType
		{
			get { return typeof(Neurotec.Devices.NCamera); }
		}

		public override string ToString()
		{
			return "Camera " + Path.GetFileNameWithoutExtension(Frames.FileName);
		}
	}

	internal sealed class DeviceManagerObj : NativeObject
	{
		public readonly List<CameraObj> Devices = new List<CameraObj>();
		public readonly CallbackList DevicesChanged = new CallbackList();

		public override Type WrapperType
		{
			get { return typeof(Neurotec.Devices.NDeviceManager); }
		}

		/// <summary>
		/// Connecting here makes a camera that plays back the frames of an image file, and it fails
		/// when that file cannot be loaded; a real device manager connects camera hardware through
		/// its plugins.
		/// </summary>
		public CameraObj Connect(string fileName)
		{
			var camera = new CameraObj(fileName, true) { Owner = this };
			if (camera.Frames.Format == null) throw new ArgumentException("The camera has no frames", "fileName");
			int index;
			lock (Devices)
			{
				Devices.Add(camera);
				index = Devices.Count - 1;
			}
			Raise(System.Collections.Specialized.NotifyCollectionChangedAction.Add, camera, index);
			return camera;
		}

		public void Disconnect(CameraObj camera)
		{
			int index;
			lock (Devices)
			{
				index = Devices.IndexOf(camera);
				if (index < 0) throw new ArgumentException("The device is not connected");
				Devices.RemoveAt(index);
			}
			camera.IsAvailable = false;
			Raise(System.Collections.Specialized.NotifyCollectionChangedAction.Remove, camera, index);
		}

		private void Raise(System.Collections.Specialized.NotifyCollectionChangedAction action, CameraObj camera, int index)
		{
			IntPtr hItem = camera.NewHandle();
			try
			{
				DevicesChanged.Invoke(this, (int)action, hItem, index);
			}
			finally
			{
				Release(hItem);
			}
		}
	}
}

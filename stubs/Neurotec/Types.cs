// Stand-in for the SDK's managed types that the surveillance code uses: Neurotec.Drawing,
// Neurotec.Media, Neurotec.Devices, Neurotec.Images, Neurotec.Biometrics and Neurotec.Licensing.
// Only the members the project calls.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Neurotec.Collections.ObjectModel;
using Neurotec.Engine;
using Neurotec.Interop;

namespace Neurotec.Drawing
{
	/// <summary>A rectangle as the native side lays it out; converts to and from System.Drawing's.</summary>
	public struct Rectangle
	{
		public int X;
		public int Y;
		public int Width;
		public int Height;

		public static implicit operator System.Drawing.Rectangle(Rectangle value)
		{
			return new System.Drawing.Rectangle(value.X, value.Y, value.Width, value.Height);
		}

		public static implicit operator Rectangle(System.Drawing.Rectangle value)
		{
			return new Rectangle { X = value.X, Y = value.Y, Width = value.Width, Height = value.Height };
		}

		public override string ToString()
		{
			return ((System.Drawing.Rectangle)this).ToString();
		}
	}
}

namespace Neurotec.Media
{
	public enum NMediaType
	{
		Audio = 1,
		Video = 2,
	}

	public enum NMediaState
	{
		Stopped = 0,
		Paused = 1,
		Started = 2,
	}

	/// <summary>Reads the frames of a video file: a multi-frame GIF or TIFF, or a single image.</summary>
	public sealed class NMediaReader : NObject
	{
		private NMediaReader(HNObject handle) : base(handle) { }

		/// <summary>
		/// mediaType and isUrl are ignored in this stub, which always reads the frames of a local
		/// file, whereas the SDK can open a URL when isUrl is true.
		/// </summary>
		public NMediaReader(string fileName, NMediaType mediaType, bool isUrl)
			: base(new HNObject(new MediaReaderObj(fileName).NewHandle(), true))
		{
		}
	}

	public class NMediaFormat : NObject
	{
		internal NMediaFormat(HNObject handle) : base(handle) { }
	}

	public sealed class NVideoFormat : NMediaFormat
	{
		private NVideoFormat(HNObject handle) : base(handle) { }
	}
}

namespace Neurotec.Devices
{
	public class NDevice : NObject
	{
		internal NDevice(HNObject handle) : base(handle) { }

		private CameraObj Camera
		{
			get { return (CameraObj)Native; }
		}

		public bool IsDisconnectable
		{
			get { return Camera.IsDisconnectable; }
		}

		public bool IsAvailable
		{
			get { return Camera.IsAvailable; }
		}
	}

	/// <summary>A stand-in camera: it shows the frames of the file it was connected with, looped.</summary>
	public sealed class NCamera : NDevice
	{
		private NCamera(HNObject handle) : base(handle) { }
	}

	/// <summary>The device plugin the stand-in cameras come from.</summary>
	public sealed class NPlugin
	{
		internal NPlugin() { }

		/// <summary>
		/// A fixed name in this stub, whereas the SDK reports the name of each loaded plugin.
		/// </summary>
		public string Name
		{
			get { return "Stand-in camera (frame file)"; }
		}

		public override string ToString()
		{
			return Name;
		}
	}

	public sealed class NDeviceManager : NObject
	{
		private static readonly NPlugin plugin = new NPlugin();

		private NDeviceManager(HNObject handle) : base(handle)
		{
			Devices = new DeviceCollection(this);
		}

		private DeviceManagerObj Manager
		{
			get { return (DeviceManagerObj)Native; }
		}

		public DeviceCollection Devices { get; private set; }

		internal static NPlugin[] AllPlugins
		{
			get { return new[] { plugin }; }
		}

		/// <summary>Connects a stand-in camera whose frames are in the file the parameters name.</summary>
		public NDevice ConnectToDevice(NPlugin plugin, string parameters)
		{
			if (plugin == null) throw new ArgumentNullException("plugin");
			if (string.IsNullOrEmpty(parameters)) throw new ArgumentException("The parameters must name the camera's frame file", "parameters");
			return FromHandle<NDevice>(new HNObject(Manager.Connect(parameters).NewHandle(), true));
		}

		public void DisconnectFromDevice(NDevice device)
		{
			Manager.Disconnect((CameraObj)device.Native);
		}

		public sealed class DeviceCollection : NObjectReadOnlyCollection<NDevice>
		{
			internal DeviceCollection(NDeviceManager owner) : base(owner) { }

			private static List<CameraObj> Devices(HNObject handle)
			{
				return ((DeviceManagerObj)handle.Target).Devices;
			}

			protected override Func<NObject, object> GetObjectToCollection()
			{
				return obj => ((NDeviceManager)obj).Devices;
			}

			protected override int GetNative(HNObject handle, int index, out HNObject hValue)
			{
				lock (Devices(handle)) hValue = new HNObject(Devices(handle)[index].NewHandle(), true);
				return 0;
			}

			/// <summary>
			/// Both bulk reads throw in this stub, so the collection can only be read by count and
			/// index, whereas the SDK returns all the devices.
			/// </summary>
			protected override int GetAllNative(HNObject handle, IntPtr arValues, int valuesLength)
			{
				throw new NotSupportedException();
			}

			protected override int GetAllOutNative(HNObject handle, out IntPtr arhValues, out int valueCount)
			{
				throw new NotSupportedException();
			}

			protected override int GetCountNative(HNObject handle, out int value)
			{
				lock (Devices(handle)) value = Devices(handle).Count;
				return 0;
			}

			protected override int AddCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				((DeviceManagerObj)hObject.Target).DevicesChanged.Add(hCallback);
				return 0;
			}

			protected override int RemoveCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				((DeviceManagerObj)hObject.Target).DevicesChanged.Remove(hCallback);
				return 0;
			}

			protected override bool SupportsCollectionChanged
			{
				get { return true; }
			}
		}
	}
}

namespace Neurotec.Images
{
	public sealed class NImage : NObject
	{
		private NImage(HNObject handle) : base(handle) { }

		internal NImage(Bitmap bitmap) : base(new HNObject(new ImageObj(bitmap).NewHandle(), true)) { }

		internal Bitmap Bitmap
		{
			get { return ((ImageObj)Native).Bitmap; }
		}

		public uint Width
		{
			get { return (uint)Bitmap.Width; }
		}

		public uint Height
		{
			get { return (uint)Bitmap.Height; }
		}

		public Bitmap ToBitmap()
		{
			lock (Bitmap) return new Bitmap(Bitmap);
		}

		public static NImage FromFile(string fileName)
		{
			using (var image = Image.FromFile(fileName))
			{
				return new NImage(ImageObj.Copy(image));
			}
		}

		public static NImage FromBitmap(Bitmap bitmap)
		{
			return new NImage(ImageObj.Copy(bitmap));
		}

		/// <summary>
		/// A fixed value in this stub, matching the 3 bytes per pixel that GetPixels writes,
		/// whereas the SDK reports the image's own pixel format.
		/// </summary>
		public NPixelFormat PixelFormat
		{
			get { return NPixelFormat.Rgb8U; }
		}

		/// <summary>The pixels as RGB bytes, each row padded to 4 bytes.</summary>
		public Neurotec.IO.NBuffer GetPixels()
		{
			var pixels = new Pixels(Bitmap);
			int stride = (pixels.Width * 3 + 3) & ~3;
			var data = new byte[stride * pixels.Height];
			for (int y = 0; y < pixels.Height; y++)
			for (int x = 0; x < pixels.Width; x++)
			for (int c = 0; c < 3; c++) data[y * stride + 3 * x + c] = pixels.Data[3 * (y * pixels.Width + x) + 2 - c];
			return new Neurotec.IO.NBuffer(data);
		}
	}

	public enum NPixelFormat
	{
		Rgb8U = 0x00303001,
	}

	public static class NImages
	{
		private const string Filter = "*.bmp;*.gif;*.jpg;*.jpeg;*.png;*.tif;*.tiff";

		/// <summary>The image file patterns, separated by ';'.</summary>
		public static string GetOpenFileFilter()
		{
			return Filter;
		}

		public static string GetOpenFileFilterString(bool addAllImage, bool addAllFiles)
		{
			string result = "Images (" + Filter + ")|" + Filter;
			if (addAllImage) result = "All images|" + Filter + "|" + result;
			return addAllFiles ? result + "|All files (*.*)|*.*" : result;
		}

		/// <summary>
		/// pixelFormat, palette and paletteLength are ignored here and a plain copy of the bitmap
		/// comes back, whereas the SDK converts the image to the requested pixel format.
		/// </summary>
		public static NImage RecolorImage(NImage image, NPixelFormat pixelFormat, object palette, object paletteLength)
		{
			return NImage.FromBitmap(image.Bitmap);
		}
	}
}

namespace Neurotec.Biometrics
{
	public enum NTemplateSize
	{
		Compact = 32,
		Small = 64,
		Medium = 128,
		Large = 256,
	}

	public enum NBiometricStatus
	{
		None = 0,
		Ok = 1,
		BadObject = 7,
		TooFewFeatures = 10,
		ObjectNotFound = 11,
		InternalError = 999,
	}

	public enum NGender
	{
		Unspecified = 0,
		Male = 1,
		Female = 2,
		Unknown = 255,
	}

	public enum NLExpression
	{
		Unspecified = 0,
		Neutral = 1,
		Smile = 2,
		Unknown = 255,
	}

	[Flags]
	public enum NLProperties
	{
		NotSpecified = 0,
		Glasses = 1,
		Blink = 16,
		MouthOpen = 32,
		DarkGlasses = 256,
	}

	public struct NLFeaturePoint
	{
		public ushort X;
		public ushort Y;
		public byte Confidence;
	}

	/// <summary>A face's attributes as the engine found them; optional values are 254 when not detected.</summary>
	public sealed class NLAttributes : NObject
	{
		private NLAttributes(HNObject handle) : base(handle) { }

		public NLAttributes() : base(new HNObject(new AttributesObj().NewHandle(), true)) { }

		private AttributesObj A
		{
			get { return (AttributesObj)Native; }
		}

		public Rectangle BoundingRect { get { return A.BoundingRect; } set { A.BoundingRect = value; } }
		public NLFeaturePoint LeftEyeCenter { get { return A.LeftEyeCenter; } set { A.LeftEyeCenter = value; } }
		public NLFeaturePoint RightEyeCenter { get { return A.RightEyeCenter; } set { A.RightEyeCenter = value; } }
		public float Roll { get { return A.Roll; } set { A.Roll = value; } }
		public NBiometricStatus Status { get { return A.Status; } }
		public byte Quality { get { return A["Quality"]; } }
		public NGender Gender { get { return (NGender)A["Gender"]; } }
		public byte GenderConfidence { get { return A["GenderConfidence"]; } }
		public byte Age { get { return A["Age"]; } }
		public NLExpression Expression { get { return (NLExpression)A["Expression"]; } }
		public byte ExpressionConfidence { get { return A["ExpressionConfidence"]; } }
		public NLProperties Properties { get { return (NLProperties)(A["Properties"] == 254 ? 0 : A["Properties"]); } }
		public byte BlinkConfidence { get { return A["BlinkConfidence"]; } }
		public byte MouthOpenConfidence { get { return A["MouthOpenConfidence"]; } }
		public byte GlassesConfidence { get { return A["GlassesConfidence"]; } }
		public byte DarkGlassesConfidence { get { return A["DarkGlassesConfidence"]; } }
		public byte EmotionAngerConfidence { get { return A["EmotionAngerConfidence"]; } }
		public byte EmotionDisgustConfidence { get { return A["EmotionDisgustConfidence"]; } }
		public byte EmotionFearConfidence { get { return A["EmotionFearConfidence"]; } }
		public byte EmotionHappinessConfidence { get { return A["EmotionHappinessConfidence"]; } }
		public byte EmotionNeutralConfidence { get { return A["EmotionNeutralConfidence"]; } }
		public byte EmotionSadnessConfidence { get { return A["EmotionSadnessConfidence"]; } }
		public byte EmotionSurpriseConfidence { get { return A["EmotionSurpriseConfidence"]; } }
	}

	/// <summary>A subject's template; Save gives its bytes, as the watch list takes them.</summary>
	public sealed class NLTemplate : NObject
	{
		private NLTemplate(HNObject handle) : base(handle) { }

		public Neurotec.IO.NBuffer Save()
		{
			return new Neurotec.IO.NBuffer(((TemplateObj)Native).Data);
		}
	}

	public sealed class NFace : NObject
	{
		private NFace(HNObject handle) : base(handle) { }
	}

	/// <summary>Extracts face templates from still images with the engine's detector and template code.</summary>
	public static class NLExtractor
	{
		/// <summary>The template and attributes of the image's largest face; null when it has none.</summary>
		public static NLTemplate Extract(Neurotec.Images.NImage image, out NLAttributes attributes)
		{
			Neurotec.Engine.Region face = Detector.Largest(image.Bitmap, 0.5);
			attributes = null;
			if (face == null) return null;
			attributes = NObject.FromHandle<NLAttributes>(new HNObject(AttributesObj.Of(face, null, false).NewHandle(), true));
			return NObject.FromHandle<NLTemplate>(new HNObject(new TemplateObj(face.Template).NewHandle(), true));
		}
	}

	/// <summary>Stands for the biometric engine assembly the surveillance wrapper names.</summary>
	public sealed class NBiometricEngine
	{
		private NBiometricEngine() { }
	}
}

namespace Neurotec.Licensing
{
	/// <summary>Stands for the licence server: it never grants a licence.</summary>
	public static class NLicense
	{
		public static bool ObtainComponents(string address, int port, string components)
		{
			return false;
		}

		public static void ReleaseComponents(string components)
		{
		}
	}
}

// Engine stand-in: what an event carries (event details, face attributes, templates, watch-list
// matches, motion details) and the native functions that read it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using Neurotec.Biometrics;

namespace Neurotec.Engine
{
	internal sealed class DetailsObj : NativeObject
	{
		public int TraceIndex = -1;
		public int SourceIndex;
		public ulong FrameIndex;
		public DateTime TimeStamp;
		public ImageObj OriginalImage;
		public AttributesObj[] DetectedFaces = new AttributesObj[0];
		public AttributesObj Attributes;
		public bool AttributesContainsDetails;
		public Rectangle Rectangle;
		public NBiometricStatus Status = NBiometricStatus.Ok;
		public TemplateObj Template;
		public int SubjectType;
		public byte FaceConfidence;
		public byte PedestrianConfidence;
		public List<MatchObj> BestMatches = new List<MatchObj>();
		public List<ZoneObj> RelevantZones = new List<ZoneObj>();
		public MotionObj Motion;
		public Exception Error;

		public override string WrapperTypeName
		{
			get { return "Neurotec.Surveillance.NSurveillanceEventDetails"; }
		}
	}

	/// <summary>Face attributes. Optional values are 254 ("not detecting") unless set.</summary>
	internal sealed class AttributesObj : NativeObject
	{
		public Rectangle BoundingRect;
		public NLFeaturePoint LeftEyeCenter;
		public NLFeaturePoint RightEyeCenter;
		public float Roll;
		public NBiometricStatus Status = NBiometricStatus.Ok;
		public readonly Dictionary<string, int> Values = new Dictionary<string, int>();

		public override Type WrapperType
		{
			get { return typeof(NLAttributes); }
		}

		public byte this[string name]
		{
			get
			{
				int value;
				return (byte)(Values.TryGetValue(name, out value) ? value : 254);
			}
			set { Values[name] = value; }
		}

		/// <summary>
		/// Attributes of a face region: eyes at 40 % of its height, quality from its size. The
		/// optional ones whose property is on are derived from its mean colour and shape.
		/// </summary>
		public static AttributesObj Of(Region region, NativeProperties properties, bool details)
		{
			Rectangle r = region.Bounds;
			var a = new AttributesObj
			{
				BoundingRect = r,
				LeftEyeCenter = new NLFeaturePoint { X = (ushort)(r.X + r.Width * 3 / 10), Y = (ushort)(r.Y + r.Height * 2 / 5), Confidence = 100 },
				RightEyeCenter = new NLFeaturePoint { X = (ushort)(r.X + r.Width * 7 / 10), Y = (ushort)(r.Y + r.Height * 2 / 5), Confidence = 100 },
			};
			a["Quality"] = (byte)Math.Min(100, Math.Sqrt(region.Area) * 4);
			if (!details) return a;
			// From here each optional attribute is a fixed formula of the region's mean colour and
			// shape, not an estimate made from the face image as in the SDK. Gender depends only
			// on red against blue, age on brightness, and expression is a smile when the region is
			// wider than tall. For example, a mean colour of 200, 100, 50 gives brightness 116,
			// Female with confidence 79 and age 37.
			int brightness = (region.Red + region.Green + region.Blue) / 3;
			int properties_ = 0;
			if (properties.Get<bool>("Faces.DetermineGender"))
			{
				a["Gender"] = (byte)(region.Red >= region.Blue ? NGender.Female : NGender.Male);
				a["GenderConfidence"] = (byte)(50 + Math.Abs(region.Red - region.Blue) * 50 / 255);
			}
			if (properties.Get<bool>("Faces.DetermineAge")) a["Age"] = (byte)(10 + brightness * 60 / 255);
			if (properties.Get<bool>("Faces.RecognizeExpression"))
			{
				a["Expression"] = (byte)(r.Width > r.Height ? NLExpression.Smile : NLExpression.Neutral);
				a["ExpressionConfidence"] = (byte)(50 + Math.Abs(r.Width - r.Height) * 50 / Math.Max(r.Width, r.Height));
			}
			properties_ |= Flag(a, properties, "Faces.DetectBlink", "BlinkConfidence", 100 - brightness * 100 / 255, NLProperties.Blink);
			properties_ |= Flag(a, properties, "Faces.DetectMouthOpen", "MouthOpenConfidence", region.Red * 100 / 255, NLProperties.MouthOpen);
			properties_ |= Flag(a, properties, "Faces.DetectGlasses", "GlassesConfidence", region.Blue * 100 / 255, NLProperties.Glasses);
			properties_ |= Flag(a, properties, "Faces.DetectDarkGlasses", "DarkGlassesConfidence", 100 - brightness * 100 / 255, NLProperties.DarkGlasses);
			a["Properties"] = (byte)properties_;
			if (properties.Get<bool>("Faces.RecognizeEmotion"))
			{
				a["EmotionAngerConfidence"] = (byte)(region.Red * 100 / 255 / 2);
				a["EmotionDisgustConfidence"] = (byte)(region.Green * 100 / 255 / 3);
				a["EmotionFearConfidence"] = (byte)(region.Blue * 100 / 255 / 3);
				a["EmotionHappinessConfidence"] = (byte)(brightness * 100 / 255);
				a["EmotionNeutralConfidence"] = (byte)(100 - Math.Abs(region.Red - region.Blue) * 100 / 255);
				a["EmotionSadnessConfidence"] = (byte)(region.Blue * 100 / 255 / 2);
				a["EmotionSurpriseConfidence"] = (byte)(Math.Abs(r.Width - r.Height) * 100 / Math.Max(r.Width, r.Height));
			}
			return a;
		}

		private static int Flag(AttributesObj a, NativeProperties properties, string property, string name, int confidence, NLProperties flag)
		{
			if (!properties.Get<bool>(property)) return 0;
			a[name] = (byte)confidence;
			return confidence >= 50 ? (int)flag : 0;
		}
	}

	internal sealed class TemplateObj : NativeObject
	{
		public TemplateObj(byte[] data)
		{
			Data = data;
		}

		public byte[] Data { get; private set; }

		public override Type WrapperType
		{
			get { return typeof(NLTemplate); }
		}
	}

	internal sealed class MatchObj : NativeObject
	{
		public MatchObj(string id, int score)
		{
			Id = id;
			Score = score;
		}

		public string Id { get; private set; }

		public int Score { get; private set; }

		public override string WrapperTypeName
		{
			get { return "Neurotec.Surveillance.NsedMatchResult"; }
		}
	}

	/// <summary>Motion of a subject: area, speed of its centre, and its object class from its shape.</summary>
	internal sealed class MotionObj : NativeObject
	{
		public double Area;
		public double Speed;
		public List<KeyValuePair<string, byte>> Scores = new List<KeyValuePair<string, byte>>();

		public override string WrapperTypeName
		{
			get { return "Neurotec.Surveillance.NsedMotionDetectionDetails"; }
		}

		public string RecommendedClass
		{
			get { return Scores.OrderByDescending(x => x.Value).First().Key; }
		}

		public static MotionObj Of(Region region, double speed)
		{
			// The object class comes only from the bounding box's aspect ratio, not from what the
			// image shows as in the SDK. A box 40 wide and 100 high has aspect 2.5, which gives
			// Person 100, Vehicle 0 (clamped up from -40) and Other 0.
			double aspect = region.Bounds.Height / (double)region.Bounds.Width;
			byte person = Clamp(100 * (aspect - 1) / 1.5), vehicle = Clamp(100 * (1 / aspect - 1) / 1.5);
			var motion = new MotionObj { Area = region.Area, Speed = speed };
			motion.Scores.Add(new KeyValuePair<string, byte>("Person", person));
			motion.Scores.Add(new KeyValuePair<string, byte>("Vehicle", vehicle));
			motion.Scores.Add(new KeyValuePair<string, byte>("Other", (byte)(100 - Math.Max(person, vehicle))));
			return motion;
		}

		private static byte Clamp(double value)
		{
			return (byte)Math.Max(0, Math.Min(100, Math.Round(value)));
		}
	}

	internal static partial class Exports
	{
		private static DetailsObj D(IntPtr h)
		{
			return O<DetailsObj>(h);
		}

		private static int NsedGetError(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).Error == null ? null : new NativeError(D(h).Error)));
		}

		private static int NsedGetTraceIndex(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).TraceIndex));
		}

		private static int NsedGetSourceIndex(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).SourceIndex));
		}

		private static int NsedGetFrameIndex(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, (long)D(h).FrameIndex));
		}

		private static int NsedGetTimeStamp(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).TimeStamp.Ticks));
		}

		private static int NsedGetOriginalImageEx(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).OriginalImage));
		}

		private static int NsedGetDetectedFaces(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() => Out(pArray, pCount, D(h).DetectedFaces));
		}

		private static int NsedGetAttributes(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).Attributes));
		}

		private static int NsedGetAttributesContainsDetails(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).AttributesContainsDetails));
		}

		private static int NsedGetFace(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, (NativeObject)null));
		}

		private static int NsedGetRectangle(IntPtr h, IntPtr pValue)
		{
			return Run(() => Marshal.StructureToPtr(D(h).Rectangle, pValue, false));
		}

		private static int NsedGetStatus(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, (int)D(h).Status));
		}

		private static int NsedGetTemplateEx(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).Template));
		}

		private static int NsedGetSubjectTemplate(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).Template));
		}

		private static int NsedGetSubjectType(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).SubjectType));
		}

		private static int NsedGetFaceConfidence(IntPtr h, IntPtr pValue)
		{
			return Run(() => Marshal.WriteByte(pValue, D(h).FaceConfidence));
		}

		private static int NsedGetPedestrianConfidence(IntPtr h, IntPtr pValue)
		{
			return Run(() => Marshal.WriteByte(pValue, D(h).PedestrianConfidence));
		}

		private static int NsedGetMotionDetectionDetails(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).Motion));
		}

		private static int NsedGetBestMatchResultCount(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).BestMatches.Count));
		}

		private static int NsedGetBestMatchResult(IntPtr h, int index, IntPtr pValue)
		{
			return Run(() => Out(pValue, At(D(h).BestMatches, index)));
		}

		private static int NsedGetBestMatchResults(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() => Out(pArray, pCount, D(h).BestMatches));
		}

		private static int NsedGetRelevantZoneCount(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, D(h).RelevantZones.Count));
		}

		private static int NsedGetRelevantZone(IntPtr h, int index, IntPtr pValue)
		{
			return Run(() => Out(pValue, At(D(h).RelevantZones, index)));
		}

		private static int NsedGetRelevantZones(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() => Out(pArray, pCount, D(h).RelevantZones));
		}

		private static int NsedMatchResultGetScore(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<MatchObj>(h).Score));
		}

		private static int NsedMatchResultGetId(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<MatchObj>(h).Id));
		}

		private static int NsedMotionDetectionDetailsGetRecomendedObjectClass(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<MotionObj>(h).RecommendedClass));
		}

		private static int NsedMotionDetectionDetailsGetArea(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<MotionObj>(h).Area));
		}

		private static int NsedMotionDetectionDetailsGetSpeed(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<MotionObj>(h).Speed));
		}

		private static int NsedMotionDetectionDetailsGetObjectClassCount(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<MotionObj>(h).Scores.Count));
		}

		/// <summary>A name/score pair: the name's string handle, then the score byte.</summary>
		private static void OutPair(IntPtr p, KeyValuePair<string, byte> pair)
		{
			Out(p, pair.Key);
			Marshal.WriteByte(p, IntPtr.Size, pair.Value);
		}

		private static int NsedMotionDetectionDetailsGetObjectClassAt(IntPtr h, int index, IntPtr pValue)
		{
			return Run(() => OutPair(pValue, At(O<MotionObj>(h).Scores, index)));
		}

		private static int NsedMotionDetectionDetailsGetObjectClasses(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() =>
			{
				List<KeyValuePair<string, byte>> scores = O<MotionObj>(h).Scores;
				IntPtr array = Marshal.AllocHGlobal(Math.Max(1, scores.Count) * 2 * IntPtr.Size);
				for (int i = 0; i < scores.Count; i++) OutPair(array + i * 2 * IntPtr.Size, scores[i]);
				Marshal.WriteIntPtr(pArray, array);
				Out(pCount, scores.Count);
			});
		}

		private static int NsedMotionDetectionDetailsGetObjectClassScore(IntPtr h, IntPtr hName, IntPtr pValue)
		{
			return Run(() =>
			{
				string name = Str(hName);
				List<KeyValuePair<string, byte>> scores = O<MotionObj>(h).Scores;
				if (!scores.Any(x => x.Key == name)) throw new ArgumentException("No object class " + name, "name");
				Marshal.WriteByte(pValue, scores.First(x => x.Key == name).Value);
			});
		}

		private static int NNameScorePairDispose(IntPtr pValue)
		{
			return Run(() =>
			{
				IntPtr hName = Marshal.ReadIntPtr(pValue);
				if (hName != IntPtr.Zero) NativeObject.Release(hName);
				Marshal.WriteIntPtr(pValue, IntPtr.Zero);
			});
		}
	}
}

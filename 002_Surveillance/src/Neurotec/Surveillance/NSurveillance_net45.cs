/*
 * Managed wrappers over the native NSurveillance library for camera calibration, match results,
 * motion-detection details and surveillance events. The value structs are passed by reference to
 * native functions, so their field order forms the layout the native side reads and writes. Each
 * type registers its native type with NTypeMap in a static constructor, which lets handles
 * returned by native code be turned back into the matching managed type. The object classes hold a
 * native handle through NObject and forward every property get or set to an exported function,
 * passing each returned status code to NResult.Check. Motion-detection class scores come back as
 * NNameScorePair_ structs, which the collection converts to KeyValuePair<string, byte> and
 * releases through the pair's Dispose.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Neurotec;
using Neurotec.Drawing;
using Neurotec.Surveillance.Interop;
using Neurotec.Collections.ObjectModel;
using Neurotec.Interop;
namespace Neurotec.Surveillance
{
	/// <summary>
	/// Minimum and maximum bounds plus step sizes for height, tilt, roll and horizontal field of
	/// view, handed by reference to NCameraCalibrationCalibrate. The struct holds no validation of
	/// its own, so a minimum above its maximum reaches native code unchanged.
	/// </summary>
	public struct NCalibrationParams
	{
		/// <summary>
		/// The fields are declared in the order of the native structure because the struct is
		/// marshalled by reference. Reordering them or changing their types would shift the values
		/// native code reads.
		/// </summary>
		private double minimalCameraHeight;
		private double maximalCameraHeight;
		private double maximalHeightStep;
		private double minimalCameraTilt;
		private double maximalCameraTilt;
		private double maximalTiltStep;
		private double minimalCameraRoll;
		private double maximalCameraRoll;
		private double minimalCameraHorizontalFieldOfView;
		private double maximalCameraHorizontalFieldOfView;
		private double maximalHorizontalFieldOfViewStep;
		[DllImport("NSurveillance")]
		private static extern int NCalibrationParamsTypeOf(out HNObject hValue);
		[DllImport("NSurveillance")]
		private static extern int NCalibrationParamsGetDefault(ref NCalibrationParams value);
		/// <summary>
		/// Registration runs once, before the type is first used, so native code that returns this
		/// type can be mapped to NCalibrationParams.
		/// </summary>
		static NCalibrationParams()
		{
			NTypeMap.Add(new NObject.GetObjectPlain(NCalibrationParamsTypeOf), typeof(NCalibrationParams));
		}
		public static NType NativeType
		{
			get
			{
				return NObject.GetObject<NType>(NCalibrationParamsTypeOf, true);
			}
		}
		/// <summary>
		/// Starts from an all-zero struct and lets native code fill it in. Each read makes a fresh
		/// native call and returns a copy, so changing the returned value never changes the
		/// defaults later reads see.
		/// </summary>
		public static NCalibrationParams Default
		{
			get
			{
				NCalibrationParams value = new NCalibrationParams();
				NResult.Check(NCalibrationParamsGetDefault(ref value));
				return value;
			}
		}
		public double MinimalCameraHeight
		{
			get
			{
				return minimalCameraHeight;
			}
			set
			{
				minimalCameraHeight = value;
			}
		}
		public double MaximalCameraHeight
		{
			get
			{
				return maximalCameraHeight;
			}
			set
			{
				maximalCameraHeight = value;
			}
		}
		public double MaximalHeightStep
		{
			get
			{
				return maximalHeightStep;
			}
			set
			{
				maximalHeightStep = value;
			}
		}
		public double MinimalCameraTilt
		{
			get
			{
				return minimalCameraTilt;
			}
			set
			{
				minimalCameraTilt = value;
			}
		}
		public double MaximalCameraTilt
		{
			get
			{
				return maximalCameraTilt;
			}
			set
			{
				maximalCameraTilt = value;
			}
		}
		public double MaximalTiltStep
		{
			get
			{
				return maximalTiltStep;
			}
			set
			{
				maximalTiltStep = value;
			}
		}
		public double MinimalCameraRoll
		{
			get
			{
				return minimalCameraRoll;
			}
			set
			{
				minimalCameraRoll = value;
			}
		}
		public double MaximalCameraRoll
		{
			get
			{
				return maximalCameraRoll;
			}
			set
			{
				maximalCameraRoll = value;
			}
		}
		public double MinimalCameraHorizontalFieldOfView
		{
			get
			{
				return minimalCameraHorizontalFieldOfView;
			}
			set
			{
				minimalCameraHorizontalFieldOfView = value;
			}
		}
		public double MaximalCameraHorizontalFieldOfView
		{
			get
			{
				return maximalCameraHorizontalFieldOfView;
			}
			set
			{
				maximalCameraHorizontalFieldOfView = value;
			}
		}
		public double MaximalHorizontalFieldOfViewStep
		{
			get
			{
				return maximalHorizontalFieldOfViewStep;
			}
			set
			{
				maximalHorizontalFieldOfViewStep = value;
			}
		}
	}
}
namespace Neurotec.Surveillance
{
	/// <summary>
	/// A measured segment between two image points together with its known length. Calibrate takes
	/// one array of these as lengths and another as heights.
	/// </summary>
	public struct NCalibrationLength
	{
		private Point first;
		private Point second;
		private double length;
		[DllImport("NSurveillance")]
		private static extern int NCalibrationLengthTypeOf(out HNObject hValue);
		static NCalibrationLength()
		{
			NTypeMap.Add(new NObject.GetObjectPlain(NCalibrationLengthTypeOf), typeof(NCalibrationLength));
		}
		public static NType NativeType
		{
			get
			{
				return NObject.GetObject<NType>(NCalibrationLengthTypeOf, true);
			}
		}
		public Point First
		{
			get
			{
				return first;
			}
			set
			{
				first = value;
			}
		}
		public Point Second
		{
			get
			{
				return second;
			}
			set
			{
				second = value;
			}
		}
		public double Length
		{
			get
			{
				return length;
			}
			set
			{
				length = value;
			}
		}
	}
}
namespace Neurotec.Surveillance
{
	public class NCameraCalibration : NObject
	{
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationTypeOf(out HNObject hValue);
		static NCameraCalibration()
		{
            // Registers the native type together with a factory that wraps a raw handle.
            // NCalibrationParams and NCalibrationLength are passed along as related types of the
            // calibration object.
            NTypeMap.Add(new NObject.GetObjectPlain(NCameraCalibrationTypeOf), typeof(NCameraCalibration), new FromHandlePlain(h => new NCameraCalibration(h)), typeof(NCalibrationParams), typeof(NCalibrationLength));
		}
		/// <summary>
		/// Used only by the registered factory, so instances that do not come from the public
		/// constructor arrive through NObject.FromHandle.
		/// </summary>
		private NCameraCalibration(HNObject handle) : base(handle)
		{
		}
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationCreate(out HNObject phValue);
		/// <summary>
		/// Runs as the base-constructor argument, so the native object exists before NObject's
		/// constructor sees the handle. A failed create is reported by NResult.Check before any
		/// managed object is built.
		/// </summary>
		private static HNObject Create()
		{
			HNObject phValue;
			NResult.Check(NCameraCalibrationCreate(out phValue));
			return phValue;
		}
		/// <summary>
		/// Initializes a new instance of NCameraCalibration class.
		/// </summary>
		public NCameraCalibration() : base(Create())
		{
		}
		public static NType NativeType
		{
			get
			{
				return NObject.GetObject<NType>(NCameraCalibrationTypeOf, true);
			}
		}
		/// <summary>
		/// The native signature takes the heights array before the lengths array, which is the
		/// reverse of the managed Calibrate parameters.
		/// </summary>
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationCalibrate(int width, int height, IntPtr arHeights, int heightsCount, IntPtr arLengths, int lengthsCount, [In] ref NCalibrationParams param, out HNObject hValue);
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationSetWidth(HNObject hCalibration, int value);
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationGetWidth(HNObject hCalibration, out int value);
		/// <summary>
		/// Width and every property below make a native round trip on each access, with nothing
		/// cached on the managed side.
		/// </summary>
		public int Width
		{
			get
			{
				int result;
				NResult.Check(NCameraCalibrationGetWidth(SafeHandle, out result));
				return result;
			}
			set
			{
				NResult.Check(NCameraCalibrationSetWidth(SafeHandle, value));
			}
		}
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationSetHeight(HNObject hCalibration, int value);
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationGetHeight(HNObject hCalibration, out int value);
		public int Height
		{
			get
			{
				int result;
				NResult.Check(NCameraCalibrationGetHeight(SafeHandle, out result));
				return result;
			}
			set
			{
				NResult.Check(NCameraCalibrationSetHeight(SafeHandle, value));
			}
		}
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationSetHorizontalFieldOfView(HNObject hCalibration, double value);
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationGetHorizontalFieldOfView(HNObject hCalibration, out double pValue);
		public double HorizontalFieldOfView
		{
			get
			{
				double result;
				NResult.Check(NCameraCalibrationGetHorizontalFieldOfView(SafeHandle, out result));
				return result;
			}
			set
			{
				NResult.Check(NCameraCalibrationSetHorizontalFieldOfView(SafeHandle, value));
			}
		}
		/// <summary>
		/// The misspelled name is kept because DllImport uses the method name as the entry point.
		/// Renaming the extern without setting EntryPoint would break the binding.
		/// </summary>
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationSetInstalationHeight(HNObject hCalibration, double value);
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationGetInstalationHeight(HNObject hCalibration, out double value);
		public double InstalationHeight
		{
			get
			{
				double result;
				NResult.Check(NCameraCalibrationGetInstalationHeight(SafeHandle, out result));
				return result;
			}
			set
			{
				NResult.Check(NCameraCalibrationSetInstalationHeight(SafeHandle, value));
			}
		}
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationSetTilt(HNObject hCalibration, double value);
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationGetTilt(HNObject hCalibration, out double value);
		public double Tilt
		{
			get
			{
				double result;
				NResult.Check(NCameraCalibrationGetTilt(SafeHandle, out result));
				return result;
			}
			set
			{
				NResult.Check(NCameraCalibrationSetTilt(SafeHandle, value));
			}
		}
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationSetRoll(HNObject hCalibration, double value);
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationGetRoll(HNObject hCalibration, out double value);
		public double Roll
		{
			get
			{
				double result;
				NResult.Check(NCameraCalibrationGetRoll(SafeHandle, out result));
				return result;
			}
			set
			{
				NResult.Check(NCameraCalibrationSetRoll(SafeHandle, value));
			}
		}
		/// <summary>
		/// Builds a new calibration from sample segments and parameter bounds rather than changing
		/// an existing one. For width 1920, height 1080, two lengths and one height, native code
		/// receives heightsCount 1 and lengthsCount 2, because the call at the next steps passes
		/// heights first.
		/// </summary>
		public static NCameraCalibration Calibrate(int width, int height, NCalibrationLength[] lengths, NCalibrationLength[] heights, NCalibrationParams @params)
		{
			// The two wrappers supply the pointer and count for each array. The using block
			// disposes both after the native call, even when NResult.Check fails.
			using (ValueTypeArray<NCalibrationLength> lengthsWrapper = new ValueTypeArray<NCalibrationLength>(lengths), heightsWrapper = new ValueTypeArray<NCalibrationLength>(heights))
			{
				HNObject value;
				NResult.Check(NCameraCalibrationCalibrate(width, height, heightsWrapper.Ptr, heightsWrapper.Length, lengthsWrapper.Ptr, lengthsWrapper.Length, ref @params, out value));
				// Ownership of the returned handle passes to the new wrapper. If wrapping fails,
				// the handle is disposed here so the native object is released before the
				// exception propagates.
				try
				{
					return NObject.FromHandle<NCameraCalibration>(value);
				}
				catch
				{
					value.Dispose();
					throw;
				}
			}
		}
		[DllImport("NSurveillance")]
		private static extern int NCameraCalibrationTryGetProjection(HNObject hCalibration, double x, double y, double z, out double pX, out double pY, out bool pResult);
		/// <summary>
		/// Projects the point (x, y, z) through the stored calibration. A failing status goes
		/// through NResult.Check, while a returned false only means the point has no projection.
		/// The values in rx and ry are whatever native code wrote.
		/// </summary>
		public bool TryGetProjection(double x, double y, double z, out double rx, out double ry)
		{
			bool pResult;
			NResult.Check(NCameraCalibrationTryGetProjection(SafeHandle, x, y, z, out rx, out ry, out pResult));
			return pResult;
		}
	}
}
namespace Neurotec.Surveillance
{
	/// <summary>
	/// Read-only wrapper with a private constructor, so instances come only from native handles
	/// through the registered factory.
	/// </summary>
	public class NsedMatchResult : NObject
	{
		[DllImport("NSurveillance")]
		private static extern int NsedMatchResultTypeOf(out HNObject hValue);
		static NsedMatchResult()
		{
            NTypeMap.Add(new NObject.GetObjectPlain(NsedMatchResultTypeOf), typeof(NsedMatchResult), new FromHandlePlain(h => new NsedMatchResult(h)));
		}
		public static NType NativeType
		{
			get
			{
				return NObject.GetObject<NType>(NsedMatchResultTypeOf, true);
			}
		}
		private NsedMatchResult(HNObject handle) : base(handle)
		{
		}
		[DllImport("NSurveillance")]
		private static extern int NsedMatchResultGetScore(HNObject hResult, out int pValue);
		[DllImport("NSurveillance")]
		private static extern int NsedMatchResultGetId(HNObject hResult, out HNString phValue);
		public string Id
		{
			get
			{
				// GetString receives the native getter and turns the returned HNString into a
				// managed string.
				return GetString(NsedMatchResultGetId);
			}
		}
		public int Score
		{
			get
			{
				int result;
				NResult.Check(NsedMatchResultGetScore(SafeHandle, out result));
				return result;
			}
		}
	}
}
namespace Neurotec.Surveillance
{
	public class NsedMotionDetectionDetails : NObject
	{
		[DllImport("NSurveillance")]
		private static extern int NsedMotionDetectionDetailsTypeOf(out HNObject hValue);
		[DllImport("NSurveillance")]
		private static extern int NNameScorePairTypeOf(out HNObject hType);
		static NsedMotionDetectionDetails()
		{
			NTypeMap.Add(new NObject.GetObjectPlain(NsedMotionDetectionDetailsTypeOf), typeof(NsedMotionDetectionDetails), new FromHandlePlain(h => new NsedMotionDetectionDetails(h)));
			// Registers the native name/score pair type as a disposable mapping between
			// KeyValuePair<string, byte> and NNameScorePair_, which the Scores collection relies
			// on.
			NTypeMap.AddDisposable(new GetObjectPlain(NNameScorePairTypeOf), typeof(KeyValuePair<string, byte>), typeof(NNameScorePair_));
		}
		public static NType NativeType
		{
			get
			{
				return NObject.GetObject<NType>(NsedMotionDetectionDetailsTypeOf, true);
			}
		}
		public static NType NameScorePairNativeType
		{
			get
			{
				return NObject.GetObject<NType>(NNameScorePairTypeOf, true);
			}
		}
		private NsedMotionDetectionDetails(HNObject handle) : base(handle)
		{
			// The collection is created once per wrapper and reads through its owner's handle, so
			// Scores always returns this same instance.
			_objectClasses = new ObjectClassScoreCollection(this);
		}
		[DllImport("NSurveillance")]
		private static extern int NsedMotionDetectionDetailsGetRecomendedObjectClass(HNObject hDetails, out HNString phValue);
		public string RecomendedObjectClass
		{
			get
			{
				return GetString(NsedMotionDetectionDetailsGetRecomendedObjectClass);
			}
		}
		[DllImport("NSurveillance")]
		private static extern int NsedMotionDetectionDetailsGetArea(HNObject hDetails, out double pValue);
		public double Area
		{
			get
			{
				double result;
				NResult.Check(NsedMotionDetectionDetailsGetArea(SafeHandle, out result));
				return result;
			}
		}
		[DllImport("NSurveillance")]
		private static extern int NsedMotionDetectionDetailsGetSpeed(HNObject hDetails, out double pValue);
		public double Speed
		{
			get
			{
				double result;
				NResult.Check(NsedMotionDetectionDetailsGetSpeed(SafeHandle, out result));
				return result;
			}
		}

		/// <summary>
		/// Set only in the constructor and exposed as Scores.
		/// </summary>
		ObjectClassScoreCollection _objectClasses;

		public ObjectClassScoreCollection Scores
		{
			get
			{
				return _objectClasses;
			}
		}

		/// <summary>
		/// Read-only view of per-class scores. Reading one element uses GetNative by index and
		/// reading the count uses GetCountNative. The whole list comes from GetAllOutNative, which
		/// SupportsGetAllOut selects. Each native pair is converted by ToStruct and released by
		/// Dispose.
		/// </summary>
		public sealed class ObjectClassScoreCollection : DisposableStructReadOnlyCollection<KeyValuePair<string, byte>, NNameScorePair_>
		{
			internal ObjectClassScoreCollection(NsedMotionDetectionDetails owner) : base(owner)
			{
			}

			protected override NTypes.NativeStructToStruct<KeyValuePair<string, byte>, NNameScorePair_> GetToStruct()
			{
				return NNameScorePair_.ToStruct;
			}

			protected override NTypes.DisposeNativeStruct<NNameScorePair_> GetDispose()
			{
				return NNameScorePair_.Dispose;
			}

			[DllImport("NSurveillance")]
			private static extern int NsedMotionDetectionDetailsGetObjectClassAt(HNObject hDetails, int index, out NNameScorePair_ pValue);

			protected override int GetNative(HNObject handle, int index, out NNameScorePair_ value)
			{
				return NsedMotionDetectionDetailsGetObjectClassAt(handle, index, out value);
			}

			/// <summary>
			/// Copying into a caller-provided buffer is not offered; the native array is fetched
			/// through GetAllOutNative instead.
			/// </summary>
			protected override int GetAllNative(HNObject handle, System.IntPtr arValues, int valuesLength)
			{
				throw new System.NotSupportedException();
			}

			[DllImport("NSurveillance")]
			private static extern int NsedMotionDetectionDetailsGetObjectClasses(HNObject hDetails, out System.IntPtr parValues, out int pValueCount);

			protected override int GetAllOutNative(HNObject handle, out System.IntPtr arValues, out int valueCount)
			{
				return NsedMotionDetectionDetailsGetObjectClasses(handle, out arValues, out valueCount);
			}

			/// <summary>
			/// Lets generic code get from an owner object back to its collection.
			/// </summary>
			protected override Func<NObject, object> GetObjectToCollection()
			{
				return obj => ((NsedMotionDetectionDetails)obj).Scores;
			}

			[DllImport("NSurveillance")]
			private static extern int NsedMotionDetectionDetailsGetObjectClassCount(HNObject hDetails, out int pValue);

			protected override int GetCountNative(HNObject handle, out int value)
			{
				return NsedMotionDetectionDetailsGetObjectClassCount(handle, out value);
			}

			/// <summary>
			/// The native list has no change notifications, so subscribing and unsubscribing both
			/// throw.
			/// </summary>
			protected override int AddCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				throw new System.NotSupportedException();
			}

			protected override int RemoveCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				throw new System.NotSupportedException();
			}

			[DllImport("NSurveillance")]
			private static extern int NsedMotionDetectionDetailsGetObjectClassScore(HNObject hDetails, HNString hName, out byte pValue);

			/// <summary>
			/// Looks a score up by class name instead of by index. The name is wrapped as a native
			/// string only for the duration of the call and released before the score is returned.
			/// </summary>
			public byte this[string name]
			{
				get
				{
					byte value;
					using (var nStringWrapper = new NStringWrapper(name))
					{
						NResult.Check(NsedMotionDetectionDetailsGetObjectClassScore(Owner.SafeHandle, nStringWrapper.Handle, out value));
					}
					return value;
				}
			}


			protected override bool SupportsGetAllOut
			{
				get
				{
					return true;
				}
			}
		}
	}
}
namespace Neurotec.Surveillance.Interop
{
	/// <summary>
	/// Native layout of a name/score pair: a string handle followed by a one-byte score. Field
	/// order must stay as it is for marshalling.
	/// </summary>
	public struct NNameScorePair_
	{
		public IntPtr hName;
		public byte score;
		
		[DllImport("NSurveillance")]
		private static extern int NNameScorePairCreateN(HNString hKey, byte score, out NNameScorePair_ value);

		/// <summary>
		/// Reads the name handle into a managed string and copies the score. The native pair still
		/// owns its name, so the caller must release it with Dispose.
		/// </summary>
		public static KeyValuePair<string, byte> ToStruct(ref NNameScorePair_ value)
		{
			return new KeyValuePair<string, byte>(new HNString(value.hName, false).ToString(), value.score);
		}

		/// <summary>
		/// The key is wrapped as a native string only while NNameScorePairCreateN runs. The created
		/// pair in v must later be released with Dispose.
		/// </summary>
		public static void Create(KeyValuePair<string, byte> value, out NNameScorePair_ v)
		{
			using (var key = new NStringWrapper(value.Key))
				NResult.Check(NNameScorePairCreateN((HNString)key, value.Value, out v));
		}

		[DllImport("NSurveillance")]
		private static extern int NNameScorePairDispose([In] ref NNameScorePair_ value);

		/// <summary>
		/// Releases the native resources held by the pair. A failing status goes through
		/// NResult.Check.
		/// </summary>
		public static void Dispose(ref NNameScorePair_ value)
		{
			NResult.Check(NNameScorePairDispose(ref value));
		}
	}
}
namespace Neurotec.Surveillance
{
	/// <summary>
	/// Carries one event type with any number of detail objects.
	/// </summary>
	public class NSurveillanceEventArgs : EventArgs
	{
		[Obsolete("Use NSurveillanceEventArgs(NSurveillanceEventType, NSurveillanceEventDetails[]) instead")]
		public NSurveillanceEventArgs(NSurveillanceEventType eventType, NSurveillanceEventDetails eventDetails)
		{
			EventType = eventType;
			EventDetailsArray = new NSurveillanceEventDetails[] { eventDetails };
		}

		/// <summary>
		/// Stores the array as given without copying it, so later changes the caller makes to it
		/// show through EventDetailsArray.
		/// </summary>
		public NSurveillanceEventArgs(NSurveillanceEventType eventType, NSurveillanceEventDetails[] eventDetails)
		{
			EventType = eventType;
			EventDetailsArray = eventDetails;
		}

		public NSurveillanceEventType EventType { get; private set; }
		
		/// <summary>
		/// Use EventDetailsArray instead
		/// </summary>
		[Obsolete("Use EventDetailsArray instead")]
		public NSurveillanceEventDetails EventDetails
		{
			get
			{
				// Returns only the first element. For an empty array it returns null, so callers
				// cannot tell "no details" from a null first entry.
				if (EventDetailsArray.Length > 0)
					return EventDetailsArray[0];
				else
					return null;
			}
		}

		public NSurveillanceEventDetails[] EventDetailsArray { get; private set; }
	}
}

/*
 * Wraps a native surveillance engine as a managed object, and almost every member forwards to an
 * export of the NSurveillance library, with failure codes turned into exceptions by NResult.Check.
 * A constructor obtains the native handle, either with default settings or from a configuration
 * file. Event subscriptions are handed to native code as callback handles built around one static
 * delegate. When native code fires an event, EventCallback recovers the subscribed handler and its
 * target and invokes it. Settings are read and written as named properties, and sources are
 * exposed through a nested collection created once per instance.
 */
using System;
using System.Runtime.InteropServices;
using Neurotec.Devices;
using Neurotec.Interop;
using Neurotec.IO;

namespace Neurotec.Surveillance
{
	/// <summary>
	/// Instances come either from the two public constructors or from the type-map factory
	/// registered in the static constructor, and both routes go through the private handle
	/// constructor.
	/// </summary>
	public sealed class NSurveillance : NObject
	{
		#region Native methods

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceModuleOf(out HNObject hValue);

		/// <summary>
		/// Calls the module export and wraps the result in a managed NModule through the base-class
		/// helper.
		/// </summary>
		public static NModule NativeModule
		{
			get
			{
				return GetObject<NModule>(NSurveillanceModuleOf, true);
			}
		}

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceEventTypeTypeOf(out HNObject hValue);

		public static NType NSurveillanceEventTypeNativeType
		{
			get
			{
				return GetObject<NType>(NSurveillanceEventTypeTypeOf, true);
			}
		}

		/// <summary>
		/// Native code calls events through this signature, passing a pointer to detailsCount
		/// detail handles and, in pParam, the parameter that carries the managed handler; it
		/// returns a result code, with 0 meaning success.
		/// </summary>
		private delegate int NSurveillanceEventCallback(IntPtr hSurveillance, NSurveillanceEventType eventType, IntPtr arhEventDetails, int detailsCount, IntPtr pParam);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceEventCallbackTypeOf(out HNObject hValue);

		public static NType NSurveillanceEventCallbackNativeType
		{
			get
			{
				return NObject.GetObject<NType>(NSurveillanceEventCallbackTypeOf, true);
			}
		}

		/// <summary>
		/// No public property exposes this export; the static constructor uses it only to map the
		/// native composite callback type to EventHandler&lt;NSurveillanceEventArgs&gt;.
		/// </summary>
		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceCompositeEventCallbackTypeOf(out HNObject hValue);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceTypeOf(out HNObject hValue);

		public static NType NativeType
		{
			get
			{
				return GetObject<NType>(NSurveillanceTypeOf, true);
			}
		}

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceCreate(out HNObject hSurveillance);

		/// <summary>
		/// NResult.Check throws on a failure code, so a handle is returned only when native
		/// creation succeeded.
		/// </summary>
		private static HNObject Create()
		{
			HNObject handle;
			NResult.Check(NSurveillanceCreate(out handle));
			return handle;
		}

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceCreateFromConfigurationFileN(HNString hFileName, out HNObject phValue);

		/// <summary>
		/// The file name is wrapped as a native string for the duration of the call, and the
		/// wrapper is disposed once the handle has been obtained or Check has thrown.
		/// </summary>
		private static HNObject Create(string fileName)
		{
			using (var fileNameWrapper = new NStringWrapper(fileName))
			{
				HNObject handle;
				NResult.Check(NSurveillanceCreateFromConfigurationFileN(fileNameWrapper.Handle, out handle));
				return handle;
			}
		}

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceGetDeviceManager(HNObject hSurveillance, out HNObject hValue);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceAddEventEx(HNObject hSurveillance, NSurveillanceEventType eventType, HNCallback hCallback);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceRemoveEventEx(HNObject hSurveillance, NSurveillanceEventType eventType, HNCallback hCallback);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceAddIsRunningChanged(HNObject hSurveillance, HNCallback hCallback);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceRemoveIsRunningChanged(HNObject hSurveillance, HNCallback hCallback);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceStart(HNObject hSurveillance);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceStop(HNObject hSurveillance);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceIsRunning(HNObject hSurveillance, out bool pValue);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceAddTemplateN(HNObject hSurveillance, HNString hTemplateId, HNObject hTemplate);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceRemoveTemplateN(HNObject hSurveillance, HNString hTemplateId);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceRemoveAllTemplates(HNObject hSurveillance);

		[DllImport(NSurveillance.DllName)]
		private static extern int NSurveillanceGetTemplateIdsN(HNObject hSurveillance, IntPtr arhTemplateIds, int templateIdsLength);
		#endregion

		/// <summary>
		/// Every DllImport in this file, including those in the nested collection, loads its export
		/// from the library named here.
		/// </summary>
		public const string DllName = "NSurveillance";

		/// <summary>
		/// Holding the delegate in a static field keeps it reachable for as long as native code may
		/// call through it, and lets every subscription share one delegate instance.
		/// </summary>
		private static readonly NSurveillanceEventCallback eventCallback;

		private readonly SourceCollection _sources;

		/// <summary>
		/// eventCallback must be assigned before the NTypeMap.Add call that passes it as the
		/// handler for the composite callback type, or null would be registered instead.
		/// </summary>
		static NSurveillance()
		{
			eventCallback = EventCallback;

			NTypeMap.Add(NSurveillanceEventTypeTypeOf, typeof(NSurveillanceEventType));
			// The factory lambda lets the type map turn native handles of this type into
			// NSurveillance instances through the private constructor.
			NTypeMap.Add(NSurveillanceTypeOf, typeof(NSurveillance),
						 x => new NSurveillance(x),
						 typeof(NSurveillanceEventDetails),
						 typeof(NSurveillanceZone),
						 typeof(NSurveillanceSource),
			 			 typeof(Neurotec.Biometrics.NBiometricEngine));
			NTypeMap.Add(NSurveillanceCompositeEventCallbackTypeOf, typeof(EventHandler<NSurveillanceEventArgs>), eventCallback);
		}

		/// <summary>
		/// Runs on native event delivery: it gets the callback parameter from pParam, resolves the
		/// managed target for hSurveillance, and calls the stored EventHandler with the event type
		/// and details. It returns 0 on success. Any exception, including one thrown by the
		/// handler, is caught and turned into an error code by NResult.SetLastError, so it never
		/// unwinds into native code.
		/// </summary>
		private static int EventCallback(IntPtr hSurveillance, NSurveillanceEventType eventType, IntPtr arhEventDetails, int count, IntPtr pParam)
		{
			try
			{
				var param = (NTypes.CallbackParam)NTypes.GetObjectFromPointer(pParam);
				var target = param.GetTarget<NSurveillance>(hSurveillance);
				// The native array of count detail handles is wrapped only for this call, and
				// ToArray builds the managed array handed to the handler before the wrapper is
				// disposed.
				using (var details = new NObjectArray<NSurveillanceEventDetails>(arhEventDetails, count, false, false, false))
				{
					var e = new NSurveillanceEventArgs(eventType, details.ToArray());
					((EventHandler<NSurveillanceEventArgs>)param.Delegate)(target, e);
				}

				return 0;
			}
			catch (Exception ex)
			{
				return NResult.SetLastError(ex);
			}
		}

		/// <summary>
		/// Each instance creates its SourceCollection once here, so Sources always returns the same
		/// collection object.
		/// </summary>
		private NSurveillance(HNObject handle)
			: base(handle)
		{
			_sources = new SourceCollection(this);
		}

		public NSurveillance() : this(Create()) { }

		public NSurveillance(string configurationFilename) : this(Create(configurationFilename)) { }

		/// <summary>
		/// The callback handle pairs the shared static delegate with this instance and the handler,
		/// so one native delegate can serve every subscriber.
		/// </summary>
		public void AddEvent(NSurveillanceEventType eventType, EventHandler<NSurveillanceEventArgs> handler)
		{
			using (var hCallback = NTypes.CreateCallback(eventCallback, this, handler))
			{
				NResult.Check(NSurveillanceAddEventEx(SafeHandle, eventType, hCallback));
			}
		}

		/// <summary>
		/// No callback handle is kept from AddEvent; a new one is built from the same delegate,
		/// instance and handler, so removal is paired with a subscription only through the
		/// eventType and handler passed in.
		/// </summary>
		public void RemoveEvent(NSurveillanceEventType eventType, EventHandler<NSurveillanceEventArgs> handler)
		{
			using (var hCallback = NTypes.CreateCallback(eventCallback, this, handler))
			{
				NResult.Check(NSurveillanceRemoveEventEx(SafeHandle, eventType, hCallback));
			}
		}

		public void Start()
		{
			NResult.Check(NSurveillanceStart(SafeHandle));
		}

		public void Stop()
		{
			NResult.Check(NSurveillanceStop(SafeHandle));
		}

		/// <summary>
		/// A null template is rejected before any native call, but templateId is passed to native
		/// code without a check.
		/// </summary>
		public void AddTemplate(string templateId, NBuffer template)
		{
			if (template == null) throw new ArgumentNullException("template");
			using (var templateIdWrapper = new NStringWrapper(templateId))
			{
				NResult.Check(NSurveillanceAddTemplateN(SafeHandle, templateIdWrapper.Handle, template.SafeHandle));
			}
		}

		/// <summary>
		/// The byte array is wrapped in a temporary NBuffer that is disposed as soon as the NBuffer
		/// overload returns.
		/// </summary>
		public void AddTemplate(string templateId, byte[] template)
		{
			if (template == null) throw new ArgumentNullException("template");
			using (var buffer = new NBuffer(template))
			{
				AddTemplate(templateId, buffer);
			}
		}

		public void RemoveTemplate(string templateId)
		{
			using (var templateIdWrapper = new NStringWrapper(templateId))
			{
				NResult.Check(NSurveillanceRemoveTemplateN(SafeHandle, templateIdWrapper.Handle));
			}
		}

		public void RemoveAllTemplates()
		{
			NResult.Check(NSurveillanceRemoveAllTemplates(SafeHandle));
		}

		/// <summary>
		/// Uses a two-call pattern. The first call, with a null pointer and length 0, returns the
		/// number of ids, which Check passes through as its result; the second call fills an array
		/// of that size. For example, with three templates the first call returns 3, StringArray(3)
		/// is allocated, and the second call fills all three entries.
		/// </summary>
		public string[] GetTemplateIds()
		{
			int count = NResult.Check(NSurveillanceGetTemplateIdsN(SafeHandle, IntPtr.Zero, 0));
			using (var arr = new StringArray(count))
			{
				NResult.Check(NSurveillanceGetTemplateIdsN(SafeHandle, arr.Ptr, count));
				return arr.ToArray();
			}
		}

		/// <summary>
		/// The state is queried from native code on every read rather than cached.
		/// </summary>
		public bool IsRunning
		{
			get
			{
				bool result;
				NResult.Check(NSurveillanceIsRunning(SafeHandle, out result));
				return result;
			}
		}

		/// <summary>
		/// If wrapping the returned handle fails, the handle is disposed before the exception is
		/// rethrown, so the native reference is not left open.
		/// </summary>
		public NDeviceManager DeviceManager
		{
			get
			{
				HNObject handle;
				NResult.Check(NSurveillanceGetDeviceManager(SafeHandle, out handle));
				try
				{
					return FromHandle<NDeviceManager>(handle, true);
				}
				catch
				{
					handle.Dispose();
					throw;
				}
			}
		}

		public SourceCollection Sources
		{
			get
			{
				return _sources;
			}
		}

		/// <summary>
		/// Every setting below is stored as a named property on the native object; the getter and
		/// setter of each one use the same key, and the dotted prefix groups related settings.
		/// </summary>
		public int MaxThreadCount
		{
			get
			{
				return GetProperty<int>("MaxThreadCount");
			}
			set
			{
				SetProperty("MaxThreadCount", value);
			}
		}

		/// <summary>
		/// The Faces.* settings set face detection limits, thresholds and which attributes are
		/// estimated for detected faces.
		/// </summary>
		public int FacesMinimalInterOcularDistance
		{
			get
			{
				return GetProperty<int>("Faces.MinimalInterOcularDistance");
			}
			set
			{
				SetProperty("Faces.MinimalInterOcularDistance", value);
			}
		}

		public byte FacesConfidenceThreshold
		{
			get
			{
				return GetProperty<byte>("Faces.ConfidenceThreshold");
			}
			set
			{
				SetProperty("Faces.ConfidenceThreshold", value);
			}
		}

		public float FacesMaximalRoll
		{
			get
			{
				return GetProperty<float>("Faces.MaximalRoll");
			}
			set
			{
				SetProperty("Faces.MaximalRoll", value);
			}
		}

		public float FacesMaximalYaw
		{
			get
			{
				return GetProperty<float>("Faces.MaximalYaw");
			}
			set
			{
				SetProperty("Faces.MaximalYaw", value);
			}
		}

		public byte FacesQualityThreshold
		{
			get
			{
				return GetProperty<byte>("Faces.QualityThreshold");
			}
			set
			{
				SetProperty("Faces.QualityThreshold", value);
			}
		}

		public Biometrics.NTemplateSize FacesTemplateSize
		{
			get
			{
				return GetProperty<Biometrics.NTemplateSize>("Faces.TemplateSize");
			}
			set
			{
				SetProperty("Faces.TemplateSize", value);
			}
		}

		public bool FacesDetermineGender
		{
			get
			{
				return GetProperty<bool>("Faces.DetermineGender");
			}
			set
			{
				SetProperty("Faces.DetermineGender", value);
			}
		}

		public bool FacesRecognizeExpression
		{
			get
			{
				return GetProperty<bool>("Faces.RecognizeExpression");
			}
			set
			{
				SetProperty("Faces.RecognizeExpression", value);
			}
		}

		public bool FacesDetectBlink
		{
			get
			{
				return GetProperty<bool>("Faces.DetectBlink");
			}
			set
			{
				SetProperty("Faces.DetectBlink", value);
			}
		}

		public bool FacesDetectMouthOpen
		{
			get
			{
				return GetProperty<bool>("Faces.DetectMouthOpen");
			}
			set
			{
				SetProperty("Faces.DetectMouthOpen", value);
			}
		}

		public bool FacesDetectGlasses
		{
			get
			{
				return GetProperty<bool>("Faces.DetectGlasses");
			}
			set
			{
				SetProperty("Faces.DetectGlasses", value);
			}
		}

		public bool FacesDetectDarkGlasses
		{
			get
			{
				return GetProperty<bool>("Faces.DetectDarkGlasses");
			}
			set
			{
				SetProperty("Faces.DetectDarkGlasses", value);
			}
		}

		public bool FacesRecognizeEmotion
		{
			get
			{
				return GetProperty<bool>("Faces.RecognizeEmotion");
			}
			set
			{
				SetProperty("Faces.RecognizeEmotion", value);
			}
		}

		public bool FacesDetermineAge
		{
			get
			{
				return GetProperty<bool>("Faces.DetermineAge");
			}
			set
			{
				SetProperty("Faces.DetermineAge", value);
			}
		}

		/// <summary>
		/// The Matching.* settings are read and written under keys of their own, separate from the
		/// Faces.* group.
		/// </summary>
		public int MatchingThreshold
		{
			get
			{
				return GetProperty<int>("Matching.Threshold");
			}
			set
			{
				SetProperty("Matching.Threshold", value);
			}
		}

		public int MatchingMaximalResultCount
		{
			get
			{
				return GetProperty<int>("Matching.MaximalResultCount");
			}
			set
			{
				SetProperty("Matching.MaximalResultCount", value);
			}
		}

		public double MotionDetectionSensitivity
		{
			get
			{
				return GetProperty<double>("MotionDetection.Sensitivity");
			}
			set
			{
				SetProperty("MotionDetection.Sensitivity", value);
			}
		}

		/// <summary>
		/// Each event below translates += and -= into AddEvent and RemoveEvent with a fixed
		/// NSurveillanceEventType, so every subscription becomes a separate native registration.
		/// </summary>
		public event EventHandler<NSurveillanceEventArgs> Any
		{
			add
			{
				AddEvent(NSurveillanceEventType.Any, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.Any, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> ImageCaptured
		{
			add
			{
				AddEvent(NSurveillanceEventType.ImageCaptured, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.ImageCaptured, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> FacesDetected
		{
			add
			{
				AddEvent(NSurveillanceEventType.FacesDetected, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.FacesDetected, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> SubjectAppeared
		{
			add
			{
				AddEvent(NSurveillanceEventType.SubjectAppeared, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.SubjectAppeared, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> SubjectTrack
		{
			add
			{
				AddEvent(NSurveillanceEventType.SubjectTrack, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.SubjectTrack, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> SubjectDisappeared
		{
			add
			{
				AddEvent(NSurveillanceEventType.SubjectDisappeared, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.SubjectDisappeared, value);
			}
		}

		/// <summary>
		/// The handler here is an EventHandler&lt;EventArgs&gt;, so it is wrapped with NObject's
		/// shared callback instead of eventCallback and is registered through dedicated native add
		/// and remove functions rather than the event-type ones.
		/// </summary>
		public event EventHandler<EventArgs> IsRunningChanged
		{
			add
			{
				using (var callback = NTypes.CreateCallback(NObject.callback, this, value))
				{
					NResult.Check(NSurveillanceAddIsRunningChanged(SafeHandle, callback));
				}
			}
			remove
			{
				using (var callback = NTypes.CreateCallback(NObject.callback, this, value))
				{
					NResult.Check(NSurveillanceRemoveIsRunningChanged(SafeHandle, callback));
				}
			}
		}

		public event EventHandler<NSurveillanceEventArgs> ZoneEnter
		{
			add
			{
				AddEvent(NSurveillanceEventType.ZoneEnter, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.ZoneEnter, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> ZoneLeave
		{
			add
			{
				AddEvent(NSurveillanceEventType.ZoneLeave, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.ZoneLeave, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> ZoneCross
		{
			add
			{
				AddEvent(NSurveillanceEventType.ZoneCross, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.ZoneCross, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> ZoneCrossForward
		{
			add
			{
				AddEvent(NSurveillanceEventType.ZoneCrossForward, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.ZoneCrossForward, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> ZoneCrossBackward
		{
			add
			{
				AddEvent(NSurveillanceEventType.ZoneCrossBackward, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.ZoneCrossBackward, value);
			}
		}

		public event EventHandler<NSurveillanceEventArgs> MotionDetectionStarted
		{
			add
			{
				AddEvent(NSurveillanceEventType.MotionDetectionStarted, value);
			}
			remove
			{
				RemoveEvent(NSurveillanceEventType.MotionDetectionStarted, value);
			}
		}

		/// <summary>
		/// Adapts the engine's native source list to the base collection class, which calls these
		/// overrides. The Supports* properties route adding through the index-returning call and
		/// bulk reads through the native-allocated array. Set, Insert, RemoveRange, capacity and
		/// the other unsupported operations throw NotSupportedException.
		/// </summary>
		public sealed class SourceCollection : Neurotec.Collections.ObjectModel.NObjectCollection<NSurveillanceSource>
		{
			#region Collection Items

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceGetSourceCount(HNObject hSurveillance, out int value);

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceGetSources(HNObject hSurveillance, out IntPtr arhValues, out int valueCount);

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceAddSource(HNObject hSurveillance, HNObject value, out int outIndex);

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceGetSource(HNObject hSurveillance, int index, out HNObject value);

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceRemoveSourceAt(HNObject hSurveillance, int index);

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceClearSources(HNObject hSurveillance);

			#endregion

			internal SourceCollection(NSurveillance owner)
				: base(owner)
			{
			}

			/// <summary>
			/// Maps an owning NSurveillance back to its single Sources instance.
			/// </summary>
			protected override Func<NObject, object> GetObjectToCollection()
			{
				return (obj) => ((NSurveillance)obj).Sources;
			}

			protected override int GetNative(HNObject handle, int index, out HNObject hValue)
			{
				return NSurveillanceGetSource(handle, index, out hValue);
			}

			/// <summary>
			/// SupportsGetAllOut returns true, so bulk reads go through GetAllOutNative, where
			/// native code returns the array pointer and count; this caller-buffer variant is not
			/// supported.
			/// </summary>
			protected override int GetAllNative(HNObject handle, IntPtr arValues, int valuesLength)
			{
				throw new NotSupportedException();
			}

			protected override int GetAllOutNative(HNObject handle, out IntPtr arhValues, out int valueCount)
			{
				return NSurveillanceGetSources(handle, out arhValues, out valueCount);
			}

			protected override bool SupportsGetAllOut
			{
				get { return true; }
			}

			protected override int SetNative(HNObject handle, int index, HNObject hValue)
			{
				throw new NotSupportedException();
			}

			/// <summary>
			/// SupportsAddWithOutIndex returns true, so additions go through AddWithOutIndexNative,
			/// which also reports the index the new source received.
			/// </summary>
			protected override int AddNative(HNObject handle, HNObject hValue)
			{
				throw new NotSupportedException();
			}

			protected override int AddWithOutIndexNative(HNObject handle, HNObject hValue, out int index)
			{
				return NSurveillanceAddSource(handle, hValue, out index);
			}

			protected override bool SupportsAddWithOutIndex
			{
				get { return true; }
			}

			protected override int InsertNative(HNObject handle, int index, HNObject hValue)
			{
				throw new NotSupportedException();
			}

			/// <summary>
			/// Removing by value has no native counterpart; RemoveAtNative and ClearNative are the
			/// removal routes that reach native code.
			/// </summary>
			protected override int RemoveWithOutIndexNative(HNObject handle, HNObject hValue, out int index)
			{
				throw new NotSupportedException();
			}

			protected override int GetCountNative(HNObject handle, out int value)
			{
				return NSurveillanceGetSourceCount(handle, out value);
			}

			/// <summary>
			/// No native function exposes the source list's capacity, so both capacity accessors
			/// throw.
			/// </summary>
			protected override int GetCapacityNative(HNObject handle, out int value)
			{
				throw new NotSupportedException();
			}

			protected override int SetCapacityNative(HNObject handle, int value)
			{
				throw new NotSupportedException();
			}

			protected override int RemoveAtNative(HNObject handle, int index)
			{
				return NSurveillanceRemoveSourceAt(handle, index);
			}

			protected override int RemoveRangeNative(HNObject handle, int index, int count)
			{
				throw new NotSupportedException();
			}

			protected override int ClearNative(HNObject handle)
			{
				return NSurveillanceClearSources(handle);
			}

			#region These are event handlers - do not write another wrapper for them

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceAddSourceCollectionChanged(HNObject hSurveillance, HNCallback hCallback);

			/// <summary>
			/// Collection-change subscriptions go to the engine's own source-list change callbacks,
			/// enabled by SupportsCollectionChanged returning true.
			/// </summary>
			protected override int AddCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				return NSurveillanceAddSourceCollectionChanged(hObject, hCallback);
			}

			[DllImport(NSurveillance.DllName)]
			private static extern int NSurveillanceRemoveSourceCollectionChanged(HNObject hSurveillance, HNCallback hCallback);

			protected override int RemoveCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				return NSurveillanceRemoveSourceCollectionChanged(hObject, hCallback);
			}

			protected override bool SupportsCollectionChanged
			{
				get { return true; }
			}

			#endregion
		}
	}
}

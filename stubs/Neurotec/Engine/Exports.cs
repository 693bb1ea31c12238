// Engine stand-in: the functions of the native library NSurveillance, written in C#. Each method
// here is registered by name with libNSurveillance.so (NSurveillance.c), whose exported function
// of that name jumps to it. Handles and out values travel as pointers; a failure records its
// exception and returns a negative code (NResult).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Neurotec.Interop;

namespace Neurotec.Engine
{
	internal static partial class Exports
	{
		#region Registration

		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int P(IntPtr a);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int PP(IntPtr a, IntPtr b);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int PPP(IntPtr a, IntPtr b, IntPtr c);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int PI(IntPtr a, int b);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int PIP(IntPtr a, int b, IntPtr c);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int PPI(IntPtr a, IntPtr b, int c);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int PD(IntPtr a, double b);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int PDDDPPP(IntPtr a, double b, double c, double d, IntPtr e, IntPtr f, IntPtr g);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)] private delegate int IIPIPIPP(int a, int b, IntPtr c, int d, IntPtr e, int f, IntPtr g, IntPtr h);

		private static readonly List<Delegate> registered = new List<Delegate>();

		[DllImport("NSurveillance")]
		private static extern int NStubSet([MarshalAs(UnmanagedType.LPStr)] string name, IntPtr function);

		/// <summary>Hands every function of this class to the native library, once.</summary>
		public static void Register()
		{
			Type[] signatures = typeof(Exports).GetNestedTypes(BindingFlags.NonPublic).Where(t => t.BaseType == typeof(MulticastDelegate)).ToArray();
			foreach (MethodInfo method in typeof(Exports).GetMethods(BindingFlags.NonPublic | BindingFlags.Static).Where(m => m.Name.StartsWith("N") && m.Name != "NStubSet"))
			{
				Type[] parameters = method.GetParameters().Select(p => p.ParameterType).ToArray();
				Type signature = signatures.FirstOrDefault(t => t.GetMethod("Invoke").GetParameters().Select(p => p.ParameterType).SequenceEqual(parameters));
				if (signature == null) throw new MissingMethodException("No delegate type for the signature of " + method.Name);
				Delegate function = Delegate.CreateDelegate(signature, method);
				registered.Add(function);
				if (NStubSet(method.Name, Marshal.GetFunctionPointerForDelegate(function)) != 0)
				{
					throw new EntryPointNotFoundException("libNSurveillance has no forwarder for " + method.Name);
				}
			}
		}

		#endregion

		#region Helpers

		private static int Run(Action action)
		{
			try
			{
				action();
				return 0;
			}
			catch (Exception ex)
			{
				return NResult.SetLastError(ex);
			}
		}

		private static int Run(Func<int> function)
		{
			try
			{
				return function();
			}
			catch (Exception ex)
			{
				return NResult.SetLastError(ex);
			}
		}

		private static T O<T>(IntPtr handle) where T : NativeObject
		{
			if (handle == IntPtr.Zero) throw new ArgumentNullException("handle");
			var value = NativeObject.FromHandle(handle) as T;
			if (value == null) throw new ArgumentException("The object is not a " + typeof(T).Name, "handle");
			return value;
		}

		private static T OrNull<T>(IntPtr handle) where T : NativeObject
		{
			return handle == IntPtr.Zero ? null : O<T>(handle);
		}

		private static string Str(IntPtr handle)
		{
			return handle == IntPtr.Zero ? null : O<NativeString>(handle).Value;
		}

		private static void Out(IntPtr p, int value)
		{
			Marshal.WriteInt32(p, value);
		}

		private static void Out(IntPtr p, long value)
		{
			Marshal.WriteInt64(p, value);
		}

		private static void Out(IntPtr p, double value)
		{
			Marshal.WriteInt64(p, BitConverter.DoubleToInt64Bits(value));
		}

		private static void Out(IntPtr p, bool value)
		{
			Marshal.WriteInt32(p, value ? 1 : 0);
		}

		private static void Out(IntPtr p, NativeObject value)
		{
			Marshal.WriteIntPtr(p, value == null ? IntPtr.Zero : value.NewHandle());
		}

		private static void Out(IntPtr p, string value)
		{
			Out(p, value == null ? null : new NativeString(value));
		}

		/// <summary>A new native array of new handles; the caller frees both.</summary>
		private static void Out(IntPtr pArray, IntPtr pCount, IEnumerable<NativeObject> values)
		{
			NativeObject[] items = values.ToArray();
			IntPtr array = Marshal.AllocHGlobal(Math.Max(1, items.Length) * IntPtr.Size);
			for (int i = 0; i < items.Length; i++) Marshal.WriteIntPtr(array, i * IntPtr.Size, items[i].NewHandle());
			Marshal.WriteIntPtr(pArray, array);
			Out(pCount, items.Length);
		}

		private static void OutStructs<T>(IntPtr pArray, IntPtr pCount, T[] items) where T : struct
		{
			int size = Marshal.SizeOf(typeof(T));
			IntPtr array = Marshal.AllocHGlobal(Math.Max(1, items.Length) * size);
			for (int i = 0; i < items.Length; i++) Marshal.StructureToPtr(items[i], array + i * size, false);
			Marshal.WriteIntPtr(pArray, array);
			Out(pCount, items.Length);
		}

		private static Point ReadPoint(IntPtr p)
		{
			return new Point(Marshal.ReadInt32(p), Marshal.ReadInt32(p, 4));
		}

		private static T At<T>(List<T> list, int index)
		{
			lock (list)
			{
				if (index < 0 || index >= list.Count) throw new ArgumentOutOfRangeException("index");
				return list[index];
			}
		}

		#endregion

		#region NSurveillance

		private static int NSurveillanceCreate(IntPtr pValue)
		{
			return Run(() => Out(pValue, new SurveillanceObj()));
		}

		private static int NSurveillanceCreateFromConfigurationFileN(IntPtr hFileName, IntPtr pValue)
		{
			return Run(() => Out(pValue, Configuration.Load(Str(hFileName))));
		}

		private static int NSurveillanceGetDeviceManager(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<SurveillanceObj>(h).DeviceManager));
		}

		private static int NSurveillanceAddEventEx(IntPtr h, int eventType, IntPtr hCallback)
		{
			return Run(() => O<SurveillanceObj>(h).EventCallbacks(eventType).Add(O<NativeCallback>(hCallback)));
		}

		private static int NSurveillanceRemoveEventEx(IntPtr h, int eventType, IntPtr hCallback)
		{
			return Run(() => O<SurveillanceObj>(h).EventCallbacks(eventType).Remove(O<NativeCallback>(hCallback)));
		}

		private static int NSurveillanceAddIsRunningChanged(IntPtr h, IntPtr hCallback)
		{
			return Run(() => O<SurveillanceObj>(h).IsRunningChanged.Add(O<NativeCallback>(hCallback)));
		}

		private static int NSurveillanceRemoveIsRunningChanged(IntPtr h, IntPtr hCallback)
		{
			return Run(() => O<SurveillanceObj>(h).IsRunningChanged.Remove(O<NativeCallback>(hCallback)));
		}

		private static int NSurveillanceStart(IntPtr h)
		{
			return Run(() => O<SurveillanceObj>(h).Start());
		}

		private static int NSurveillanceStop(IntPtr h)
		{
			return Run(() => O<SurveillanceObj>(h).Stop());
		}

		private static int NSurveillanceIsRunning(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<SurveillanceObj>(h).IsRunning));
		}

		private static int NSurveillanceAddTemplateN(IntPtr h, IntPtr hId, IntPtr hTemplate)
		{
			return Run(() =>
			{
				string id = Str(hId);
				if (id == null) throw new ArgumentNullException("templateId");
				byte[] template = (byte[])O<NativeBuffer>(hTemplate).Data.Clone();
				List<KeyValuePair<string, byte[]>> templates = O<SurveillanceObj>(h).Templates;
				lock (templates)
				{
					if (templates.Any(x => x.Key == id)) throw new ArgumentException("A template with id '" + id + "' is already added", "templateId");
					templates.Add(new KeyValuePair<string, byte[]>(id, template));
				}
			});
		}

		private static int NSurveillanceRemoveTemplateN(IntPtr h, IntPtr hId)
		{
			return Run(() =>
			{
				string id = Str(hId);
				List<KeyValuePair<string, byte[]>> templates = O<SurveillanceObj>(h).Templates;
				lock (templates)
				{
					if (templates.RemoveAll(x => x.Key == id) == 0) throw new ArgumentException("No template with id '" + id + "'", "templateId");
				}
			});
		}

		private static int NSurveillanceRemoveAllTemplates(IntPtr h)
		{
			return Run(() =>
			{
				List<KeyValuePair<string, byte[]>> templates = O<SurveillanceObj>(h).Templates;
				lock (templates) templates.Clear();
			});
		}

		/// <summary>Returns the number of ids; with a buffer, fills it (too small a buffer fails).</summary>
		private static int NSurveillanceGetTemplateIdsN(IntPtr h, IntPtr arhIds, int length)
		{
			return Run(() =>
			{
				List<KeyValuePair<string, byte[]>> templates = O<SurveillanceObj>(h).Templates;
				string[] ids;
				lock (templates) ids = templates.Select(x => x.Key).ToArray();
				if (arhIds == IntPtr.Zero) return ids.Length;
				if (length < ids.Length) throw new ArgumentException("The buffer is too small for the template ids", "length");
				for (int i = 0; i < ids.Length; i++) Out(arhIds + i * IntPtr.Size, ids[i]);
				return ids.Length;
			});
		}

		private static int NSurveillanceGetSourceCount(IntPtr h, IntPtr pValue)
		{
			return Run(() =>
			{
				List<SourceObj> sources = O<SurveillanceObj>(h).Sources;
				lock (sources) Out(pValue, sources.Count);
			});
		}

		private static int NSurveillanceGetSources(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() =>
			{
				List<SourceObj> sources = O<SurveillanceObj>(h).Sources;
				lock (sources) Out(pArray, pCount, sources.ToArray());
			});
		}

		private static int NSurveillanceAddSource(IntPtr h, IntPtr hSource, IntPtr pIndex)
		{
			return Run(() => Out(pIndex, O<SurveillanceObj>(h).AddSource(O<SourceObj>(hSource))));
		}

		private static int NSurveillanceGetSource(IntPtr h, int index, IntPtr pValue)
		{
			return Run(() => Out(pValue, At(O<SurveillanceObj>(h).Sources, index)));
		}

		private static int NSurveillanceRemoveSourceAt(IntPtr h, int index)
		{
			return Run(() =>
			{
				SurveillanceObj surveillance = O<SurveillanceObj>(h);
				At(surveillance.Sources, index);
				surveillance.RemoveSourceAt(index);
			});
		}

		private static int NSurveillanceClearSources(IntPtr h)
		{
			return Run(() =>
			{
				SurveillanceObj surveillance = O<SurveillanceObj>(h);
				lock (surveillance.Sources)
				{
					while (surveillance.Sources.Count > 0) surveillance.RemoveSourceAt(0);
				}
			});
		}

		#endregion

		#region NSurveillanceSource

		private static int NSurveillanceSourceCreate(IntPtr pValue)
		{
			return Run(() => Out(pValue, new SourceObj(0)));
		}

		private static int NSurveillanceSourceCreateFromCamera(IntPtr hCamera, int trackingType, IntPtr pValue)
		{
			return Run(() => Out(pValue, new SourceObj(trackingType) { Camera = O<CameraObj>(hCamera) }));
		}

		private static int NSurveillanceSourceCreateFromMediaReader(IntPtr hReader, int trackingType, IntPtr pValue)
		{
			return Run(() => Out(pValue, new SourceObj(trackingType) { Video = O<MediaReaderObj>(hReader) }));
		}

		private static int NSurveillanceSourceGetType(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, (int)O<SourceObj>(h).Type));
		}

		private static int NSurveillanceSourceSetCamera(IntPtr h, IntPtr hCamera)
		{
			return Run(() => O<SourceObj>(h).Camera = OrNull<CameraObj>(hCamera));
		}

		private static int NSurveillanceSourceGetCamera(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<SourceObj>(h).Camera));
		}

		private static int NSurveillanceSourceSetVideo(IntPtr h, IntPtr hVideo)
		{
			return Run(() => O<SourceObj>(h).Video = OrNull<MediaReaderObj>(hVideo));
		}

		private static int NSurveillanceSourceGetVideo(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<SourceObj>(h).Video));
		}

		private static int NSurveillanceSourceGetLength(IntPtr h, IntPtr pValue)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				Out(pValue, source.Type == SourceType.Video ? source.Frames.Length.Ticks : 0L);
			});
		}

		private static int NSurveillanceSourceGetPosition(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<SourceObj>(h).Position.Ticks));
		}

		private static int NSurveillanceSourceSetCurrentFormat(IntPtr h, IntPtr hFormat)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				FormatObj format = OrNull<FormatObj>(hFormat);
				if (format != null && !source.GetFormats().Contains(format)) throw new ArgumentException("The source does not offer format " + format, "value");
				source.CurrentFormat = format;
			});
		}

		private static int NSurveillanceSourceGetCurrentFormat(IntPtr h, IntPtr pValue)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				Out(pValue, source.CurrentFormat ?? source.GetFormats().FirstOrDefault());
			});
		}

		private static int NSurveillanceSourceGetFormats(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() => Out(pArray, pCount, O<SourceObj>(h).GetFormats()));
		}

		private static int NSurveillanceSourceGetState(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, (int)O<SourceObj>(h).State));
		}

		private static int NSurveillanceSourceSetTrackingType(IntPtr h, int trackingType)
		{
			return Run(() => O<SourceObj>(h).TrackingType = trackingType);
		}

		private static int NSurveillanceSourceGetTrackingType(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<SourceObj>(h).TrackingType));
		}

		private static int NSurveillanceSourceGetError(IntPtr h, IntPtr pValue)
		{
			return Run(() =>
			{
				Exception error = O<SourceObj>(h).Error;
				Out(pValue, error == null ? null : new NativeError(error));
			});
		}

		private static int NSurveillanceSourceAddIsCapturingChanged(IntPtr h, IntPtr hCallback)
		{
			return Run(() => O<SourceObj>(h).IsCapturingChanged.Add(O<NativeCallback>(hCallback)));
		}

		private static int NSurveillanceSourceRemoveIsCapturingChanged(IntPtr h, IntPtr hCallback)
		{
			return Run(() => O<SourceObj>(h).IsCapturingChanged.Remove(O<NativeCallback>(hCallback)));
		}

		private static int NSurveillanceSourceGetZoneCount(IntPtr h, IntPtr pValue)
		{
			return Run(() =>
			{
				List<ZoneObj> zones = O<SourceObj>(h).Zones;
				lock (zones) Out(pValue, zones.Count);
			});
		}

		private static int NSurveillanceSourceGetZones(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() =>
			{
				List<ZoneObj> zones = O<SourceObj>(h).Zones;
				lock (zones) Out(pArray, pCount, zones.ToArray());
			});
		}

		private static int NSurveillanceSourceAddZone(IntPtr h, IntPtr hZone, IntPtr pIndex)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				ZoneObj zone = O<ZoneObj>(hZone);
				lock (source.Zones)
				{
					zone.Owner = source;
					source.Zones.Add(zone);
					Out(pIndex, source.Zones.Count - 1);
				}
			});
		}

		private static int NSurveillanceSourceInsertZone(IntPtr h, int index, IntPtr hZone)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				ZoneObj zone = O<ZoneObj>(hZone);
				lock (source.Zones)
				{
					source.Zones.Insert(index, zone);
					zone.Owner = source;
				}
			});
		}

		private static int NSurveillanceSourceGetZone(IntPtr h, int index, IntPtr pValue)
		{
			return Run(() => Out(pValue, At(O<SourceObj>(h).Zones, index)));
		}

		private static int NSurveillanceSourceSetZone(IntPtr h, int index, IntPtr hZone)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				ZoneObj zone = O<ZoneObj>(hZone);
				lock (source.Zones)
				{
					At(source.Zones, index).Owner = null;
					source.Zones[index] = zone;
					zone.Owner = source;
				}
			});
		}

		private static int NSurveillanceSourceRemoveZoneAt(IntPtr h, int index)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				lock (source.Zones)
				{
					At(source.Zones, index).Owner = null;
					source.Zones.RemoveAt(index);
				}
			});
		}

		private static int NSurveillanceSourceClearZones(IntPtr h)
		{
			return Run(() =>
			{
				SourceObj source = O<SourceObj>(h);
				lock (source.Zones)
				{
					source.Zones.ForEach(x => x.Owner = null);
					source.Zones.Clear();
				}
			});
		}

		#endregion

		#region NSurveillanceZone

		private static int NSurveillanceZoneCreate(IntPtr pValue)
		{
			return Run(() => Out(pValue, new ZoneObj()));
		}

		private static int NSurveillanceZoneGetId(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<ZoneObj>(h).Id));
		}

		private static int NSurveillanceZoneSetId(IntPtr h, IntPtr hId)
		{
			return Run(() => O<ZoneObj>(h).Id = Str(hId));
		}

		private static int NSurveillanceZoneGetType(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<ZoneObj>(h).Type));
		}

		private static int NSurveillanceZoneSetType(IntPtr h, int type)
		{
			return Run(() => O<ZoneObj>(h).Type = type);
		}

		private static int NSurveillanceZoneGetPointCount(IntPtr h, IntPtr pValue)
		{
			return Run(() =>
			{
				List<Point> points = O<ZoneObj>(h).Points;
				lock (points) Out(pValue, points.Count);
			});
		}

		private static int NSurveillanceZoneGetPoint(IntPtr h, int index, IntPtr pValue)
		{
			return Run(() => Marshal.StructureToPtr(At(O<ZoneObj>(h).Points, index), pValue, false));
		}

		private static int NSurveillanceZoneGetPoints(IntPtr h, IntPtr pArray, IntPtr pCount)
		{
			return Run(() =>
			{
				List<Point> points = O<ZoneObj>(h).Points;
				lock (points) OutStructs(pArray, pCount, points.ToArray());
			});
		}

		private static int NSurveillanceZoneSetPoint(IntPtr h, int index, IntPtr pPoint)
		{
			return Run(() =>
			{
				List<Point> points = O<ZoneObj>(h).Points;
				lock (points)
				{
					At(points, index);
					points[index] = ReadPoint(pPoint);
				}
			});
		}

		private static int NSurveillanceZoneAddPoint(IntPtr h, IntPtr pPoint, IntPtr pIndex)
		{
			return Run(() =>
			{
				List<Point> points = O<ZoneObj>(h).Points;
				lock (points)
				{
					points.Add(ReadPoint(pPoint));
					Out(pIndex, points.Count - 1);
				}
			});
		}

		private static int NSurveillanceZoneInsertPoint(IntPtr h, int index, IntPtr pPoint)
		{
			return Run(() =>
			{
				List<Point> points = O<ZoneObj>(h).Points;
				lock (points) points.Insert(index, ReadPoint(pPoint));
			});
		}

		private static int NSurveillanceZoneRemovePointAt(IntPtr h, int index)
		{
			return Run(() =>
			{
				List<Point> points = O<ZoneObj>(h).Points;
				lock (points)
				{
					At(points, index);
					points.RemoveAt(index);
				}
			});
		}

		private static int NSurveillanceZoneClearPoints(IntPtr h)
		{
			return Run(() =>
			{
				List<Point> points = O<ZoneObj>(h).Points;
				lock (points) points.Clear();
			});
		}

		#endregion

		#region Calibration

		private static int NCalibrationParamsGetDefault(IntPtr pValue)
		{
			return Run(() => Marshal.Copy(CalibrationParams.Default.ToArray(), 0, pValue, CalibrationParams.FieldCount));
		}

		private static int NCameraCalibrationCreate(IntPtr pValue)
		{
			return Run(() => Out(pValue, new CalibrationObj()));
		}

		private static int NCameraCalibrationCalibrate(int width, int height, IntPtr arHeights, int heightsCount, IntPtr arLengths, int lengthsCount, IntPtr pParams, IntPtr pValue)
		{
			return Run(() => Out(pValue, CalibrationObj.Calibrate(width, height, Segment.Read(arLengths, lengthsCount), Segment.Read(arHeights, heightsCount), CalibrationParams.Read(pParams))));
		}

		private static int NCameraCalibrationGetWidth(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<CalibrationObj>(h).Width));
		}

		private static int NCameraCalibrationSetWidth(IntPtr h, int value)
		{
			return Run(() => O<CalibrationObj>(h).Width = value);
		}

		private static int NCameraCalibrationGetHeight(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<CalibrationObj>(h).Height));
		}

		private static int NCameraCalibrationSetHeight(IntPtr h, int value)
		{
			return Run(() => O<CalibrationObj>(h).Height = value);
		}

		private static int NCameraCalibrationGetHorizontalFieldOfView(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<CalibrationObj>(h).HorizontalFieldOfView));
		}

		private static int NCameraCalibrationSetHorizontalFieldOfView(IntPtr h, double value)
		{
			return Run(() => O<CalibrationObj>(h).HorizontalFieldOfView = value);
		}

		private static int NCameraCalibrationGetInstalationHeight(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<CalibrationObj>(h).InstallationHeight));
		}

		private static int NCameraCalibrationSetInstalationHeight(IntPtr h, double value)
		{
			return Run(() => O<CalibrationObj>(h).InstallationHeight = value);
		}

		private static int NCameraCalibrationGetTilt(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<CalibrationObj>(h).Tilt));
		}

		private static int NCameraCalibrationSetTilt(IntPtr h, double value)
		{
			return Run(() => O<CalibrationObj>(h).Tilt = value);
		}

		private static int NCameraCalibrationGetRoll(IntPtr h, IntPtr pValue)
		{
			return Run(() => Out(pValue, O<CalibrationObj>(h).Roll));
		}

		private static int NCameraCalibrationSetRoll(IntPtr h, double value)
		{
			return Run(() => O<CalibrationObj>(h).Roll = value);
		}

		private static int NCameraCalibrationTryGetProjection(IntPtr h, double x, double y, double z, IntPtr pX, IntPtr pY, IntPtr pResult)
		{
			return Run(() =>
			{
				double rx, ry;
				bool result = O<CalibrationObj>(h).TryProject(x, y, z, out rx, out ry);
				Out(pX, rx);
				Out(pY, ry);
				Out(pResult, result);
			});
		}

		#endregion
	}
}

// Stand-in for the SDK's NObject (the base of every wrapper over a native object), NType, NModule,
// NPropertyBag and Neurotec.IO.NBuffer.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using Neurotec.Engine;
using Neurotec.Interop;

namespace Neurotec
{
	public class NObject : IDisposable, INotifyPropertyChanged
	{
		public delegate int GetObjectPlain(out HNObject hValue);
		public delegate NObject FromHandlePlain(HNObject handle);
		protected delegate int HandleOutObject(HNObject handle, out HNObject hValue);
		protected delegate int HandleInObject(HNObject handle, HNObject hValue);
		protected delegate int HandleOutString(HNObject handle, out HNString hValue);
		protected delegate int HandleInString(HNObject handle, HNString hValue);
		protected delegate int HandleOutArray(HNObject handle, out IntPtr arhValues, out int count);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		protected delegate int NObjectCallback(IntPtr hObject, IntPtr pParam);
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		internal delegate int PropertyChangedCallback(IntPtr hObject, IntPtr hName, IntPtr pParam);

		/// <summary>The callback of plain events (EventHandler of EventArgs) raised by native objects.</summary>
		protected static readonly NObjectCallback callback = OnCallback;
		private static readonly PropertyChangedCallback propertyChangedCallback = OnPropertyChanged;

		protected NObject(HNObject handle)
		{
			if (handle == null || handle.IsInvalid) throw new ArgumentNullException("handle");
			SafeHandle = handle;
		}

		public HNObject SafeHandle { get; private set; }

		internal NativeObject Native
		{
			get { return SafeHandle.Target; }
		}

		public NObject Owner
		{
			get
			{
				NativeObject owner = Native.Owner;
				return owner == null ? null : FromHandle<NObject>(new HNObject(owner.NewHandle(), true));
			}
		}

		#region Wrapping handles

		public static T FromHandle<T>(HNObject handle) where T : NObject
		{
			return FromHandle<T>(handle, true);
		}

		/// <summary>
		/// ownsHandle is ignored in this stub; whether the native reference is released rests only
		/// on how the HNObject itself was created, whereas the SDK uses this flag to decide whether
		/// the wrapper owns the handle.
		/// </summary>
		public static T FromHandle<T>(HNObject handle, bool ownsHandle) where T : NObject
		{
			if (handle == null || handle.IsInvalid) return null;
			return (T)NTypeMap.Wrap(handle, typeof(T));
		}

		public static HNObject ToHandle(NObject value)
		{
			return value == null ? new HNObject() : value.SafeHandle;
		}

		/// <summary>
		/// ownsHandle is ignored here too, and FromHandle is called with the default, which is
		/// ignored as well.
		/// </summary>
		public static T GetObject<T>(GetObjectPlain getter, bool ownsHandle) where T : NObject
		{
			HNObject handle;
			NResult.Check(getter(out handle));
			return FromHandle<T>(handle);
		}

		protected T GetObject<T>(HandleOutObject getter) where T : NObject
		{
			return GetObject<T>(getter, false);
		}

		protected T GetObject<T>(HandleOutObject getter, bool cache) where T : NObject
		{
			HNObject handle;
			NResult.Check(getter(SafeHandle, out handle));
			return FromHandle<T>(handle);
		}

		protected T[] GetObjects<T>(HandleOutArray getter) where T : NObject
		{
			IntPtr array;
			int count;
			NResult.Check(getter(SafeHandle, out array, out count));
			using (var objects = new NObjectArray<T>(array, count, true, true, false))
			{
				return objects.ToArray();
			}
		}

		protected void SetObject<T>(HandleInObject setter, T value) where T : NObject
		{
			NResult.Check(setter(SafeHandle, ToHandle(value)));
		}

		protected string GetString(HandleOutString getter)
		{
			HNString value;
			NResult.Check(getter(SafeHandle, out value));
			using (value)
			{
				return value.ToString();
			}
		}

		protected void SetString(HandleInString setter, string value)
		{
			using (var wrapper = new NStringWrapper(value))
			{
				NResult.Check(setter(SafeHandle, wrapper.Handle));
			}
		}

		#endregion

		#region Properties by name

		public T GetProperty<T>(string name)
		{
			return (T)NativeProperties.Convert(Native.Properties.Get(name), typeof(T));
		}

		public void SetProperty(string name, object value)
		{
			Native.Properties.Set(name, value);
		}

		public void ResetProperty(string name)
		{
			Native.Properties.Reset(name);
		}

		public void CaptureProperties(NPropertyBag properties)
		{
			foreach (string name in Native.Properties.Names)
			{
				properties[name] = Native.Properties.Get(name);
			}
		}

		#endregion

		#region Events

		private static int OnCallback(IntPtr hObject, IntPtr pParam)
		{
			try
			{
				var param = (NTypes.CallbackParam)NTypes.GetObjectFromPointer(pParam);
				((EventHandler<EventArgs>)param.Delegate)(param.GetTarget<NObject>(hObject), EventArgs.Empty);
				return 0;
			}
			catch (Exception ex)
			{
				return NResult.SetLastError(ex);
			}
		}

		private static int OnPropertyChanged(IntPtr hObject, IntPtr hName, IntPtr pParam)
		{
			try
			{
				var param = (NTypes.CallbackParam)NTypes.GetObjectFromPointer(pParam);
				((PropertyChangedEventHandler)param.Delegate)(param.GetTarget<NObject>(hObject), new PropertyChangedEventArgs(new HNString(hName, false).ToString()));
				return 0;
			}
			catch (Exception ex)
			{
				return NResult.SetLastError(ex);
			}
		}

		public event PropertyChangedEventHandler PropertyChanged
		{
			add
			{
				using (var hCallback = NTypes.CreateCallback(propertyChangedCallback, this, value))
				{
					Native.PropertyChanged.Add(hCallback);
				}
			}
			remove
			{
				using (var hCallback = NTypes.CreateCallback(propertyChangedCallback, this, value))
				{
					Native.PropertyChanged.Remove(hCallback);
				}
			}
		}

		#endregion

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing) SafeHandle.Dispose();
		}

		/// <summary>Wrappers of the same native object are equal.</summary>
		public override bool Equals(object obj)
		{
			var other = obj as NObject;
			return other != null && ReferenceEquals(Native, other.Native);
		}

		public override int GetHashCode()
		{
			return Native.GetHashCode();
		}

		public override string ToString()
		{
			return Native.ToString();
		}
	}

	public sealed class NType : NObject
	{
		private NType(HNObject handle) : base(handle) { }
	}

	public sealed class NModule : NObject
	{
		private NModule(HNObject handle) : base(handle) { }
	}

	/// <summary>Named property values, as text "Name=Value;Name=Value".</summary>
	public sealed class NPropertyBag : Dictionary<string, object>
	{
		public NPropertyBag() : base(StringComparer.OrdinalIgnoreCase) { }

		public static NPropertyBag Parse(string value)
		{
			var bag = new NPropertyBag();
			foreach (string pair in (value ?? string.Empty).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries))
			{
				int i = pair.IndexOf('=');
				if (i <= 0) throw new FormatException("Property expected as Name=Value: " + pair);
				bag[pair.Substring(0, i).Trim()] = pair.Substring(i + 1).Trim();
			}
			return bag;
		}

		public void ApplyTo(NObject target)
		{
			foreach (KeyValuePair<string, object> property in this)
			{
				target.SetProperty(property.Key, property.Value);
			}
		}

		public override string ToString()
		{
			return string.Join(";", this.Select(x => x.Key + "=" + Convert.ToString(x.Value, CultureInfo.InvariantCulture)));
		}
	}
}

namespace Neurotec.IO
{
	public sealed class NBuffer : NObject
	{
		private NBuffer(HNObject handle) : base(handle) { }

		public NBuffer(byte[] value) : base(new HNObject(new NativeBuffer((byte[])value.Clone()).NewHandle(), true)) { }

		public byte[] ToArray()
		{
			return (byte[])((NativeBuffer)Native).Data.Clone();
		}

		/// <summary>The address of the bytes, fixed while the buffer lives.</summary>
		public IntPtr Ptr
		{
			get { return ((NativeBuffer)Native).Pin(); }
		}
	}
}

// Engine stand-in: the "native" objects behind the SDK's handles. A handle is a GCHandle to one of
// these objects; references are counted, and the GCHandle is freed with the last one.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Neurotec.Collections.ObjectModel;
using Neurotec.Interop;

namespace Neurotec.Engine
{
	internal class NativeObject
	{
		private GCHandle gcHandle;
		private int references;
		private CallbackList propertyChanged;

		public NativeObject Owner { get; set; }

		/// <summary>Full name of the wrapper class (in an assembly that registers it with NTypeMap).</summary>
		public virtual string WrapperTypeName
		{
			get { return null; }
		}

		/// <summary>The wrapper class, for wrappers this assembly holds.</summary>
		public virtual Type WrapperType
		{
			get { return null; }
		}

		public virtual NativeProperties Properties
		{
			get { throw new NotSupportedException("The object has no properties"); }
		}

		public CallbackList PropertyChanged
		{
			get
			{
				lock (this) return propertyChanged ?? (propertyChanged = new CallbackList());
			}
		}

		protected void OnPropertyChanged(string name)
		{
			if (propertyChanged == null) return;
			using (var hName = new NStringWrapper(name))
			{
				propertyChanged.Invoke(this, hName.Handle.DangerousGetHandle());
			}
		}

		/// <summary>A handle that holds one new reference.</summary>
		public IntPtr NewHandle()
		{
			lock (this)
			{
				if (references++ == 0) gcHandle = GCHandle.Alloc(this);
				return GCHandle.ToIntPtr(gcHandle);
			}
		}

		/// <summary>Releases what the object holds when its last reference goes.</summary>
		protected virtual void Free()
		{
		}

		public static NativeObject FromHandle(IntPtr handle)
		{
			if (handle == IntPtr.Zero) return null;
			return (NativeObject)GCHandle.FromIntPtr(handle).Target;
		}

		public static void Release(IntPtr handle)
		{
			NativeObject target = FromHandle(handle);
			lock (target)
			{
				if (--target.references > 0) return;
				target.gcHandle.Free();
				target.Free();
			}
		}
	}

	internal sealed class NativeString : NativeObject
	{
		public NativeString(string value)
		{
			Value = value;
		}

		public string Value { get; private set; }

		public override string ToString()
		{
			return Value;
		}
	}

	internal sealed class NativeBuffer : NativeObject
	{
		public NativeBuffer(byte[] data)
		{
			Data = data;
		}

		private GCHandle pinned;

		public byte[] Data { get; private set; }

		public override Type WrapperType
		{
			get { return typeof(Neurotec.IO.NBuffer); }
		}

		public IntPtr Pin()
		{
			lock (this)
			{
				if (!pinned.IsAllocated) pinned = GCHandle.Alloc(Data, GCHandleType.Pinned);
				return pinned.AddrOfPinnedObject();
			}
		}

		protected override void Free()
		{
			if (pinned.IsAllocated) pinned.Free();
		}
	}

	internal sealed class NativeError : NativeObject
	{
		public NativeError(Exception exception)
		{
			Exception = exception;
		}

		public Exception Exception { get; private set; }
	}

	/// <summary>A registered callback: the function (a delegate of the wrapper) and its pParam.</summary>
	internal sealed class NativeCallback : NativeObject
	{
		private readonly GCHandle param;

		public NativeCallback(Delegate function, NTypes.CallbackParam parameter)
		{
			Function = function;
			Parameter = parameter;
			param = GCHandle.Alloc(parameter);
		}

		public Delegate Function { get; private set; }

		public NTypes.CallbackParam Parameter { get; private set; }

		~NativeCallback()
		{
			param.Free();
		}

		/// <summary>Callbacks match when their function, handler and target object are the same.</summary>
		public bool Matches(NativeCallback other)
		{
			return Function.Equals(other.Function) && Parameter.Delegate.Equals(other.Parameter.Delegate)
				&& Equals(Identity(Parameter.Target), Identity(other.Parameter.Target));
		}

		private static object Identity(object target)
		{
			var owned = target as IOwned;
			if (owned != null) target = owned.Owner;
			var wrapper = target as NObject;
			return wrapper != null ? wrapper.Native : target;
		}

		/// <summary>Calls the function with the arguments, then pParam; a negative result throws its error.</summary>
		public void Invoke(NativeObject sender, params object[] args)
		{
			IntPtr hSender = sender.NewHandle();
			try
			{
				var all = new object[args.Length + 2];
				all[0] = hSender;
				args.CopyTo(all, 1);
				all[all.Length - 1] = GCHandle.ToIntPtr(param);
				ParameterInfo[] parameters = Function.Method.GetParameters();
				for (int i = 0; i < all.Length; i++)
				{
					if (parameters[i].ParameterType.IsEnum) all[i] = Enum.ToObject(parameters[i].ParameterType, all[i]);
				}
				NResult.Check((int)Function.DynamicInvoke(all));
			}
			finally
			{
				Release(hSender);
			}
		}
	}

	/// <summary>The callbacks registered for one event of a native object.</summary>
	internal sealed class CallbackList
	{
		private readonly List<NativeCallback> items = new List<NativeCallback>();

		public void Add(NativeCallback callback)
		{
			lock (items) items.Add(callback);
		}

		public void Add(HNCallback callback)
		{
			Add((NativeCallback)callback.Target);
		}

		public void Remove(HNCallback callback)
		{
			Remove((NativeCallback)callback.Target);
		}

		public void Remove(NativeCallback removed)
		{
			lock (items)
			{
				int index = items.FindIndex(x => x.Matches(removed));
				if (index < 0) throw new ArgumentException("The callback is not registered");
				items.RemoveAt(index);
			}
		}

		/// <summary>Calls each callback registered now, in order; a failing one does not stop the others.</summary>
		public Exception Invoke(NativeObject sender, params object[] args)
		{
			NativeCallback[] snapshot;
			lock (items) snapshot = items.ToArray();
			Exception error = null;
			foreach (NativeCallback callback in snapshot)
			{
				try
				{
					callback.Invoke(sender, args);
				}
				catch (Exception ex)
				{
					error = ex.InnerException ?? ex;
				}
			}
			return error;
		}
	}

	/// <summary>Named property values of a native object, each with a default of a fixed type.</summary>
	internal sealed class NativeProperties
	{
		private readonly Dictionary<string, object> defaults = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		private readonly Dictionary<string, object> values = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

		public NativeProperties Define(string name, object defaultValue)
		{
			defaults.Add(name, defaultValue);
			return this;
		}

		public IEnumerable<string> Names
		{
			get { return defaults.Keys.ToArray(); }
		}

		private object Default(string name)
		{
			object value;
			if (!defaults.TryGetValue(name, out value)) throw new ArgumentException("Unknown property: " + name, "name");
			return value;
		}

		public object Get(string name)
		{
			object value = Default(name);
			lock (values)
			{
				values.TryGetValue(name, out value);
			}
			return value ?? Default(name);
		}

		public void Set(string name, object value)
		{
			object converted = Convert(value, Default(name).GetType());
			lock (values) values[name] = converted;
		}

		public void Reset(string name)
		{
			Default(name);
			lock (values) values.Remove(name);
		}

		public T Get<T>(string name)
		{
			return (T)Get(name);
		}

		public static object Convert(object value, Type type)
		{
			if (value == null || type.IsInstanceOfType(value)) return value;
			if (type.IsEnum) return value is string ? Enum.Parse(type, (string)value, true) : Enum.ToObject(type, value);
			return System.Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
		}
	}
}

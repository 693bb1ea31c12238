// Stand-in for the SDK's interop layer (Neurotec, Neurotec.Interop): handles of "native" objects,
// results, errors, callbacks and the type map. The native objects are the engine stand-in's C#
// objects (Engine/), addressed by GCHandle and reference counted.
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Neurotec.Engine;

namespace Neurotec.Interop
{
	public class HNObject : SafeHandle
	{
		public HNObject() : base(IntPtr.Zero, true) { }

		public HNObject(IntPtr handle, bool ownsHandle) : base(IntPtr.Zero, ownsHandle)
		{
			SetHandle(handle);
		}

		public override bool IsInvalid
		{
			get { return handle == IntPtr.Zero; }
		}

		protected override bool ReleaseHandle()
		{
			NativeObject.Release(handle);
			return true;
		}

		internal NativeObject Target
		{
			get { return NativeObject.FromHandle(handle); }
		}
	}

	public sealed class HNString : HNObject
	{
		public HNString() { }

		public HNString(IntPtr handle, bool ownsHandle) : base(handle, ownsHandle) { }

		public override string ToString()
		{
			var value = Target as NativeString;
			return value == null ? null : value.Value;
		}
	}

	public sealed class HNCallback : HNObject
	{
		public HNCallback() { }

		internal HNCallback(IntPtr handle) : base(handle, true) { }
	}
}

namespace Neurotec
{
	using Neurotec.Interop;

	public static class NResult
	{
		[ThreadStatic]
		private static Exception lastError;

		/// <summary>Throws the error the failed call recorded; returns non-negative results.</summary>
		public static int Check(int result)
		{
			if (result < 0)
			{
				Exception error = lastError ?? new Exception("Native call failed with code " + result);
				lastError = null;
				throw error;
			}
			return result;
		}

		public static int SetLastError(Exception ex)
		{
			lastError = ex;
			return ex is ArgumentException ? -2 : ex is InvalidOperationException ? -3 : -1;
		}
	}

	public static class NError
	{
		public static Exception Get(HNObject handle)
		{
			var error = handle == null ? null : handle.Target as NativeError;
			return error == null ? null : error.Exception;
		}
	}

	public static class NTypes
	{
		public delegate T NativeStructToStruct<T, TNative>(ref TNative value);
		public delegate void DisposeNativeStruct<TNative>(ref TNative value);

		/// <summary>What a native callback's pParam points to: the handler and the wrapper that registered it.</summary>
		public sealed class CallbackParam
		{
			internal CallbackParam(Delegate handler, object target)
			{
				Delegate = handler;
				Target = target;
			}

			public Delegate Delegate { get; private set; }

			internal object Target { get; private set; }

			public T GetTarget<T>(IntPtr handle) where T : NObject
			{
				return (T)Target;
			}
		}

		public static object GetObjectFromPointer(IntPtr ptr)
		{
			return GCHandle.FromIntPtr(ptr).Target;
		}

		public static HNCallback CreateCallback(Delegate callback, object target, Delegate handler)
		{
			var native = new NativeCallback(callback, new CallbackParam(handler, target));
			return new HNCallback(native.NewHandle());
		}
	}

	public static class NTypeMap
	{
		private static readonly Dictionary<string, NObject.FromHandlePlain> factories = new Dictionary<string, NObject.FromHandlePlain>();

		static NTypeMap()
		{
			Exports.Register();
		}

		/// <summary>
		/// The Add overloads without a factory register nothing in this stub, so Wrap builds those
		/// types by reflection, whereas the SDK's type map records each wrapper type it is given.
		/// </summary>
		public static void Add(NObject.GetObjectPlain typeOf, Type type)
		{
		}

		public static void Add(NObject.GetObjectPlain typeOf, Type type, Delegate callback)
		{
		}

		public static void AddDisposable(NObject.GetObjectPlain typeOf, Type type, Type nativeType)
		{
		}

		/// <summary>Registers the factory of a wrapper type; the types it depends on are made ready with it.</summary>
		public static void Add(NObject.GetObjectPlain typeOf, Type type, NObject.FromHandlePlain fromHandle, params Type[] dependencies)
		{
			lock (factories)
			{
				factories[type.FullName] = fromHandle;
			}
			foreach (Type dependency in dependencies)
			{
				RuntimeHelpers.RunClassConstructor(dependency.TypeHandle);
			}
		}

		internal static NObject Wrap(HNObject handle, Type requested)
		{
			RuntimeHelpers.RunClassConstructor(requested.TypeHandle);
			NativeObject target = handle.Target;
			string name = target.WrapperTypeName ?? requested.FullName;
			NObject.FromHandlePlain factory;
			lock (factories)
			{
				factories.TryGetValue(name, out factory);
			}
			if (factory != null)
			{
				return factory(handle);
			}
			Type type = target.WrapperType ?? requested;
			return (NObject)Activator.CreateInstance(type, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public, null, new object[] { handle }, null);
		}
	}

	public sealed class NStringWrapper : IDisposable
	{
		public NStringWrapper(string value)
		{
			Handle = new HNString(value == null ? IntPtr.Zero : new NativeString(value).NewHandle(), true);
		}

		public HNString Handle { get; private set; }

		public static explicit operator HNString(NStringWrapper value)
		{
			return value.Handle;
		}

		public void Dispose()
		{
			Handle.Dispose();
		}
	}

	/// <summary>A buffer of string handles that a native call fills.</summary>
	public sealed class StringArray : IDisposable
	{
		private readonly int count;

		public StringArray(int count)
		{
			this.count = count;
			Ptr = Marshal.AllocHGlobal(Math.Max(1, count) * IntPtr.Size);
			for (int i = 0; i < count; i++) Marshal.WriteIntPtr(Ptr, i * IntPtr.Size, IntPtr.Zero);
		}

		public IntPtr Ptr { get; private set; }

		public string[] ToArray()
		{
			var result = new string[count];
			for (int i = 0; i < count; i++)
			{
				using (var h = new HNString(Marshal.ReadIntPtr(Ptr, i * IntPtr.Size), true))
				{
					result[i] = h.ToString();
				}
				Marshal.WriteIntPtr(Ptr, i * IntPtr.Size, IntPtr.Zero);
			}
			return result;
		}

		public void Dispose()
		{
			Marshal.FreeHGlobal(Ptr);
		}
	}

	/// <summary>A copy of a managed array of structs in native memory, for the length of a call.</summary>
	public sealed class ValueTypeArray<T> : IDisposable where T : struct
	{
		public ValueTypeArray(T[] values)
		{
			values = values ?? new T[0];
			Length = values.Length;
			int size = Marshal.SizeOf(typeof(T));
			Ptr = Marshal.AllocHGlobal(Math.Max(1, Length) * size);
			for (int i = 0; i < Length; i++) Marshal.StructureToPtr(values[i], Ptr + i * size, false);
		}

		public IntPtr Ptr { get; private set; }

		public int Length { get; private set; }

		public void Dispose()
		{
			Marshal.FreeHGlobal(Ptr);
		}
	}

	/// <summary>Wrappers for an array of object handles; each wrapper takes a reference of its own.</summary>
	public sealed class NObjectArray<T> : IDisposable where T : NObject
	{
		private readonly IntPtr array;
		private readonly int count;
		private readonly bool ownsArray;
		private readonly bool ownsHandles;

		public NObjectArray(IntPtr array, int count, bool ownsArray, bool ownsHandles, bool unused)
		{
			this.array = array;
			this.count = count;
			this.ownsArray = ownsArray;
			this.ownsHandles = ownsHandles;
		}

		public T[] ToArray()
		{
			var result = new T[count];
			for (int i = 0; i < count; i++)
			{
				IntPtr h = Marshal.ReadIntPtr(array, i * IntPtr.Size);
				result[i] = NObject.FromHandle<T>(new HNObject(NativeObject.FromHandle(h).NewHandle(), true));
			}
			return result;
		}

		public void Dispose()
		{
			for (int i = 0; ownsHandles && i < count; i++) NativeObject.Release(Marshal.ReadIntPtr(array, i * IntPtr.Size));
			if (ownsArray) Marshal.FreeHGlobal(array);
		}
	}
}

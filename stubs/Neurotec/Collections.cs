// Stand-in for the SDK's Neurotec.Collections.ObjectModel: collections whose items live in a
// native object and are read and written through the native calls a derived class supplies.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Runtime.InteropServices;
using Neurotec.Interop;

namespace Neurotec.Collections.ObjectModel
{
	/// <summary>Something whose native identity is its owner's, for matching callbacks.</summary>
	internal interface IOwned
	{
		NObject Owner { get; }
	}

	public abstract class NCollectionBase<T> : IEnumerable<T>, IOwned
	{
		[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
		internal delegate int CollectionChangedCallback(IntPtr hObject, int action, IntPtr hItem, int index, IntPtr pParam);

		private static readonly CollectionChangedCallback collectionChanged = OnCollectionChanged;

		protected NCollectionBase(NObject owner)
		{
			Owner = owner;
		}

		public NObject Owner { get; private set; }

		protected abstract Func<NObject, object> GetObjectToCollection();
		protected abstract int GetCountNative(HNObject handle, out int value);
		protected abstract int GetAllNative(HNObject handle, IntPtr arValues, int valuesLength);
		protected abstract int AddCollectionChangedNative(HNObject hObject, HNCallback hCallback);
		protected abstract int RemoveCollectionChangedNative(HNObject hObject, HNCallback hCallback);

		protected virtual bool SupportsGetAllOut
		{
			get { return false; }
		}

		protected virtual bool SupportsCollectionChanged
		{
			get { return false; }
		}

		/// <summary>Reads the item at index; a derived class reads the whole array through GetAllOut.</summary>
		internal abstract T GetItem(int index);

		internal abstract T[] GetAllOut();

		public int Count
		{
			get
			{
				int value;
				NResult.Check(GetCountNative(Owner.SafeHandle, out value));
				return value;
			}
		}

		public T this[int index]
		{
			get { return GetItem(index); }
		}

		public T[] ToArray()
		{
			if (SupportsGetAllOut) return GetAllOut();
			var result = new T[Count];
			for (int i = 0; i < result.Length; i++) result[i] = GetItem(i);
			return result;
		}

		public int IndexOf(T item)
		{
			return Array.IndexOf(ToArray(), item);
		}

		public bool Contains(T item)
		{
			return IndexOf(item) >= 0;
		}

		public void CopyTo(T[] array, int arrayIndex)
		{
			ToArray().CopyTo(array, arrayIndex);
		}

		public IEnumerator<T> GetEnumerator()
		{
			return ((IEnumerable<T>)ToArray()).GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		public event NotifyCollectionChangedEventHandler CollectionChanged
		{
			add
			{
				if (!SupportsCollectionChanged) throw new NotSupportedException();
				using (var hCallback = NTypes.CreateCallback(collectionChanged, this, value))
				{
					NResult.Check(AddCollectionChangedNative(Owner.SafeHandle, hCallback));
				}
			}
			remove
			{
				if (!SupportsCollectionChanged) throw new NotSupportedException();
				using (var hCallback = NTypes.CreateCallback(collectionChanged, this, value))
				{
					NResult.Check(RemoveCollectionChangedNative(Owner.SafeHandle, hCallback));
				}
			}
		}

		private static int OnCollectionChanged(IntPtr hObject, int action, IntPtr hItem, int index, IntPtr pParam)
		{
			try
			{
				var param = (NTypes.CallbackParam)NTypes.GetObjectFromPointer(pParam);
				var collection = (NCollectionBase<T>)param.Target;
				var a = (NotifyCollectionChangedAction)action;
				var e = a == NotifyCollectionChangedAction.Reset ? new NotifyCollectionChangedEventArgs(a)
					: new NotifyCollectionChangedEventArgs(a, collection.Wrap(hItem), index);
				((NotifyCollectionChangedEventHandler)param.Delegate)(collection, e);
				return 0;
			}
			catch (Exception ex)
			{
				return NResult.SetLastError(ex);
			}
		}

		internal virtual object Wrap(IntPtr hItem)
		{
			throw new NotSupportedException();
		}
	}

	public abstract class NObjectReadOnlyCollection<T> : NCollectionBase<T> where T : NObject
	{
		protected NObjectReadOnlyCollection(NObject owner) : base(owner) { }

		protected abstract int GetNative(HNObject handle, int index, out HNObject hValue);
		protected abstract int GetAllOutNative(HNObject handle, out IntPtr arhValues, out int valueCount);

		internal override T GetItem(int index)
		{
			HNObject value;
			NResult.Check(GetNative(Owner.SafeHandle, index, out value));
			return NObject.FromHandle<T>(value);
		}

		internal override T[] GetAllOut()
		{
			IntPtr array;
			int count;
			NResult.Check(GetAllOutNative(Owner.SafeHandle, out array, out count));
			using (var items = new NObjectArray<T>(array, count, true, true, false))
			{
				return items.ToArray();
			}
		}

		internal override object Wrap(IntPtr hItem)
		{
			return NObject.FromHandle<T>(new HNObject(Neurotec.Engine.NativeObject.FromHandle(hItem).NewHandle(), true));
		}
	}

	/// <summary>The writable native collection; Remove(item) goes by index.</summary>
	public abstract class NObjectCollection<T> : NObjectReadOnlyCollection<T>, IList<T> where T : NObject
	{
		protected NObjectCollection(NObject owner) : base(owner) { }

		protected abstract int SetNative(HNObject handle, int index, HNObject hValue);
		protected abstract int AddNative(HNObject handle, HNObject hValue);
		protected abstract int AddWithOutIndexNative(HNObject handle, HNObject hValue, out int index);
		protected abstract int InsertNative(HNObject handle, int index, HNObject hValue);
		protected abstract int RemoveWithOutIndexNative(HNObject handle, HNObject hValue, out int index);
		protected abstract int GetCapacityNative(HNObject handle, out int value);
		protected abstract int SetCapacityNative(HNObject handle, int value);
		protected abstract int RemoveAtNative(HNObject handle, int index);
		protected abstract int RemoveRangeNative(HNObject handle, int index, int count);
		protected abstract int ClearNative(HNObject handle);

		protected virtual bool SupportsAddWithOutIndex
		{
			get { return false; }
		}

		public new T this[int index]
		{
			get { return GetItem(index); }
			set { NResult.Check(SetNative(Owner.SafeHandle, index, NObject.ToHandle(value))); }
		}

		public bool IsReadOnly
		{
			get { return false; }
		}

		public int Add(T item)
		{
			if (!SupportsAddWithOutIndex)
			{
				NResult.Check(AddNative(Owner.SafeHandle, NObject.ToHandle(item)));
				return Count - 1;
			}
			int index;
			NResult.Check(AddWithOutIndexNative(Owner.SafeHandle, NObject.ToHandle(item), out index));
			return index;
		}

		void ICollection<T>.Add(T item)
		{
			Add(item);
		}

		public void Insert(int index, T item)
		{
			NResult.Check(InsertNative(Owner.SafeHandle, index, NObject.ToHandle(item)));
		}

		public void RemoveAt(int index)
		{
			NResult.Check(RemoveAtNative(Owner.SafeHandle, index));
		}

		public bool Remove(T item)
		{
			int index = IndexOf(item);
			if (index < 0) return false;
			RemoveAt(index);
			return true;
		}

		public void Clear()
		{
			NResult.Check(ClearNative(Owner.SafeHandle));
		}
	}

	public abstract class StructCollection<T> : NCollectionBase<T>, IList<T> where T : struct
	{
		protected StructCollection(NObject owner) : base(owner) { }

		protected abstract int GetNative(HNObject handle, int index, out T value);
		protected abstract int GetAllOutNative(HNObject handle, out IntPtr arValues, out int valueCount);
		protected abstract int SetNative(HNObject handle, int index, ref T value);
		protected abstract int AddNative(HNObject handle, ref T value);
		protected abstract int AddWithOutIndexNative(HNObject handle, ref T value, out int index);
		protected abstract int InsertNative(HNObject handle, int index, ref T value);
		protected abstract int RemoveWithOutIndexNative(HNObject handle, ref T value, out int index);
		protected abstract int GetCapacityNative(HNObject handle, out int value);
		protected abstract int SetCapacityNative(HNObject handle, int value);
		protected abstract int RemoveAtNative(HNObject handle, int index);
		protected abstract int RemoveRangeNative(HNObject handle, int index, int count);
		protected abstract int ClearNative(HNObject handle);

		protected virtual bool SupportsAddWithOutIndex
		{
			get { return false; }
		}

		internal override T GetItem(int index)
		{
			T value;
			NResult.Check(GetNative(Owner.SafeHandle, index, out value));
			return value;
		}

		internal override T[] GetAllOut()
		{
			IntPtr array;
			int count;
			NResult.Check(GetAllOutNative(Owner.SafeHandle, out array, out count));
			return NativeStructs.Read<T>(array, count);
		}

		public new T this[int index]
		{
			get { return GetItem(index); }
			set { NResult.Check(SetNative(Owner.SafeHandle, index, ref value)); }
		}

		public bool IsReadOnly
		{
			get { return false; }
		}

		public int Add(T item)
		{
			if (!SupportsAddWithOutIndex)
			{
				NResult.Check(AddNative(Owner.SafeHandle, ref item));
				return Count - 1;
			}
			int index;
			NResult.Check(AddWithOutIndexNative(Owner.SafeHandle, ref item, out index));
			return index;
		}

		void ICollection<T>.Add(T item)
		{
			Add(item);
		}

		public void Insert(int index, T item)
		{
			NResult.Check(InsertNative(Owner.SafeHandle, index, ref item));
		}

		public void RemoveAt(int index)
		{
			NResult.Check(RemoveAtNative(Owner.SafeHandle, index));
		}

		public bool Remove(T item)
		{
			int index = IndexOf(item);
			if (index < 0) return false;
			RemoveAt(index);
			return true;
		}

		public void Clear()
		{
			NResult.Check(ClearNative(Owner.SafeHandle));
		}
	}

	/// <summary>Read-only structs whose native form holds resources that are released after conversion.</summary>
	public abstract class DisposableStructReadOnlyCollection<T, TNative> : NCollectionBase<T> where TNative : struct
	{
		protected DisposableStructReadOnlyCollection(NObject owner) : base(owner) { }

		protected abstract NTypes.NativeStructToStruct<T, TNative> GetToStruct();
		protected abstract NTypes.DisposeNativeStruct<TNative> GetDispose();
		protected abstract int GetNative(HNObject handle, int index, out TNative value);
		protected abstract int GetAllOutNative(HNObject handle, out IntPtr arValues, out int valueCount);

		private T Convert(TNative value)
		{
			try
			{
				return GetToStruct()(ref value);
			}
			finally
			{
				GetDispose()(ref value);
			}
		}

		internal override T GetItem(int index)
		{
			TNative value;
			NResult.Check(GetNative(Owner.SafeHandle, index, out value));
			return Convert(value);
		}

		internal override T[] GetAllOut()
		{
			IntPtr array;
			int count;
			NResult.Check(GetAllOutNative(Owner.SafeHandle, out array, out count));
			return NativeStructs.Read<TNative>(array, count).Select(Convert).ToArray();
		}
	}

	internal static class NativeStructs
	{
		/// <summary>Reads and frees an array of structs that a native call allocated.</summary>
		public static TStruct[] Read<TStruct>(IntPtr array, int count)
		{
			int size = Marshal.SizeOf(typeof(TStruct));
			var result = new TStruct[count];
			for (int i = 0; i < count; i++) result[i] = (TStruct)Marshal.PtrToStructure(array + i * size, typeof(TStruct));
			Marshal.FreeHGlobal(array);
			return result;
		}
	}
}

/*
 * Wraps a native surveillance zone held by the NSurveillance library, so each property read or
 * write is a P/Invoke call whose status code goes through NResult.Check, and nothing is cached on
 * the managed side. The static constructor registers the type with NTypeMap. The public
 * constructor first creates the native zone, then the private constructor wraps that handle and
 * builds one PointCollection bound to it. PointCollection stores no points itself and sends each
 * point operation through the zone's handle.
 */
using System;
using System.Runtime.InteropServices;
using Neurotec.Collections.ObjectModel;
using Neurotec.Drawing;
using Neurotec.Interop;

namespace Neurotec.Surveillance
{
	public sealed class NSurveillanceZone : NObject
	{
		#region Private fields

		/// <summary>
		/// Built once in the constructor from this zone; Points returns this same instance every
		/// time, so all its operations act on this zone's native handle.
		/// </summary>
		private readonly PointCollection _points;

		#endregion

		#region Native methods

		/// <summary>
		/// Yields the native type handle, used both by NativeType and by the NTypeMap registration.
		/// </summary>
		[DllImport("NSurveillance")]
		private static extern int NSurveillanceZoneTypeOf(out HNObject hValue);

		[DllImport("NSurveillance")]
		private static extern int NSurveillanceZoneCreate(out HNObject phZone);

		[DllImport("NSurveillance")]
		private static extern int NSurveillanceZoneGetId(HNObject hZone, out HNString pValue);

		[DllImport("NSurveillance")]
		private static extern int NSurveillanceZoneGetType(HNObject hZone, out NSurveillanceZoneType pValue);

		[DllImport("NSurveillance")]
		private static extern int NSurveillanceZoneSetId(HNObject hZone, HNString id);

		[DllImport("NSurveillance")]
		private static extern int NSurveillanceZoneSetType(HNObject hZone, NSurveillanceZoneType type);

		#endregion

		#region Private methods

		/// <summary>
		/// Creates the native zone and checks its status before the handle reaches the base
		/// constructor.
		/// </summary>
		private static HNObject Create()
		{
			HNObject h;
			NResult.Check(NSurveillanceZoneCreate(out h));
			return h;
		}

		#endregion

		#region Constructors

		static NSurveillanceZone()
		{
			// Lets NTypeMap wrap handles of the native zone type by calling the private
			// constructor through this lambda.
			NTypeMap.Add(NSurveillanceZoneTypeOf, typeof(NSurveillanceZone), (h) => new NSurveillanceZone(h), typeof(NSurveillance));
		}

		private NSurveillanceZone(HNObject handle) : base(handle)
		{
			_points = new PointCollection(this);
		}

		#endregion

		#region Public methods

		/// <summary>
		/// Create() runs as the argument to this(...), so the native zone exists before any managed
		/// field is set.
		/// </summary>
		public NSurveillanceZone() : this(Create())
		{
		}

		#endregion

		#region Public properties

		public static NType NativeType
		{
			get { return GetObject<NType>(NSurveillanceZoneTypeOf, true); }
		}

		/// <summary>
		/// Hides base.Owner and casts it: a null owner stays null, while an owner of any other type
		/// throws InvalidCastException.
		/// </summary>
		public new NSurveillanceSource Owner
		{
			get { return (NSurveillanceSource)base.Owner; }
		}

		public string Id
		{
			get { return GetString(NSurveillanceZoneGetId); }
			set { SetString(NSurveillanceZoneSetId, value); }
		}

		/// <summary>
		/// Each get and set crosses to the native side, so the value is read fresh every time.
		/// </summary>
		public NSurveillanceZoneType Type
		{
			get
			{
				NSurveillanceZoneType value;
				NResult.Check(NSurveillanceZoneGetType(SafeHandle, out value));
				return value;
			}
			set
			{
				NResult.Check(NSurveillanceZoneSetType(SafeHandle, value));
			}
		}

		public PointCollection Points
		{
			get { return _points; }
		}

		#endregion

		/// <summary>
		/// Adapts the zone's native point list to StructCollection&lt;Point&gt;: the base class
		/// calls these overrides, and each passes the zone handle plus an index or Point to the
		/// matching native function.
		/// </summary>
		public sealed class PointCollection : StructCollection<Point>
		{
			#region Native methods

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneGetPointCount(HNObject hZone, out int count);

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneGetPoint(HNObject hZone, int index, out Point point);

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneGetPoints(HNObject hZone, out IntPtr arPoints, out int valueCount);

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneSetPoint(HNObject hZone, int index, [In] ref Point point);

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneAddPoint(HNObject hZone, [In] ref Point point, out int pIndex);

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneInsertPoint(HNObject hZone, int index, [In] ref Point point);

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneRemovePointAt(HNObject hZone, int index);

			[DllImport("NSurveillance")]
			private static extern int NSurveillanceZoneClearPoints(HNObject hZone);

			#endregion

			#region Constructors

			internal PointCollection(NSurveillanceZone owner) : base(owner)
			{
			}

			#endregion

			#region Protected methods

			protected override Func<NObject, object> GetObjectToCollection()
			{
				throw new NotImplementedException();
			}

			protected override int GetNative(HNObject handle, int index, out Point value)
			{
				return NSurveillanceZoneGetPoint(handle, index, out value);
			}

			protected override int GetAllNative(HNObject handle, IntPtr arValues, int valuesLength)
			{
				throw new NotImplementedException();
			}

			/// <summary>
			/// The native call returns a pointer and a count for all points at once;
			/// SupportsGetAllOut returns true to advertise this form.
			/// </summary>
			protected override int GetAllOutNative(HNObject handle, out IntPtr arValues, out int valueCount)
			{
				return NSurveillanceZoneGetPoints(handle, out arValues, out valueCount);
			}

			protected override int SetNative(HNObject handle, int index, ref Point value)
			{
				return NSurveillanceZoneSetPoint(handle, index, ref value);
			}

			protected override int AddNative(HNObject handle, ref Point value)
			{
				throw new NotImplementedException();
			}

			/// <summary>
			/// The native add reports the index the new point received; SupportsAddWithOutIndex
			/// returns true to advertise this form.
			/// </summary>
			protected override int AddWithOutIndexNative(HNObject handle, ref Point value, out int index)
			{
				return NSurveillanceZoneAddPoint(handle, ref value, out index);
			}

			protected override int InsertNative(HNObject handle, int index, ref Point value)
			{
				return NSurveillanceZoneInsertPoint(handle, index, ref value);
			}

			protected override int RemoveWithOutIndexNative(HNObject handle, ref Point value, out int index)
			{
				throw new NotImplementedException();
			}

			protected override int GetCountNative(HNObject handle, out int value)
			{
				// The count is fetched from the native side on each call.
				return NSurveillanceZoneGetPointCount(handle, out value);
			}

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
				return NSurveillanceZoneRemovePointAt(handle, index);
			}

			protected override int RemoveRangeNative(HNObject handle, int index, int count)
			{
				throw new NotImplementedException();
			}

			/// <summary>
			/// Empties the zone's native point list in one call.
			/// </summary>
			protected override int ClearNative(HNObject handle)
			{
				return NSurveillanceZoneClearPoints(handle);
			}

			protected override int AddCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				throw new NotImplementedException();
			}

			protected override int RemoveCollectionChangedNative(HNObject hObject, HNCallback hCallback)
			{
				throw new NotImplementedException();
			}

			protected override bool SupportsGetAllOut
			{
				get
				{
					return true;
				}
			}

			protected override bool SupportsAddWithOutIndex
			{
				get
				{
					return true;
				}
			}

			#endregion
		}
	}
}

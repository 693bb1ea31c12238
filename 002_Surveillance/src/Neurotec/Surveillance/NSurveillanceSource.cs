/*
 * Wraps a native surveillance input, which can be empty or built from a camera or a media reader
 * together with a tracking type. It exposes the input's device, video, kind, tracking type, media
 * state, timing, formats, error and zones. Each public constructor first creates the native object
 * through a private static Create overload, then chains to the private constructor, which wraps
 * the handle and builds the single ZoneCollection the instance keeps. Getters query native code on
 * every access, setters push values straight back, and each status goes through NResult.Check. The
 * IsCapturingChanged event forwards subscribe and unsubscribe to native callbacks, and the static
 * constructor registers the type with NTypeMap.
 */
namespace Neurotec.Surveillance
{
    public sealed class NSurveillanceSource : NObject
    {
        private readonly ZoneCollection _zones;

        /// <summary>
        /// Factory registered with NTypeMap to wrap an existing native handle. Unlike the public
        /// constructors, it creates no new native object.
        /// </summary>
        private static NObject.FromHandlePlain FromHandler = (Neurotec.Interop.HNObject h) =>
        {
            return new NSurveillanceSource(h);
        };

        #region Native

        /// <summary>
        /// Each export returns an int status. The getters deliver their value through out
        /// parameters, and the Create helpers below check the status before handing the handle on.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceTypeOf(out Neurotec.Interop.HNObject hValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceCreate(out Neurotec.Interop.HNObject phSource);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceCreateFromCamera(Neurotec.Interop.HNObject hCamera, NSurveillanceTrackingType processingType, out Neurotec.Interop.HNObject phSource);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceCreateFromMediaReader(Neurotec.Interop.HNObject hMediaReader, NSurveillanceTrackingType processingType, out Neurotec.Interop.HNObject phSource);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetType(Neurotec.Interop.HNObject hSource, out NSurveillanceSourceType pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceSetCamera(Neurotec.Interop.HNObject hSource, Neurotec.Interop.HNObject hCamera);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetCamera(Neurotec.Interop.HNObject hSource, out Neurotec.Interop.HNObject phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceSetVideo(Neurotec.Interop.HNObject hSource, Neurotec.Interop.HNObject hVideo);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetVideo(Neurotec.Interop.HNObject hSource, out Neurotec.Interop.HNObject phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetLength(Neurotec.Interop.HNObject hSource, out System.Int64 pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetPosition(Neurotec.Interop.HNObject hSource, out System.Int64 pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceSetCurrentFormat(Neurotec.Interop.HNObject hSource, Neurotec.Interop.HNObject hValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetCurrentFormat(Neurotec.Interop.HNObject hSource, out Neurotec.Interop.HNObject phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetFormats(Neurotec.Interop.HNObject hSource, out System.IntPtr parhValues, out System.Int32 pValueCount);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetState(Neurotec.Interop.HNObject hSource, out Neurotec.Media.NMediaState pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceSetTrackingType(Neurotec.Interop.HNObject hSource, NSurveillanceTrackingType processingType);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetTrackingType(Neurotec.Interop.HNObject hSource, out NSurveillanceTrackingType pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceGetError(Neurotec.Interop.HNObject hSource, out Neurotec.Interop.HNObject phValue);

        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceAddIsCapturingChanged(Neurotec.Interop.HNObject hSource, Neurotec.Interop.HNCallback hCallback);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceSourceRemoveIsCapturingChanged(Neurotec.Interop.HNObject hSource, Neurotec.Interop.HNCallback hCallback);

        /// <summary>
        /// Creates an empty native source. The handle reaches the constructor chain only after
        /// NResult.Check has seen the status.
        /// </summary>
        private static Neurotec.Interop.HNObject Create()
        {
            Neurotec.Interop.HNObject value;
            NResult.Check(NSurveillanceSourceCreate(out value));
            return value;
        }

        /// <summary>
        /// camera.SafeHandle is read before the native call, so a null camera fails with
        /// NullReferenceException in managed code. The native export takes the camera first and the
        /// tracking type second, the reverse of the managed parameter order.
        /// </summary>
        private static Neurotec.Interop.HNObject Create(NSurveillanceTrackingType processingType, Neurotec.Devices.NCamera camera)
        {
            Neurotec.Interop.HNObject value;
            NResult.Check(NSurveillanceSourceCreateFromCamera(camera.SafeHandle, processingType, out value));
            return value;
        }

        /// <summary>
        /// Same pattern for a media reader. The reader's handle comes first in the native call even
        /// though the tracking type comes first in the managed signature, and a null reader throws
        /// NullReferenceException here.
        /// </summary>
        private static Neurotec.Interop.HNObject Create(NSurveillanceTrackingType processingType, Neurotec.Media.NMediaReader reader)
        {
            Neurotec.Interop.HNObject value;
            NResult.Check(NSurveillanceSourceCreateFromMediaReader(reader.SafeHandle, processingType, out value));
            return value;
        }

        #endregion


        /// <summary>
        /// Registers with NTypeMap the native type query, this type, the FromHandler factory and
        /// four related types, which include NCamera and NMediaReader.
        /// </summary>
        static NSurveillanceSource()
        {
            NTypeMap.Add(NSurveillanceSourceTypeOf, typeof(NSurveillanceSource), FromHandler, new System.Type[] { typeof (NSurveillance), typeof (NSurveillanceZone), typeof (Neurotec.Devices.NCamera), typeof (Neurotec.Media.NMediaReader) });
        }

        /// <summary>
        /// Every construction path ends here. The handle goes to the base NObject, and the zone
        /// collection is created once with this instance as its owner, so Zones always returns the
        /// same object.
        /// </summary>
        private NSurveillanceSource(Neurotec.Interop.HNObject handle) : base(handle)
        {
            _zones = new ZoneCollection(this);
        }

        public static NType NativeType
        {
            get { return GetObject<NType>(NSurveillanceSourceTypeOf, true); }
        }

        /// <summary>
        /// Chains through Create() so the native object exists before the base constructor receives
        /// its handle.
        /// </summary>
        public NSurveillanceSource() : this(Create())
        {
        }

        /// <summary>
        /// Fixes the tracking type when the native source is created. It can be changed later
        /// through the TrackingType setter.
        /// </summary>
        public NSurveillanceSource(NSurveillanceTrackingType processingType, Neurotec.Devices.NCamera camera)
            : this(Create(processingType, camera))
        {
        }

        /// <summary>
        /// Media-reader counterpart of the camera constructor; the native object is created by the
        /// matching Create overload before wrapping.
        /// </summary>
        public NSurveillanceSource(NSurveillanceTrackingType processingType, Neurotec.Media.NMediaReader reader)
            : this(Create(processingType, reader))
        {
        }

        /// <summary>
        /// Casts the inherited owner. Null stays null, and an owner of any other type throws
        /// InvalidCastException.
        /// </summary>
        public NSurveillance Owner
        {
            get { return (NSurveillance)base.Owner; }
        }

        /// <summary>
        /// The getter wraps whatever device the native source reports. The setter converts the
        /// value with NObject.ToHandle rather than reading SafeHandle directly.
        /// </summary>
        public Neurotec.Devices.NCamera Camera
        {
            get { return GetObject<Neurotec.Devices.NCamera>(NSurveillanceSourceGetCamera); }
            set { NResult.Check(NSurveillanceSourceSetCamera(SafeHandle, NObject.ToHandle(value))); }
        }

        /// <summary>
        /// Same get and set pattern as Camera, but for a media reader through the video exports.
        /// </summary>
        public Neurotec.Media.NMediaReader Video
        {
            get { return GetObject<Neurotec.Media.NMediaReader>(NSurveillanceSourceGetVideo); }
            set { NResult.Check(NSurveillanceSourceSetVideo(SafeHandle, NObject.ToHandle(value))); }
        }

        /// <summary>
        /// No setter exists: the kind is whatever the native source reports at the moment of the
        /// call.
        /// </summary>
        public NSurveillanceSourceType Type
        {
            get
            {
                NSurveillanceSourceType value;
                NResult.Check(NSurveillanceSourceGetType(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// Both directions go straight to native code. The getter returns whatever native code
        /// currently holds, whether it was set at construction or through this setter.
        /// </summary>
        public NSurveillanceTrackingType TrackingType
        {
            get
            {
                NSurveillanceTrackingType value;
                NResult.Check(NSurveillanceSourceGetTrackingType(SafeHandle, out value));
                return value;
            }
            set { NResult.Check(NSurveillanceSourceSetTrackingType(SafeHandle, value)); }
        }


        /// <summary>
        /// The media state is read fresh on each access, so two reads can differ while the source
        /// runs.
        /// </summary>
        public Neurotec.Media.NMediaState State
        {
            get
            {
                Neurotec.Media.NMediaState value;
                NResult.Check(NSurveillanceSourceGetState(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// The native Int64 is read as TimeSpan ticks of 100 ns. For example, 300,000,000 ticks
        /// becomes a TimeSpan of 30 seconds.
        /// </summary>
        public System.TimeSpan Length
        {
            get
            {
                System.Int64 value;
                NResult.Check(NSurveillanceSourceGetLength(SafeHandle, out value));
                return new System.TimeSpan(value);
            }
        }

        /// <summary>
        /// Converted the same way as Length, so the two can be compared directly. For example,
        /// 150,000,000 ticks is 15 seconds, halfway through a 30-second source.
        /// </summary>
        public System.TimeSpan Position
        {
            get
            {
                System.Int64 value;
                NResult.Check(NSurveillanceSourceGetPosition(SafeHandle, out value));
                return new System.TimeSpan(value);
            }
        }

        /// <summary>
        /// Returns the collection built in the constructor; its items live in native storage and
        /// are read through ZoneCollection's overrides.
        /// </summary>
        public ZoneCollection Zones
        {
            get { return _zones; }
        }

        /// <summary>
        /// Gets the native error handle, builds the exception with NError.Get, then disposes the
        /// handle when the using block exits. The exception is created before that dispose.
        /// </summary>
        public System.Exception Error
        {
            get
            {
                Neurotec.Interop.HNObject handle;
                NResult.Check(NSurveillanceSourceGetError(SafeHandle, out handle));
                using (handle)
                {
                    return NError.Get(handle);
                }
            }
        }

        /// <summary>
        /// Add and remove each wrap the callback member, this instance and the given handler into a
        /// native callback handle. They pass it to the matching native export, then dispose the
        /// managed callback handle when the using block ends, after the native call has returned.
        /// </summary>
        public event System.EventHandler<System.EventArgs> IsCapturingChanged
        {
            add
            {
                using (Neurotec.Interop.HNCallback hCallback = NTypes.CreateCallback(callback, this, value))
                {
                    NResult.Check(NSurveillanceSourceAddIsCapturingChanged(SafeHandle, hCallback));
                }
            }

            remove
            {
                // Remove builds its callback from the same three arguments as add rather than
                // reusing a stored handle.
                using (Neurotec.Interop.HNCallback hCallback = NTypes.CreateCallback(callback, this, value))
                {
                    NResult.Check(NSurveillanceSourceRemoveIsCapturingChanged(SafeHandle, hCallback));
                }
            }
        }

        /// <summary>
        /// Returns the current format through GetObject; SetCurrentFormat below writes it back
        /// through SetObject.
        /// </summary>
        public Neurotec.Media.NMediaFormat GetCurrentFormat()
        {
            return GetObject<Neurotec.Media.NMediaFormat>(NSurveillanceSourceGetCurrentFormat);
        }
        
        public void SetCurrentFormat(Neurotec.Media.NMediaFormat value)
        {
            SetObject<Neurotec.Media.NMediaFormat>(NSurveillanceSourceSetCurrentFormat, value);
        }

        /// <summary>
        /// Returns an array built from the handle-array export, not a live collection, so later
        /// format changes do not show up in it.
        /// </summary>
        public Neurotec.Media.NMediaFormat[] GetFormats()
        {
            return GetObjects<Neurotec.Media.NMediaFormat>(NSurveillanceSourceGetFormats);
        }

        /// <summary>
        /// Editable list of the source's zones, backed by native storage. Indexed get and set,
        /// insert, add, removal at an index and clear map to exports. Capacity, range removal,
        /// removal by value, plain add and change notifications throw NotSupportedException.
        /// </summary>
        public sealed class ZoneCollection : Neurotec.Collections.ObjectModel.NObjectCollection<NSurveillanceZone>
        {
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceGetZoneCount(Neurotec.Interop.HNObject hSource, out System.Int32 value);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceGetZones(Neurotec.Interop.HNObject hSource, out System.IntPtr values, out System.Int32 valueCount);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceAddZone(Neurotec.Interop.HNObject hSource, Neurotec.Interop.HNObject value, out System.Int32 outIndex);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceInsertZone(Neurotec.Interop.HNObject hSource, System.Int32 index, Neurotec.Interop.HNObject hValue);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceGetZone(Neurotec.Interop.HNObject hSource, System.Int32 index, out Neurotec.Interop.HNObject value);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceSetZone(Neurotec.Interop.HNObject hSource, System.Int32 index, Neurotec.Interop.HNObject value);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceRemoveZoneAt(Neurotec.Interop.HNObject hSource, System.Int32 index);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NSurveillanceSourceClearZones(Neurotec.Interop.HNObject hSource);

            internal ZoneCollection(NSurveillanceSource owner)
                : base(owner)
            {
            }

            /// <summary>
            /// No mapping from an owner back to this collection is offered, unlike
            /// BestMatchCollection in the event details.
            /// </summary>
            protected override System.Func<NObject, object> GetObjectToCollection()
            {
                throw new System.NotSupportedException();
            }

            protected override int GetNative(Neurotec.Interop.HNObject handle, int index, out Neurotec.Interop.HNObject hValue)
            {
                return NSurveillanceSourceGetZone(handle, index, out hValue);
            }

            protected override int GetAllNative(Neurotec.Interop.HNObject handle, System.IntPtr arValues, int valuesLength)
            {
                throw new System.NotSupportedException();
            }

            /// <summary>
            /// Bulk read through the out-array export, which SupportsGetAllOut advertises; the
            /// caller-buffer form just above throws NotSupportedException.
            /// </summary>
            protected override int GetAllOutNative(Neurotec.Interop.HNObject handle, out System.IntPtr arhValues, out int valueCount)
            {
                return NSurveillanceSourceGetZones(handle, out arhValues, out valueCount);
            }

            protected override int SetNative(Neurotec.Interop.HNObject handle, int index, Neurotec.Interop.HNObject hValue)
            {
                return NSurveillanceSourceSetZone(handle, index, hValue);
            }

            /// <summary>
            /// Plain add is rejected. Adds go through AddWithOutIndexNative, which
            /// SupportsAddWithOutIndex advertises and which returns the new zone's index from
            /// native code.
            /// </summary>
            protected override int AddNative(Neurotec.Interop.HNObject handle, Neurotec.Interop.HNObject hValue)
            {
                throw new System.NotSupportedException();
            }

            protected override int AddWithOutIndexNative(Neurotec.Interop.HNObject handle, Neurotec.Interop.HNObject hValue, out int index)
            {
                return NSurveillanceSourceAddZone(handle, hValue, out index);
            }

            /// <summary>
            /// Insert passes the index straight to the native export, which places the zone there.
            /// </summary>
            protected override int InsertNative(Neurotec.Interop.HNObject handle, int index, Neurotec.Interop.HNObject hValue)
            {
                return NSurveillanceSourceInsertZone(handle, index, hValue);
            }

            /// <summary>
            /// Removal by value throws NotSupportedException; only RemoveAtNative and ClearNative
            /// reach native code to take zones out.
            /// </summary>
            protected override int RemoveWithOutIndexNative(Neurotec.Interop.HNObject handle, Neurotec.Interop.HNObject hValue, out int index)
            {
                throw new System.NotSupportedException();
            }

            protected override int GetCountNative(Neurotec.Interop.HNObject handle, out int value)
            {
                return NSurveillanceSourceGetZoneCount(handle, out value);
            }

            /// <summary>
            /// Capacity can be neither read nor set; both hooks throw NotSupportedException.
            /// </summary>
            protected override int GetCapacityNative(Neurotec.Interop.HNObject handle, out int value)
            {
                throw new System.NotSupportedException();
            }

            protected override int SetCapacityNative(Neurotec.Interop.HNObject handle, int value)
            {
                throw new System.NotSupportedException();
            }

            protected override int RemoveAtNative(Neurotec.Interop.HNObject handle, int index)
            {
                return NSurveillanceSourceRemoveZoneAt(handle, index);
            }

            /// <summary>
            /// Range removal throws NotSupportedException, so zones can only be removed one index
            /// at a time or all at once through ClearNative.
            /// </summary>
            protected override int RemoveRangeNative(Neurotec.Interop.HNObject handle, int index, int count)
            {
                throw new System.NotSupportedException();
            }

            protected override int ClearNative(Neurotec.Interop.HNObject handle)
            {
                return NSurveillanceSourceClearZones(handle);
            }

            protected override int AddCollectionChangedNative(Neurotec.Interop.HNObject hObject, Neurotec.Interop.HNCallback hCallback)
            {
                throw new System.NotSupportedException();
            }

            protected override int RemoveCollectionChangedNative(Neurotec.Interop.HNObject hObject, Neurotec.Interop.HNCallback hCallback)
            {
                throw new System.NotSupportedException();
            }

            protected override bool SupportsGetAllOut
            {
                get { return true; }
            }

            protected override bool SupportsAddWithOutIndex
            {
                get { return true; }
            }
        }
    }
}

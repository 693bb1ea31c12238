/*
 * Wraps a native surveillance event record as a read-only managed object. Each scalar property
 * calls its own Nsed export on SafeHandle, passes the status to NResult.Check and returns the out
 * value. Object-valued members go through the inherited GetObject and GetObjects helpers instead.
 * Two nested read-only collections are created once in the constructor and bound to this instance;
 * they expose best match results and relevant zones through indexed and bulk native getters. The
 * static constructor registers the type with NTypeMap, so a native handle of this type can be
 * turned into an instance through FromHandler, the only caller of the private constructor.
 */
namespace Neurotec.Surveillance
{
    public sealed class NSurveillanceEventDetails : NObject
    {
        private readonly BestMatchCollection _bestMatches;
        private readonly RelevantZoneCollection _relevantZones;

        /// <summary>
        /// Factory handed to NTypeMap: it wraps an existing native handle in a new managed
        /// instance, which also gets its own pair of collections.
        /// </summary>
        private static NObject.FromHandlePlain FromHandler = (Neurotec.Interop.HNObject h) =>
        {
            return new NSurveillanceEventDetails(h);
        };

        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NSurveillanceEventDetailsTypeOf(out Neurotec.Interop.HNObject hValue);

        /// <summary>
        /// Each export returns an int status and delivers its value through an out parameter. The
        /// properties below that call them directly pass that status to NResult.Check before
        /// touching the out value.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetError(Neurotec.Interop.HNObject hDetails, out Neurotec.Interop.HNObject phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetTraceIndex(Neurotec.Interop.HNObject hDetails, out System.Int32 pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetSourceIndex(Neurotec.Interop.HNObject hDetails, out System.Int32 pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetFrameIndex(Neurotec.Interop.HNObject hDetails, out System.UInt64 pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetTimeStamp(Neurotec.Interop.HNObject hDetails, out System.Int64 pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetOriginalImageEx(Neurotec.Interop.HNObject hDetails, out Neurotec.Interop.HNObject pValue);
        /// <summary>
        /// This export yields a pointer to an array of handles plus a count rather than a single
        /// handle, which is why it is handed to GetObjects and not GetObject.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetDetectedFaces(Neurotec.Interop.HNObject hDetails, out System.IntPtr parhValues, out System.Int32 pValueCount);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetAttributes(Neurotec.Interop.HNObject hDetails, out Neurotec.Interop.HNObject phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetAttributesContainsDetails(Neurotec.Interop.HNObject hDetails, out bool pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetFace(Neurotec.Interop.HNObject hDetails, out Neurotec.Interop.HNObject phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetRectangle(Neurotec.Interop.HNObject hDetails, out Neurotec.Drawing.Rectangle pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetStatus(Neurotec.Interop.HNObject hDetails, out Neurotec.Biometrics.NBiometricStatus pValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetTemplateEx(Neurotec.Interop.HNObject hDetails, out Neurotec.Interop.HNObject hValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetSubjectTemplate(Neurotec.Interop.HNObject hDetails, out Neurotec.Interop.HNObject phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetSubjectType(Neurotec.Interop.HNObject hDetails, out NSurveillanceTrackingType phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetFaceConfidence(Neurotec.Interop.HNObject hDetails, out System.Byte phValue);
        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetPedestrianConfidence(Neurotec.Interop.HNObject hDetails, out System.Byte phValue);

        [System.Runtime.InteropServices.DllImport("NSurveillance")]
        private static extern int NsedGetMotionDetectionDetails(Neurotec.Interop.HNObject hDetails, out Neurotec.Interop.HNObject phValue);

        /// <summary>
        /// Runs once before the type is first used. It registers with NTypeMap the native type
        /// query, this managed type, the FromHandler factory and an array of three related managed
        /// types.
        /// </summary>
        static NSurveillanceEventDetails()
        {
            NTypeMap.Add(NSurveillanceEventDetailsTypeOf, typeof(NSurveillanceEventDetails), FromHandler, new System.Type[] { typeof (NSurveillance), typeof (NsedMatchResult), typeof (NsedMotionDetectionDetails) });
        }

        public static NType NativeType
        {
            // Fetched through GetObject with the TypeOf export and the same true flag that the
            // cache-enabled properties below pass.
            get { return GetObject<NType>(NSurveillanceEventDetailsTypeOf, true); }
        }

        /// <summary>
        /// Both collections are built here, once per wrapper, with this instance as their owner.
        /// Because the fields are readonly, BestMatches and RelevantZones return the same
        /// collection objects for the wrapper's whole life.
        /// </summary>
        private NSurveillanceEventDetails(Neurotec.Interop.HNObject handle) : base(handle)
        {
            _bestMatches = new BestMatchCollection(this);
            _relevantZones = new RelevantZoneCollection(this);
        }

        /// <summary>
        /// Returns a plain array rather than a collection: the native export hands back a handle
        /// array and count, and GetObjects converts them in one call.
        /// </summary>
        public Neurotec.Biometrics.NLAttributes[] GetDetectedFaces()
        {
            return GetObjects<Neurotec.Biometrics.NLAttributes>(NsedGetDetectedFaces);
        }

        public Neurotec.Biometrics.NLTemplate GetSubjectTemplate()
        {
            return GetObject<Neurotec.Biometrics.NLTemplate>(NsedGetSubjectTemplate);
        }

        /// <summary>
        /// The cache flag is forwarded unchanged to GetObject. The OriginalImage property is this
        /// call with cache set to true.
        /// </summary>
        public Neurotec.Images.NImage GetOriginalImage(bool cache)
        {
            return GetObject<Neurotec.Images.NImage>(NsedGetOriginalImageEx, cache);
        }

        /// <summary>
        /// The method name is used as it stands. The Attributes property is this call with cache
        /// set to true.
        /// </summary>
        public Neurotec.Biometrics.NLAttributes GetAttribtues(bool cache)
        {
            return GetObject<Neurotec.Biometrics.NLAttributes>(NsedGetAttributes, cache);
        }

        /// <summary>
        /// The Face property is this call with cache set to true.
        /// </summary>
        public Neurotec.Biometrics.NFace GetFace(bool cache)
        {
            return GetObject<Neurotec.Biometrics.NFace>(NsedGetFace, cache);
        }

        /// <summary>
        /// Casts the inherited owner. A null owner yields null, while an owner of any other type
        /// throws InvalidCastException.
        /// </summary>
        public NSurveillance Owner
        {
            get { return (NSurveillance)base.Owner; }
        }

        /// <summary>
        /// Queried from native code on every access, with nothing kept in a managed field, so each
        /// read costs one native call and reflects the record's current value.
        /// </summary>
        public int TraceIndex
        {
            get
            {
                int value;
                NResult.Check(NsedGetTraceIndex(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// Read the same way as TraceIndex: one native call per access, with the status checked
        /// before the value is returned.
        /// </summary>
        public int SourceIndex
        {
            get
            {
                int value;
                NResult.Check(NsedGetSourceIndex(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// The frame counter comes back as an unsigned 64-bit value, so it is exposed as UInt64
        /// rather than int like the trace and source indexes.
        /// </summary>
        public System.UInt64 FrameIndex
        {
            get
            {
                System.UInt64 value;
                NResult.Check(NsedGetFrameIndex(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// The native Int64 is taken as DateTime ticks (100 ns units counted from
        /// DateTime.MinValue) and marked as UTC. For example, 10,000,000 ticks is one second past
        /// that origin. A negative value, or one above DateTime.MaxValue.Ticks, makes the DateTime
        /// constructor throw ArgumentOutOfRangeException.
        /// </summary>
        public System.DateTime TimeStamp
        {
            get
            {
                System.Int64 value;
                NResult.Check(NsedGetTimeStamp(SafeHandle, out value));
                return new System.DateTime(value, System.DateTimeKind.Utc);
            }
        }

        public Neurotec.Images.NImage OriginalImage
        {
            get { return GetOriginalImage(true); }
        }

        public Neurotec.Biometrics.NLAttributes Attributes
        {
            get { return GetAttribtues(true); }
        }

        /// <summary>
        /// Read through its own export rather than derived from the Attributes object, so reading
        /// it does not fetch the attributes themselves.
        /// </summary>
        public bool AttributesContainsDetails
        {
            get
            {
                bool value;
                NResult.Check(NsedGetAttributesContainsDetails(SafeHandle, out value));
                return value;
            }
        }

        public Neurotec.Biometrics.NFace Face
        {
            get { return GetFace(true); }
        }

        /// <summary>
        /// The native export fills a Neurotec.Drawing.Rectangle struct directly through the out
        /// parameter, with no conversion in managed code.
        /// </summary>
        public Neurotec.Drawing.Rectangle Rectangle
        {
            get
            {
                Neurotec.Drawing.Rectangle value;
                NResult.Check(NsedGetRectangle(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// Returned as the enum value the native export writes, with no mapping in between.
        /// </summary>
        public Neurotec.Biometrics.NBiometricStatus Status
        {
            get
            {
                Neurotec.Biometrics.NBiometricStatus value;
                NResult.Check(NsedGetStatus(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// Unlike the image, attributes and face, there is no method taking a cache flag here; true
        /// is passed to GetObject directly.
        /// </summary>
        public Neurotec.Biometrics.NLTemplate Template
        {
            get { return GetObject<Neurotec.Biometrics.NLTemplate>(NsedGetTemplateEx, true); }
        }

        /// <summary>
        /// The subject kind uses the same NSurveillanceTrackingType enum that a source is
        /// configured with.
        /// </summary>
        public NSurveillanceTrackingType SubjectType
        {
            get
            {
                NSurveillanceTrackingType value;
                NResult.Check(NsedGetSubjectType(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// The value type is Byte, so the reported value always lies in 0 to 255. It is read fresh
        /// on each access.
        /// </summary>
        public System.Byte FaceConfidence
        {
            get
            {
                System.Byte value;
                NResult.Check(NsedGetFaceConfidence(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// Read exactly like FaceConfidence, through a separate export, with the same 0 to 255
        /// range given by the Byte type.
        /// </summary>
        public System.Byte PedestrianConfidence
        {
            get
            {
                System.Byte value;
                NResult.Check(NsedGetPedestrianConfidence(SafeHandle, out value));
                return value;
            }
        }

        /// <summary>
        /// Returns the collection built in the constructor, not a new one; its items come from the
        /// native getters that BestMatchCollection overrides.
        /// </summary>
        public BestMatchCollection BestMatches
        {
            get { return _bestMatches; }
        }

        public RelevantZoneCollection RelevantZones
        {
            get { return _relevantZones; }
        }

        /// <summary>
        /// Gets a native error handle, builds the exception with NError.Get, and then disposes the
        /// handle when the using block exits. The return value is computed before that dispose
        /// runs.
        /// </summary>
        public System.Exception Error
        {
            get
            {
                Neurotec.Interop.HNObject handle;
                NResult.Check(NsedGetError(SafeHandle, out handle));
                using (handle)
                {
                    return NError.Get(handle);
                }
            }
        }

        /// <summary>
        /// The property name is used as it stands. The details are fetched through GetObject
        /// without a cache argument, unlike the image, attributes, face and template.
        /// </summary>
        public NsedMotionDetectionDetails MotionDectionDetails
        {
            get { return GetObject<NsedMotionDetectionDetails>(NsedGetMotionDetectionDetails); }
        }

        /// <summary>
        /// Read-only view of the event's best match results. Only the native hooks are overridden
        /// here; change notifications and the caller-buffer bulk read throw NotSupportedException.
        /// </summary>
        public sealed class BestMatchCollection : Neurotec.Collections.ObjectModel.NObjectReadOnlyCollection<NsedMatchResult>
        {
            /// <summary>
            /// Maps an owner back to this collection by casting it to NSurveillanceEventDetails and
            /// reading its _bestMatches field. Any other NObject type throws InvalidCastException.
            /// </summary>
            private static System.Func<NObject, object> GetCollection = (NObject obj) =>
            {
                return ((NSurveillanceEventDetails)obj)._bestMatches;
            };

            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NsedGetBestMatchResultCount(Neurotec.Interop.HNObject hDetails, out System.Int32 pValue);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NsedGetBestMatchResult(Neurotec.Interop.HNObject hDetails, System.Int32 index, out Neurotec.Interop.HNObject phValue);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NsedGetBestMatchResults(Neurotec.Interop.HNObject hDetails, out System.IntPtr parhValues, out System.Int32 pValueCount);

            internal BestMatchCollection(NSurveillanceEventDetails owner) : base(owner)
            {
            }

            protected override System.Func<NObject, object> GetObjectToCollection()
            {
                return GetCollection;
            }

            /// <summary>
            /// Indexed read: the owner's handle and the requested index go straight to the native
            /// export.
            /// </summary>
            protected override int GetNative(Neurotec.Interop.HNObject handle, int index, out Neurotec.Interop.HNObject hValue)
            {
                return NsedGetBestMatchResult(handle, index, out hValue);
            }

            /// <summary>
            /// The caller-buffer bulk form is not offered. Bulk reads use GetAllOutNative instead,
            /// which SupportsGetAllOut advertises.
            /// </summary>
            protected override int GetAllNative(Neurotec.Interop.HNObject handle, System.IntPtr arValues, int valuesLength)
            {
                throw new System.NotSupportedException();
            }

            protected override int GetAllOutNative(Neurotec.Interop.HNObject handle, out System.IntPtr arhValues, out int valueCount)
            {
                return NsedGetBestMatchResults(handle, out arhValues, out valueCount);
            }

            protected override int GetCountNative(Neurotec.Interop.HNObject handle, out int value)
            {
                return NsedGetBestMatchResultCount(handle, out value);
            }

            /// <summary>
            /// Best matches raise no collection-changed notifications, so both subscribing and
            /// unsubscribing throw NotSupportedException.
            /// </summary>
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
        }

        /// <summary>
        /// Same read-only shape as BestMatchCollection, but over zones. Here GetObjectToCollection
        /// is unsupported, so there is no mapping from an owner object back to this collection.
        /// </summary>
        public sealed class RelevantZoneCollection : Neurotec.Collections.ObjectModel.NObjectReadOnlyCollection<NSurveillanceZone>
        {
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NsedGetRelevantZoneCount(Neurotec.Interop.HNObject hDetails, out System.Int32 value);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NsedGetRelevantZone(Neurotec.Interop.HNObject hDetails, System.Int32 index, out Neurotec.Interop.HNObject value);
            [System.Runtime.InteropServices.DllImport("NSurveillance")]
            private static extern int NsedGetRelevantZones(Neurotec.Interop.HNObject hDetails, out System.IntPtr arValues, out System.Int32 valuesLength);

            internal RelevantZoneCollection(NSurveillanceEventDetails owner)
                : base(owner)
            {
            }

            protected override System.Func<NObject, object> GetObjectToCollection()
            {
                throw new System.NotSupportedException();
            }

            protected override int GetNative(Neurotec.Interop.HNObject handle, int index, out Neurotec.Interop.HNObject hValue)
            {
                return NsedGetRelevantZone(handle, index, out hValue);
            }

            protected override int GetAllNative(Neurotec.Interop.HNObject handle, System.IntPtr arValues, int valuesLength)
            {
                throw new System.NotSupportedException();
            }

            protected override int GetAllOutNative(Neurotec.Interop.HNObject handle, out System.IntPtr arhValues, out int valueCount)
            {
                // Bulk read through the out-array export, which matches SupportsGetAllOut
                // returning true.
                return NsedGetRelevantZones(handle, out arhValues, out valueCount);
            }

            protected override int GetCountNative(Neurotec.Interop.HNObject handle, out int value)
            {
                return NsedGetRelevantZoneCount(handle, out value);
            }

            /// <summary>
            /// Relevant zones raise no change notifications; subscribing and unsubscribing both
            /// throw NotSupportedException.
            /// </summary>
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
        }
    }
}

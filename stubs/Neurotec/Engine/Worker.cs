// Engine stand-in: a run of the engine (the Worker). A worker thread reads the sources' frames, paced by their
// frame times, detects and tracks subjects, and raises the events. Stop only asks the worker to
// end, so it may come from any thread, also from inside an event handler, and never waits for a
// worker that may be blocked in a handler.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using Neurotec.Media;

namespace Neurotec.Engine
{
	internal enum EventType
	{
		ImageCaptured = 1, FacesDetected = 2, SubjectAppeared = 3, SubjectTrack = 4, SubjectDisappeared = 5,
		ZoneEnter = 6, ZoneLeave = 7, ZoneCross = 8, ZoneCrossForward = 9, ZoneCrossBackward = 10,
		MotionDetectionStarted = 11, Any = -1,
	}

	internal sealed class Worker
	{
		private const int Faces = 1, MotionDetection = 8;

		private readonly SurveillanceObj engine;
		private readonly List<SourceRun> sources;
		private readonly ManualResetEvent stop = new ManualResetEvent(false);

		private sealed class Track
		{
			public int Trace;
			public Region Region;
			public Region Best;
			public DateTime Time;
		}

		private sealed class SourceRun
		{
			public int Index;
			public SourceObj Source;
			public List<KeyValuePair<Bitmap, int>> Frames;
			public int Next;
			public ulong FrameIndex;
			public DateTime Due;
			public bool Ended;
			public int NextTrace;
			public List<Track> Live = new List<Track>();
		}

		public Worker(SurveillanceObj engine)
		{
			this.engine = engine;
			lock (engine.Sources)
			{
				if (engine.Sources.Count == 0) throw new InvalidOperationException("The engine has no sources to run");
				sources = engine.Sources.Select((s, i) => new SourceRun { Index = i, Source = s }).ToList();
			}
		}

		public void Start()
		{
			new Thread(Work) { IsBackground = true, Name = "Surveillance engine" }.Start();
		}

		public void Stop()
		{
			stop.Set();
		}

		private void Work()
		{
			engine.IsRunningChanged.Invoke(engine);
			DateTime start = DateTime.UtcNow;
			foreach (SourceRun s in sources)
			{
				s.Due = start;
				s.Source.Position = TimeSpan.Zero;
				try
				{
					s.Frames = s.Source.Frames.Frames;
					s.Source.Error = null;
					s.Source.State = NMediaState.Started;
				}
				catch (Exception ex)
				{
					s.Source.Error = ex;
					s.Ended = true;
					Raise(EventType.ImageCaptured, new DetailsObj { SourceIndex = s.Index, TimeStamp = start, Status = Neurotec.Biometrics.NBiometricStatus.InternalError, Error = ex });
				}
			}
			while (!stop.WaitOne(0))
			{
				SourceRun s = sources.Where(x => !x.Ended).OrderBy(x => x.Due).FirstOrDefault();
				if (s == null) break;
				TimeSpan wait = s.Due - DateTime.UtcNow;
				if (wait > TimeSpan.Zero && stop.WaitOne(wait)) break;
				Frame(s);
			}
			foreach (SourceRun s in sources)
			{
				EndSubjects(s, s.Live.ToList());
				s.Source.State = NMediaState.Stopped;
			}
			engine.EndRun(this);
			engine.IsRunningChanged.Invoke(engine);
		}

		private void Frame(SourceRun s)
		{
			KeyValuePair<Bitmap, int> frame = s.Frames[s.Next];
			DateTime time = s.Due;
			NativeProperties properties = engine.Properties;
			var pixels = new Pixels(frame.Key);
			var image = new ImageObj(ImageObj.Copy(frame.Key));
			List<Region> regions = Detector.Detect(pixels, Detector.Threshold(properties.Get<double>("MotionDetection.Sensitivity")));
			Func<DetailsObj> details = () => new DetailsObj { SourceIndex = s.Index, FrameIndex = s.FrameIndex, TimeStamp = time, OriginalImage = image };

			Raise(EventType.ImageCaptured, details());
			if (SubjectType(s.Source) == Faces)
			{
				DetailsObj detected = details();
				detected.DetectedFaces = regions.Select(r => AttributesObj.Of(r, properties, false)).ToArray();
				Raise(EventType.FacesDetected, detected);
			}

			var ended = s.Live.ToList();
			foreach (Region region in regions)
			{
				Track track = s.Live.FirstOrDefault(t => ended.Contains(t) && t.Region.Bounds.IntersectsWith(region.Bounds));
				DetailsObj d = details();
				if (track == null)
				{
					track = new Track { Trace = s.NextTrace++, Region = region, Best = region, Time = time };
					s.Live.Add(track);
					Fill(d, s, track, region, 0, false);
					Raise(EventType.SubjectAppeared, d);
					continue;
				}
				ended.Remove(track);
				Region previous = track.Region;
				double seconds = (time - track.Time).TotalSeconds;
				double speed = seconds > 0 ? Distance(previous.Centre, region.Centre) / seconds : 0;
				track.Region = region;
				track.Time = time;
				if (region.Area > track.Best.Area) track.Best = region;
				Fill(d, s, track, region, speed, true);
				Raise(EventType.SubjectTrack, d);
				Zones(s, track, previous.Centre, region.Centre, details);
			}
			EndSubjects(s, ended);

			if (s.FrameIndex == 0 && (s.Source.TrackingType & MotionDetection) != 0) Raise(EventType.MotionDetectionStarted, details());

			s.FrameIndex++;
			s.Due = time.AddMilliseconds(frame.Value);
			s.Source.Position += TimeSpan.FromMilliseconds(frame.Value);
			if (++s.Next == s.Frames.Count)
			{
				// Unlike a real camera, which keeps delivering new live frames, a camera source
				// here starts its file's frames over from the first, so it never ends on its own.
				if (s.Source.Type == SourceType.Camera) s.Next = 0;
				else
				{
					s.Ended = true;
					EndSubjects(s, s.Live.ToList());
					s.Source.State = NMediaState.Stopped;
				}
			}
		}

		private void Fill(DetailsObj d, SourceRun s, Track track, Region region, double speed, bool details)
		{
			d.TraceIndex = track.Trace;
			d.Rectangle = region.Bounds;
			d.SubjectType = SubjectType(s.Source);
			if (d.SubjectType == Faces)
			{
				d.Attributes = AttributesObj.Of(region, engine.Properties, details);
				d.AttributesContainsDetails = details;
				d.FaceConfidence = d.Attributes["Quality"];
			}
			else
			{
				d.Motion = MotionObj.Of(region, speed);
				d.PedestrianConfidence = d.Motion.Scores[0].Value;
			}
		}

		/// <summary>Faces when the source tracks faces, else MotionDetection.</summary>
		private static int SubjectType(SourceObj source)
		{
			return (source.TrackingType & Faces) != 0 ? Faces : MotionDetection;
		}

		private void EndSubjects(SourceRun s, List<Track> ended)
		{
			foreach (Track track in ended)
			{
				s.Live.Remove(track);
				var d = new DetailsObj
				{
					SourceIndex = s.Index, FrameIndex = s.FrameIndex, TimeStamp = track.Time, TraceIndex = track.Trace,
					Rectangle = track.Region.Bounds, Template = new TemplateObj(track.Best.Template),
					SubjectType = SubjectType(s.Source),
				};
				if (d.SubjectType == Faces)
				{
					List<KeyValuePair<string, byte[]>> watchList;
					lock (engine.Templates) watchList = engine.Templates.ToList();
					d.BestMatches = Detector.Match(track.Best.Template, watchList, engine.Properties.Get<int>("Matching.Threshold"), engine.Properties.Get<int>("Matching.MaximalResultCount"));
				}
				Raise(EventType.SubjectDisappeared, d);
			}
		}

		/// <summary>Patch: enter and leave as the centre goes in or out. Tripwire: cross, forward (from the right of a
		/// segment p(i)->p(i+1) to its left, the way 004's arrow points: left to right over a downward segment) or
		/// backward. A centre on the line counts as on the right, so a step that lands on it crosses once.</summary>
		private void Zones(SourceRun s, Track track, Point from, Point to, Func<DetailsObj> details)
		{
			ZoneObj[] zones;
			lock (s.Source.Zones) zones = s.Source.Zones.ToArray();
			foreach (ZoneObj zone in zones)
			{
				Point[] p;
				lock (zone.Points) p = zone.Points.ToArray();
				var events = new List<EventType>();
				if (zone.Type == 2)
				{
					bool was = Inside(p, from), now = Inside(p, to);
					if (was != now) events.Add(now ? EventType.ZoneEnter : EventType.ZoneLeave);
				}
				else
				{
					for (int i = 0; i + 1 < p.Length; i++)
					{
						long a = Side(p[i], p[i + 1], from), b = Side(p[i], p[i + 1], to);
						if ((a < 0) == (b < 0) || Side(from, to, p[i]) * Side(from, to, p[i + 1]) > 0) continue;
						events.Add(EventType.ZoneCross);
						events.Add(a >= 0 ? EventType.ZoneCrossForward : EventType.ZoneCrossBackward);
					}
				}
				foreach (EventType type in events)
				{
					DetailsObj d = details();
					Fill(d, s, track, track.Region, 0, false);
					d.RelevantZones.Add(zone);
					Raise(type, d);
				}
			}
		}

		/// <summary>Negative on the left of a->b for one walking from a to b on the screen (y down), positive on the right.</summary>
		private static long Side(Point a, Point b, Point p)
		{
			return (long)(b.X - a.X) * (p.Y - a.Y) - (long)(b.Y - a.Y) * (p.X - a.X);
		}

		private static bool Inside(Point[] polygon, Point p)
		{
			bool inside = false;
			for (int i = 0, j = polygon.Length - 1; i < polygon.Length; j = i++)
			{
				if ((polygon[i].Y > p.Y) != (polygon[j].Y > p.Y)
					&& p.X < (double)(polygon[j].X - polygon[i].X) * (p.Y - polygon[i].Y) / (polygon[j].Y - polygon[i].Y) + polygon[i].X)
				{
					inside = !inside;
				}
			}
			return inside;
		}

		private static double Distance(Point a, Point b)
		{
			return Math.Sqrt(Math.Pow(a.X - b.X, 2) + Math.Pow(a.Y - b.Y, 2));
		}

		/// <summary>Calls the handlers of the type and of Any with an array of the one details object.</summary>
		private void Raise(EventType type, DetailsObj details)
		{
			details.Owner = engine;
			IntPtr array = Marshal.AllocHGlobal(IntPtr.Size);
			Marshal.WriteIntPtr(array, details.NewHandle());
			try
			{
				engine.EventCallbacks((int)type).Invoke(engine, (int)type, array, 1);
				engine.EventCallbacks((int)EventType.Any).Invoke(engine, (int)type, array, 1);
			}
			finally
			{
				NativeObject.Release(Marshal.ReadIntPtr(array));
				Marshal.FreeHGlobal(array);
			}
		}
	}
}

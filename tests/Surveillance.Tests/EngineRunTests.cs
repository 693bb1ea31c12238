using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Neurotec.Devices;
using Neurotec.Gui;
using Neurotec.Media;
using Neurotec.Surveillance;
using Xunit;
using Point = System.Drawing.Point;
using Rectangle = System.Drawing.Rectangle;

namespace Surveillance.Tests
{
	public class EngineRunTests
	{
		/// <summary>What a test keeps of one event, read inside its handler.</summary>
		private sealed class Event
		{
			public NSurveillanceEventType Type;
			public int Trace;
			public ulong Frame;
			public DateTime Time;
			public Rectangle Rectangle;
			public Exception Error;
			public string[] Zones;
			public KeyValuePair<string, int>[] Matches;
			public byte[] Template;
			public NsedMotionDetectionDetails Motion;
			public int Faces;
			public uint ImageWidth;
		}

		private static string Data(string name)
		{
			return Path.Combine(Path.GetDirectoryName(typeof(EngineRunTests).Assembly.Location), "data", name);
		}

		private static NSurveillanceSource Video(string name, NSurveillanceTrackingType trackingType)
		{
			return new NSurveillanceSource(trackingType, new NMediaReader(Data(name), NMediaType.Video, false));
		}

		/// <summary>Starts the engine, records every event until it stops; onEvent may act inside the handler.</summary>
		private static List<Event> Run(NSurveillance surveillance, Action<Event> onEvent = null)
		{
			var events = new List<Event>();
			var finished = new ManualResetEvent(false);
			EventHandler<NSurveillanceEventArgs> any = (sender, e) =>
			{
				Assert.Same(surveillance, sender);
				foreach (NSurveillanceEventDetails d in e.EventDetailsArray)
				{
					var item = new Event { Type = e.EventType, Trace = d.TraceIndex, Frame = d.FrameIndex, Time = d.TimeStamp, Rectangle = d.Rectangle, Error = d.Error };
					item.Zones = d.RelevantZones.Select(z => z.Id).ToArray();
					item.Matches = d.BestMatches.Select(m => new KeyValuePair<string, int>(m.Id, m.Score)).ToArray();
					item.Template = d.Template == null ? null : d.Template.Save().ToArray();
					item.Motion = d.MotionDectionDetails;
					item.Faces = d.GetDetectedFaces().Length;
					item.ImageWidth = d.OriginalImage == null ? 0 : d.OriginalImage.Width;
					lock (events) events.Add(item);
					if (onEvent != null) onEvent(item);
					d.Dispose();
				}
			};
			EventHandler<EventArgs> running = (sender, e) =>
			{
				if (!surveillance.IsRunning) finished.Set();
			};
			surveillance.Any += any;
			surveillance.IsRunningChanged += running;
			surveillance.Start();
			Assert.True(finished.WaitOne(TimeSpan.FromSeconds(20)), "the run did not end");
			surveillance.Any -= any;
			surveillance.IsRunningChanged -= running;
			return events;
		}

		private static IEnumerable<Event> Of(IEnumerable<Event> events, NSurveillanceEventType type)
		{
			return events.Where(e => e.Type == type);
		}

		[Fact]
		public void VideoSubjectsAppearAreTrackedAndDisappear()
		{
			using (var surveillance = new NSurveillance())
			{
				NSurveillanceSource source = Video("two-subjects.gif", NSurveillanceTrackingType.Faces);
				var capturing = new List<NMediaState>();
				source.IsCapturingChanged += (sender, e) => capturing.Add(((NSurveillanceSource)sender).State);
				surveillance.Sources.Add(source);
				List<Event> events = Run(surveillance);

				Event[] frames = Of(events, NSurveillanceEventType.ImageCaptured).ToArray();
				Assert.Equal(10, frames.Length);
				Assert.Equal(Enumerable.Range(0, 10).Select(i => (ulong)i), frames.Select(f => f.Frame));
				Assert.Equal(TimeSpan.FromMilliseconds(180), frames[9].Time - frames[0].Time);
				Assert.All(frames, f => Assert.Equal(80u, f.ImageWidth));
				Assert.All(Of(events, NSurveillanceEventType.FacesDetected), f => Assert.Equal(2, f.Faces));

				Event[] appeared = Of(events, NSurveillanceEventType.SubjectAppeared).ToArray();
				Assert.Equal(new[] { 0, 1 }, appeared.Select(e => e.Trace));
				Assert.Equal(new Rectangle(5, 8, 10, 10), appeared[0].Rectangle);
				Event[] tracked = Of(events, NSurveillanceEventType.SubjectTrack).Where(e => e.Trace == 0).ToArray();
				Assert.Equal(9, tracked.Length);
				Assert.Equal(new Rectangle(50, 8, 10, 10), tracked.Last().Rectangle);
				Event[] disappeared = Of(events, NSurveillanceEventType.SubjectDisappeared).ToArray();
				Assert.Equal(new[] { 0, 1 }, disappeared.Select(e => e.Trace));
				Assert.All(disappeared, e => Assert.Equal(192, e.Template.Length));
				Assert.Equal("Started,Stopped", string.Join(",", capturing));
				Assert.False(surveillance.IsRunning);
			}
		}

		[Fact]
		public void DisappearingFacesAreMatchedAgainstTheWatchList()
		{
			using (var surveillance = new NSurveillance())
			{
				surveillance.Sources.Add(Video("two-subjects.gif", NSurveillanceTrackingType.Faces));
				Event[] first = Of(Run(surveillance), NSurveillanceEventType.SubjectDisappeared).ToArray();
				surveillance.AddTemplate("red", first[0].Template);
				surveillance.AddTemplate("red again", first[0].Template);
				surveillance.AddTemplate("red once more", first[0].Template);
				surveillance.AddTemplate("blue", first[1].Template);
				surveillance.MatchingMaximalResultCount = 2;

				Event[] second = Of(Run(surveillance), NSurveillanceEventType.SubjectDisappeared).ToArray();
				KeyValuePair<string, int>[] red = second[0].Matches, blue = second[1].Matches;
				Assert.Equal(2, red.Length);
				Assert.All(red, m => Assert.StartsWith("red", m.Key));
				Assert.All(red, m => Assert.Equal(100, m.Value));
				Assert.Equal("blue", Assert.Single(blue).Key);
				Assert.True(Assert.Single(blue).Value >= surveillance.MatchingThreshold);
			}
		}

		[Fact]
		public void ZonesReportEnterLeaveAndCrossingDirection()
		{
			using (var surveillance = new NSurveillance())
			{
				NSurveillanceSource source = Video("crossing.gif", NSurveillanceTrackingType.MotionDetection);
				var patch = new NSurveillanceZone { Id = "patch", Type = NSurveillanceZoneType.Patch };
				foreach (var p in new[] { new Point(30, 10), new Point(50, 10), new Point(50, 50), new Point(30, 50) }) patch.Points.Add(p);
				var down = new NSurveillanceZone { Id = "down", Type = NSurveillanceZoneType.Tripwire };
				down.Points.Add(new Point(40, 0));
				down.Points.Add(new Point(40, 59));
				var up = new NSurveillanceZone { Id = "up", Type = NSurveillanceZoneType.Tripwire };
				up.Points.Add(new Point(40, 59));
				up.Points.Add(new Point(40, 0));
				// The square's centre steps 38, 44, 50: it lands on this line, then leaves it.
				var onto = new NSurveillanceZone { Id = "onto", Type = NSurveillanceZoneType.Tripwire };
				onto.Points.Add(new Point(44, 0));
				onto.Points.Add(new Point(44, 59));
				source.Zones.Add(patch);
				source.Zones.Add(down);
				source.Zones.Add(up);
				source.Zones.Add(onto);
				surveillance.Sources.Add(source);
				List<Event> events = Run(surveillance);

				Func<NSurveillanceEventType, string> zones = type => string.Join(",", Of(events, type).SelectMany(e => e.Zones));
				Assert.Equal("patch", zones(NSurveillanceEventType.ZoneEnter));
				Assert.Equal("patch", zones(NSurveillanceEventType.ZoneLeave));
				Assert.Equal("down,up,onto", zones(NSurveillanceEventType.ZoneCross));
				Assert.Equal("down,onto", zones(NSurveillanceEventType.ZoneCrossForward));
				Assert.Equal("up", zones(NSurveillanceEventType.ZoneCrossBackward));
				Assert.True(Of(events, NSurveillanceEventType.ZoneEnter).Single().Frame < Of(events, NSurveillanceEventType.ZoneLeave).Single().Frame);

				Assert.Single(Of(events, NSurveillanceEventType.MotionDetectionStarted));
				NsedMotionDetectionDetails motion = Of(events, NSurveillanceEventType.SubjectTrack).First().Motion;
				Assert.Equal(64, motion.Area);
				Assert.Equal(300, motion.Speed, 0);
				Assert.Equal("Other", motion.RecomendedObjectClass);
				Assert.Equal(100, motion.Scores["Other"]);
				Assert.Equal(new[] { "Person", "Vehicle", "Other" }, motion.Scores.Select(x => x.Key));
			}
		}

		[Fact]
		public void StopFromInsideAHandlerEndsTheRunAndItsSubjects()
		{
			using (var surveillance = new NSurveillance())
			{
				surveillance.Sources.Add(Video("two-subjects.gif", NSurveillanceTrackingType.Faces));
				List<Event> events = Run(surveillance, e =>
				{
					if (e.Type == NSurveillanceEventType.ImageCaptured && e.Frame == 2) surveillance.Stop();
				});
				Assert.Equal(3, Of(events, NSurveillanceEventType.ImageCaptured).Count());
				Assert.Equal(2, Of(events, NSurveillanceEventType.SubjectDisappeared).Count());
			}
		}

		[Fact]
		public void CamerasLoopUntilStopped()
		{
			using (var surveillance = new NSurveillance())
			{
				NCamera camera;
				using (var form = new ConnectToDeviceForm())
				{
					camera = (NCamera)surveillance.DeviceManager.ConnectToDevice(form.SelectedPlugin, Data("crossing.gif"));
				}
				surveillance.Sources.Add(new NSurveillanceSource(NSurveillanceTrackingType.MotionDetection, camera));
				List<Event> events = Run(surveillance, e =>
				{
					if (e.Frame == 15) surveillance.Stop();
				});
				Assert.Equal(2, Of(events, NSurveillanceEventType.SubjectAppeared).Count());
			}
		}

		[Fact]
		public void RemovedHandlersAreNoLongerCalled()
		{
			using (var surveillance = new NSurveillance())
			{
				surveillance.Sources.Add(Video("two-subjects.gif", NSurveillanceTrackingType.MotionDetection));
				int removedCalls = 0, keptCalls = 0;
				EventHandler<NSurveillanceEventArgs> removed = (s, e) => removedCalls++;
				EventHandler<NSurveillanceEventArgs> kept = (s, e) => keptCalls++;
				surveillance.ImageCaptured += removed;
				surveillance.ImageCaptured += kept;
				surveillance.ImageCaptured -= removed;
				Run(surveillance);
				Assert.Equal(0, removedCalls);
				Assert.Equal(10, keptCalls);
				Assert.Throws<ArgumentException>(() => surveillance.ImageCaptured -= removed);
			}
		}

		[Fact]
		public void StartFailuresAreReported()
		{
			using (var surveillance = new NSurveillance())
			{
				var noSources = Assert.Throws<InvalidOperationException>(() => surveillance.Start());
				Assert.Contains("no sources", noSources.Message);

				var missing = new NSurveillanceSource(NSurveillanceTrackingType.Faces, new NMediaReader(Data("missing.gif"), NMediaType.Video, false));
				surveillance.Sources.Add(missing);
				Event failed = Assert.Single(Run(surveillance));
				Assert.IsType<FileNotFoundException>(failed.Error);
				Assert.IsType<FileNotFoundException>(missing.Error);
			}
		}
	}
}

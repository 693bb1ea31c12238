using System;
using System.IO;
using System.Linq;
using Neurotec;
using Neurotec.Biometrics;
using Neurotec.Media;
using Neurotec.Surveillance;
using Xunit;
using Point = System.Drawing.Point;

namespace Surveillance.Tests
{
	public class EngineObjectsTests
	{
		[Fact]
		public void PropertiesAreStoredResetAndCarriedByBags()
		{
			using (var surveillance = new NSurveillance())
			{
				Assert.Equal(60, surveillance.MatchingThreshold);
				surveillance.MatchingThreshold = 72;
				surveillance.FacesTemplateSize = NTemplateSize.Large;
				surveillance.FacesDetermineAge = true;
				surveillance.MotionDetectionSensitivity = 0.25;
				Assert.Equal(72, surveillance.MatchingThreshold);
				Assert.Equal(NTemplateSize.Large, surveillance.FacesTemplateSize);
				Assert.True(surveillance.FacesDetermineAge);

				var captured = new NPropertyBag();
				surveillance.CaptureProperties(captured);
				surveillance.ResetProperty("Matching.Threshold");
				Assert.Equal(60, surveillance.MatchingThreshold);

				NPropertyBag parsed = NPropertyBag.Parse(captured.ToString());
				using (var other = new NSurveillance())
				{
					parsed.ApplyTo(other);
					Assert.Equal(72, other.MatchingThreshold);
					Assert.Equal(NTemplateSize.Large, other.FacesTemplateSize);
					Assert.Equal(0.25, other.MotionDetectionSensitivity);
					Assert.Equal(15f, other.FacesMaximalRoll);
				}

				Assert.Throws<ArgumentException>(() => surveillance.SetProperty("Faces.NoSuchProperty", 1));
				Assert.Throws<FormatException>(() => NPropertyBag.Parse("Matching.Threshold"));
				Assert.Throws<FormatException>(() => NPropertyBag.Parse("Matching.Threshold=high").ApplyTo(surveillance));
			}
		}

		[Fact]
		public void ConfigurationFileMakesSourcesZonesAndProperties()
		{
			using (var files = new TestFiles())
			{
				files.Image("hall.png", 64, 48);
				files.Image("door.png", 32, 24);
				string config = files.Text("config.xml",
					"<SurveillanceConfig><Cameras>" +
					"<Camera Video=\"hall.png\" TrackingType=\"MotionDetection\"><Zones>" +
					"<Zone Id=\"entry\" Type=\"Patch\" Color=\"80FF0000\"><Point X=\"1\" Y=\"2\"/><Point X=\"30\" Y=\"2\"/><Point X=\"30\" Y=\"40\"/></Zone>" +
					"<Zone Id=\"line\" Type=\"Tripwire\"><Point X=\"0\" Y=\"10\"/><Point X=\"60\" Y=\"10\"/></Zone>" +
					"</Zones></Camera>" +
					"<Camera Camera=\"door.png\" TrackingType=\"Faces, MotionDetection\"/>" +
					"</Cameras><SurveillanceProperties>Matching.Threshold=55;Faces.DetectBlink=True</SurveillanceProperties></SurveillanceConfig>");

				using (var surveillance = new NSurveillance(config))
				{
					Assert.Equal(2, surveillance.Sources.Count);
					NSurveillanceSource video = surveillance.Sources[0], camera = surveillance.Sources[1];
					Assert.Equal(NSurveillanceSourceType.Video, video.Type);
					Assert.Equal(NSurveillanceTrackingType.MotionDetection, video.TrackingType);
					Assert.Equal(NSurveillanceSourceType.Camera, camera.Type);
					Assert.Equal(NSurveillanceTrackingType.Faces | NSurveillanceTrackingType.MotionDetection, camera.TrackingType);
					Assert.Equal("Camera door", camera.Camera.ToString());

					Assert.Equal(new[] { "entry", "line" }, video.Zones.Select(z => z.Id));
					Assert.Equal("Patch,Tripwire", string.Join(",", video.Zones.Select(z => z.Type)));
					Assert.Equal(new[] { new Point(1, 2), new Point(30, 2), new Point(30, 40) }, video.Zones[0].Points.ToArray());
					Assert.Equal(video, video.Zones[1].Owner);

					Assert.Equal(55, surveillance.MatchingThreshold);
					Assert.True(surveillance.FacesDetectBlink);
				}

				Assert.Throws<FileNotFoundException>(() => new NSurveillance(files.Path("missing.xml")));
				string bad = files.Text("bad.xml", "<SurveillanceConfig><Cameras><Camera TrackingType=\"Faces\"/></Cameras></SurveillanceConfig>");
				Assert.Throws<FormatException>(() => new NSurveillance(bad));
			}
		}

		[Fact]
		public void TemplatesAreListedAndRemoved()
		{
			using (var surveillance = new NSurveillance())
			{
				surveillance.AddTemplate("anna", new byte[] { 1, 2, 3 });
				surveillance.AddTemplate("bert", new byte[] { 4, 5, 6 });
				Assert.Equal(new[] { "anna", "bert" }, surveillance.GetTemplateIds());

				surveillance.RemoveTemplate("anna");
				Assert.Equal(new[] { "bert" }, surveillance.GetTemplateIds());

				// The engine's own error reaches the caller through NResult.
				var missing = Assert.Throws<ArgumentException>(() => surveillance.RemoveTemplate("anna"));
				Assert.Contains("anna", missing.Message);
				Assert.Throws<ArgumentException>(() => surveillance.AddTemplate("bert", new byte[] { 7 }));
				Assert.Throws<ArgumentNullException>(() => surveillance.AddTemplate("carl", (byte[])null));

				surveillance.RemoveAllTemplates();
				Assert.Empty(surveillance.GetTemplateIds());
			}
		}

		[Fact]
		public void SourcesAndZonesAreNativeCollections()
		{
			using (var files = new TestFiles())
			using (var surveillance = new NSurveillance())
			{
				var first = new NSurveillanceSource(NSurveillanceTrackingType.Faces, new NMediaReader(files.Image("a.png", 40, 30), NMediaType.Video, false));
				var second = new NSurveillanceSource { Video = new NMediaReader(files.Image("b.png", 20, 10), NMediaType.Video, false), TrackingType = NSurveillanceTrackingType.MotionDetection };
				Assert.Equal(0, surveillance.Sources.Add(first));
				Assert.Equal(1, surveillance.Sources.Add(second));
				Assert.True(surveillance.Sources.Contains(second));
				Assert.Equal(second, surveillance.Sources[1]);
				Assert.Throws<InvalidOperationException>(() => surveillance.Sources.Add(second));

				NMediaFormat format = second.GetFormats().Single();
				Assert.Equal("20 x 10, 10 fps", format.ToString());
				Assert.Equal(format, second.GetCurrentFormat());
				second.SetCurrentFormat(format);
				Assert.Throws<ArgumentException>(() => second.SetCurrentFormat(first.GetFormats()[0]));

				var zone = new NSurveillanceZone { Id = "gate", Type = NSurveillanceZoneType.Tripwire };
				zone.Points.Add(new Point(0, 0));
				zone.Points.Add(new Point(10, 0));
				zone.Points.Insert(1, new Point(5, 5));
				zone.Points[2] = new Point(10, 10);
				zone.Points.RemoveAt(0);
				Assert.Equal(new[] { new Point(5, 5), new Point(10, 10) }, zone.Points.ToArray());
				first.Zones.Add(zone);
				first.Zones.Insert(0, new NSurveillanceZone { Id = "yard" });
				Assert.Equal(new[] { "yard", "gate" }, first.Zones.Select(z => z.Id));
				Assert.Equal(NSurveillanceZoneType.Patch, first.Zones[0].Type);
				Assert.True(first.Zones.Remove(zone));
				Assert.Throws<ArgumentOutOfRangeException>(() => first.Zones.RemoveAt(3));

				Assert.True(surveillance.Sources.Remove(first));
				Assert.Equal(new[] { second }, surveillance.Sources.ToArray());
				surveillance.Sources.Clear();
				Assert.Equal(0, surveillance.Sources.Count);
				Assert.Equal(NMediaState.Stopped, second.State);
			}
		}
	}
}

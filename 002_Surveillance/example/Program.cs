/*
 * Runs a video file through NSurveillance with one tracking type and prints a line for every event
 * detail until the engine stops. Main checks the arguments and adds one source that reads the
 * file. It subscribes a printer to the Any event and a stopper to IsRunningChanged, then starts
 * the engine and blocks on a ManualResetEvent that the stopper sets. Describe builds each printed
 * line.
 */
using System;
using System.Linq;
using System.Threading;
using Neurotec.Media;
using Neurotec.Surveillance;

/// <summary>
/// Runs the engine on a video file with a tracking type and prints each event until the video ends.
/// </summary>
internal static class Program
{
	private static int Main(string[] args)
	{
		if (args.Length < 1 || args.Length > 2)
		{
			Console.Error.WriteLine("Usage: SurveillanceExample.exe <video file> [Faces|MotionDetection]");
			return 2;
		}
		// Enum.Parse is case-sensitive and throws ArgumentException on an unknown name, so "faces"
		// fails; with only a file argument, Faces is used.
		var trackingType = (NSurveillanceTrackingType)Enum.Parse(typeof(NSurveillanceTrackingType), args.Length > 1 ? args[1] : "Faces");
		using (var finished = new ManualResetEvent(false))
		using (var surveillance = new NSurveillance())
		{
			surveillance.Sources.Add(new NSurveillanceSource(trackingType, new NMediaReader(args[0], NMediaType.Video, false)));
			surveillance.Any += (sender, e) =>
			{
				foreach (NSurveillanceEventDetails details in e.EventDetailsArray)
				{
					// Each details object is disposed as soon as its line is written, so the
					// handler keeps none of them.
					using (details)
					{
						Console.WriteLine(Describe(e.EventType, details));
					}
				}
			};
			surveillance.IsRunningChanged += (sender, e) =>
			{
				// Only a change to not running sets the event, so Main stays blocked while the
				// engine runs.
				if (!surveillance.IsRunning) finished.Set();
			};
			surveillance.Start();
			finished.WaitOne();
		}
		return 0;
	}

	private static string Describe(NSurveillanceEventType type, NSurveillanceEventDetails details)
	{
		string text = string.Format("{0}: source {1}, frame {2}", type, details.SourceIndex, details.FrameIndex);
		// An error ends the line early, so trace, zones and matches are never added to it.
		if (details.Error != null) return text + ", error: " + details.Error.Message;
		if (details.TraceIndex >= 0) text += string.Format(", trace {0}, {1}", details.TraceIndex, details.Rectangle);
		if (details.RelevantZones.Count > 0) text += ", zones: " + string.Join(" ", details.RelevantZones.Select(z => z.Id));
		// Matches are listed only when a face subject disappears, as id=score pairs joined by
		// spaces, for example ", matches: 7=80 9=45".
		if (type == NSurveillanceEventType.SubjectDisappeared && details.SubjectType == NSurveillanceTrackingType.Faces)
		{
			text += ", matches: " + string.Join(" ", details.BestMatches.Select(m => m.Id + "=" + m.Score));
		}
		return text;
	}
}

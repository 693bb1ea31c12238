// Engine stand-in: an engine made from a configuration file, the XML that 004's LoadFromConfig
// reads: SurveillanceConfig/Cameras/Camera (attribute Video or Camera naming a frame file, and
// TrackingType) with Zones/Zone (Id, Type; Point children with X and Y) in source order, and
// SurveillanceConfig/SurveillanceProperties ("Name=Value;...").
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Neurotec.Engine
{
	internal static class Configuration
	{
		private static readonly string[] TrackingNames = { "Faces", "Iris", "Objects", "MotionDetection", "Vehicles" };

		public static SurveillanceObj Load(string fileName)
		{
			if (string.IsNullOrEmpty(fileName)) throw new ArgumentNullException("fileName");
			XElement root = XDocument.Load(fileName).Root;
			if (root.Name != "SurveillanceConfig") throw new FormatException("Not a surveillance configuration: " + fileName);
			string directory = Path.GetDirectoryName(Path.GetFullPath(fileName));
			var surveillance = new SurveillanceObj();
			foreach (XElement camera in root.Elements("Cameras").Elements("Camera"))
			{
				var source = new SourceObj(ParseTrackingType((string)camera.Attribute("TrackingType") ?? "Faces"));
				string video = (string)camera.Attribute("Video"), device = (string)camera.Attribute("Camera");
				if (video != null) source.Video = new MediaReaderObj(Path.Combine(directory, video));
				else if (device != null) source.Camera = surveillance.DeviceManager.Connect(Path.Combine(directory, device));
				else throw new FormatException("A camera needs a Video or Camera attribute");
				foreach (XElement element in camera.Elements("Zones").Elements("Zone"))
				{
					var zone = new ZoneObj { Id = (string)element.Attribute("Id"), Type = ParseZoneType((string)element.Attribute("Type") ?? "Patch"), Owner = source };
					zone.Points.AddRange(element.Elements("Point").Select(p => new System.Drawing.Point((int)p.Attribute("X"), (int)p.Attribute("Y"))));
					source.Zones.Add(zone);
				}
				surveillance.AddSource(source);
			}
			XElement properties = root.Element("SurveillanceProperties");
			if (properties != null) NPropertyBag.Parse(properties.Value).ToList().ForEach(x => surveillance.Properties.Set(x.Key, x.Value));
			return surveillance;
		}

		/// <summary>Tracking type flags by name ("Faces, MotionDetection") or number.</summary>
		public static int ParseTrackingType(string value)
		{
			int result;
			if (int.TryParse(value, out result)) return result;
			foreach (string name in value.Split(',').Select(x => x.Trim()))
			{
				int index = Array.IndexOf(TrackingNames, name);
				if (index < 0) throw new FormatException("Unknown tracking type: " + name);
				result |= 1 << index;
			}
			return result;
		}

		private static int ParseZoneType(string value)
		{
			return value == "Tripwire" ? 1 : value == "Patch" ? 2 : int.Parse(value);
		}
	}
}

/*
 * Kinds of surveillance source: Camera, Video, or Unknown as -1.
 */
namespace Neurotec.Surveillance
{
	public enum NSurveillanceSourceType
	{
		Camera = 1,
		Video = 2,
		Unknown = -1,
	}
}

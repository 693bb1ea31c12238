/*
 * Tracking kinds are distinct powers of two; All is -1, with every bit set.
 */
namespace Neurotec.Surveillance
{
	public enum NSurveillanceTrackingType
	{
		Faces = 1,
		Iris = 2,
		Objects = 4,
		MotionDetection = 8,
		Vehicles = 16,
		All = -1,
	}
}

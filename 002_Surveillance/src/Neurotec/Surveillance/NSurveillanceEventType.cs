/*
 * Surveillance event kinds: Unknown is 0, the named events run 1 to 11, and Any is -1.
 */
namespace Neurotec.Surveillance
{
	public enum NSurveillanceEventType
	{
		Unknown = 0,
		ImageCaptured = 1,
		FacesDetected = 2,
		SubjectAppeared = 3,
		SubjectTrack = 4,
		SubjectDisappeared = 5,
		ZoneEnter = 6,
		ZoneLeave = 7,
		ZoneCross = 8,
		ZoneCrossForward = 9,
		ZoneCrossBackward = 10,
		MotionDetectionStarted = 11,
		Any = -1,
	}
}

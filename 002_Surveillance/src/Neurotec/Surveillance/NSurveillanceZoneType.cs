/*
 * Zone kinds: Tripwire is 1 and Patch is 2.
 */
namespace Neurotec.Surveillance
{
	public enum NSurveillanceZoneType
	{
		Tripwire = 1,
		Patch = 2,
	}
}

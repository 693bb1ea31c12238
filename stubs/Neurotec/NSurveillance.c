/*
 * Stand-in for the SDK's native engine library NSurveillance (libNSurveillance.so).
 * It holds no logic: each exported function jumps to the function that the managed engine
 * stand-in (stubs/Neurotec, Engine/Exports.cs) registers under its name through NStubSet
 * at start-up, so any signature passes through unchanged.
 */
#include <string.h>

#define FUNCTIONS \
	F(NsedGetError) \
	F(NsedGetTraceIndex) \
	F(NsedGetSourceIndex) \
	F(NsedGetFrameIndex) \
	F(NsedGetTimeStamp) \
	F(NsedGetOriginalImageEx) \
	F(NsedGetDetectedFaces) \
	F(NsedGetAttributes) \
	F(NsedGetAttributesContainsDetails) \
	F(NsedGetFace) \
	F(NsedGetRectangle) \
	F(NsedGetStatus) \
	F(NsedGetTemplateEx) \
	F(NsedGetSubjectTemplate) \
	F(NsedGetSubjectType) \
	F(NsedGetFaceConfidence) \
	F(NsedGetPedestrianConfidence) \
	F(NsedGetMotionDetectionDetails) \
	F(NsedGetBestMatchResultCount) \
	F(NsedGetBestMatchResult) \
	F(NsedGetBestMatchResults) \
	F(NsedGetRelevantZoneCount) \
	F(NsedGetRelevantZone) \
	F(NsedGetRelevantZones) \
	F(NsedMatchResultGetScore) \
	F(NsedMatchResultGetId) \
	F(NsedMotionDetectionDetailsGetRecomendedObjectClass) \
	F(NsedMotionDetectionDetailsGetArea) \
	F(NsedMotionDetectionDetailsGetSpeed) \
	F(NsedMotionDetectionDetailsGetObjectClassCount) \
	F(NsedMotionDetectionDetailsGetObjectClassAt) \
	F(NsedMotionDetectionDetailsGetObjectClasses) \
	F(NsedMotionDetectionDetailsGetObjectClassScore) \
	F(NNameScorePairDispose) \
	F(NSurveillanceCreate) \
	F(NSurveillanceCreateFromConfigurationFileN) \
	F(NSurveillanceGetDeviceManager) \
	F(NSurveillanceAddEventEx) \
	F(NSurveillanceRemoveEventEx) \
	F(NSurveillanceAddIsRunningChanged) \
	F(NSurveillanceRemoveIsRunningChanged) \
	F(NSurveillanceStart) \
	F(NSurveillanceStop) \
	F(NSurveillanceIsRunning) \
	F(NSurveillanceAddTemplateN) \
	F(NSurveillanceRemoveTemplateN) \
	F(NSurveillanceRemoveAllTemplates) \
	F(NSurveillanceGetTemplateIdsN) \
	F(NSurveillanceGetSourceCount) \
	F(NSurveillanceGetSources) \
	F(NSurveillanceAddSource) \
	F(NSurveillanceGetSource) \
	F(NSurveillanceRemoveSourceAt) \
	F(NSurveillanceClearSources) \
	F(NSurveillanceSourceCreate) \
	F(NSurveillanceSourceCreateFromCamera) \
	F(NSurveillanceSourceCreateFromMediaReader) \
	F(NSurveillanceSourceGetType) \
	F(NSurveillanceSourceSetCamera) \
	F(NSurveillanceSourceGetCamera) \
	F(NSurveillanceSourceSetVideo) \
	F(NSurveillanceSourceGetVideo) \
	F(NSurveillanceSourceGetLength) \
	F(NSurveillanceSourceGetPosition) \
	F(NSurveillanceSourceSetCurrentFormat) \
	F(NSurveillanceSourceGetCurrentFormat) \
	F(NSurveillanceSourceGetFormats) \
	F(NSurveillanceSourceGetState) \
	F(NSurveillanceSourceSetTrackingType) \
	F(NSurveillanceSourceGetTrackingType) \
	F(NSurveillanceSourceGetError) \
	F(NSurveillanceSourceAddIsCapturingChanged) \
	F(NSurveillanceSourceRemoveIsCapturingChanged) \
	F(NSurveillanceSourceGetZoneCount) \
	F(NSurveillanceSourceGetZones) \
	F(NSurveillanceSourceAddZone) \
	F(NSurveillanceSourceInsertZone) \
	F(NSurveillanceSourceGetZone) \
	F(NSurveillanceSourceSetZone) \
	F(NSurveillanceSourceRemoveZoneAt) \
	F(NSurveillanceSourceClearZones) \
	F(NSurveillanceZoneCreate) \
	F(NSurveillanceZoneGetId) \
	F(NSurveillanceZoneSetId) \
	F(NSurveillanceZoneGetType) \
	F(NSurveillanceZoneSetType) \
	F(NSurveillanceZoneGetPointCount) \
	F(NSurveillanceZoneGetPoint) \
	F(NSurveillanceZoneGetPoints) \
	F(NSurveillanceZoneSetPoint) \
	F(NSurveillanceZoneAddPoint) \
	F(NSurveillanceZoneInsertPoint) \
	F(NSurveillanceZoneRemovePointAt) \
	F(NSurveillanceZoneClearPoints) \
	F(NCalibrationParamsGetDefault) \
	F(NCameraCalibrationCreate) \
	F(NCameraCalibrationCalibrate) \
	F(NCameraCalibrationGetWidth) \
	F(NCameraCalibrationSetWidth) \
	F(NCameraCalibrationGetHeight) \
	F(NCameraCalibrationSetHeight) \
	F(NCameraCalibrationGetHorizontalFieldOfView) \
	F(NCameraCalibrationSetHorizontalFieldOfView) \
	F(NCameraCalibrationGetInstalationHeight) \
	F(NCameraCalibrationSetInstalationHeight) \
	F(NCameraCalibrationGetTilt) \
	F(NCameraCalibrationSetTilt) \
	F(NCameraCalibrationGetRoll) \
	F(NCameraCalibrationSetRoll) \
	F(NCameraCalibrationTryGetProjection)

#if defined(__x86_64__)
#define JUMP(n) "\tjmp *p_" #n "(%rip)\n"
#elif defined(__aarch64__)
#define JUMP(n) "\tadrp x16, p_" #n "\n\tldr x16, [x16, :lo12:p_" #n "]\n\tbr x16\n"
#else
#error "Forwarders are written for x86-64 and AArch64"
#endif

#define F(n) __attribute__((visibility("hidden"))) void *p_##n; \
	__asm__(".pushsection .text\n.globl " #n "\n.type " #n ", @function\n" #n ":\n" JUMP(n) ".popsection\n");
FUNCTIONS
#undef F

#define F(n) { #n, &p_##n },
static const struct { const char *name; void **slot; } functions[] = { FUNCTIONS };
#undef F

int NStubSet(const char *name, void *function)
{
	for (size_t i = 0; i < sizeof(functions) / sizeof(functions[0]); i++) {
		if (strcmp(functions[i].name, name) == 0) {
			*functions[i].slot = function;
			return 0;
		}
	}
	return -1;
}

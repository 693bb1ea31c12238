internal static class NAssemblyInfo
{
	public const string TitleBase = "Briradex Surveillance";
	public const string Variant = null;

	public const string VersionBuildRevision = "0.0";

	public const string CopyrightYears = "2009-2016";
}

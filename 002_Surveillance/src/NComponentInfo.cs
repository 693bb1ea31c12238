/// <summary>
/// Constant strings naming the component's company, display name and version.
/// </summary>
internal static class NComponentInfo
{
	public const string Company = "Briradex";
	public const string Name = "Briradex Surveillance";
	public const string Version = "5.0";
}

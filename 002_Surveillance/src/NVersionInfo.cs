/// <summary>
/// Constant strings naming the company and the .NET build version.
/// </summary>
internal static class NVersionInfo
{
	public const string Company = "Briradex";
	public const string DotNetVersion = "5.0.NET";
}

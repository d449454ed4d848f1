/*
 * Joins the numeric and public parts into one string and stamps it as both the informational and
 * the file version of the assembly.
 */
using System.Reflection;

[assembly: AssemblyInformationalVersion(VersionInfo.Version)]
[assembly: AssemblyFileVersion(VersionInfo.FileVersion)]

internal static class VersionInfo
{
	private const string _public      = ".20251.12";
	private const string _numeric     = "8.0";

	internal const string Version     = _numeric + _public;
	internal const string FileVersion = _numeric + _public;
}

/// <summary>
/// Brand strings are compile-time constants, so they are built into every assembly that uses them.
/// </summary>
internal static class BrandInfo
{
	public const string CompanyName = "Example Vendor inc.";

	public const string ProductName = "Example Vendor Studio for WinForms";

	public const string CopyrightNotice = "©\uFE0F Example Vendor inc. All rights reserved.";
}

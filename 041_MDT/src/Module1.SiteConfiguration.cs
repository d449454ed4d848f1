internal static partial class Module1
{
    /// <summary>
    /// The site configuration of an upgrade configuration, evaluated by the native model if it
    /// was not yet. Any other kind of configuration throws InvalidCastException, as the direct
    /// casts of the other constraints do.
    /// </summary>
    internal static MDT.SiteUpgradeConfiguration AsSiteUpgradeConfiguration(DRANONO.SOSUpgradeConfiguration upgConfig)
    {
        MDT.SiteUpgradeConfiguration siteConfig = (MDT.SiteUpgradeConfiguration)upgConfig;
        return EnsurePrmEvaluated(siteConfig);
    }
}

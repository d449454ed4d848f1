namespace MDT.PRM
{
    /// <summary>
    /// Enforces, for the PRM enforcing evaluator, that a site configuration has been through the
    /// native model before its responses are computed.
    /// </summary>
    internal static class VUT
    {
        /// <summary>
        /// Runs the native model on the configuration unless it was evaluated already. A
        /// configuration that is not a site configuration (null here) has nothing to enforce.
        /// </summary>
        internal static void Enforce(SiteUpgradeConfiguration siteConfig)
        {
            if (ReferenceEquals(siteConfig, null)) return;
            Module1.EnsurePrmEvaluated(siteConfig);
        }
    }
}

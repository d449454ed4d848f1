using System;
using System.Collections.Generic;
using Common.Identified;


namespace MDT.PRM
{
  /// <summary>
  /// Class PythonScriptMaker.
  /// Implements the <see cref="System.IDisposable" />
  /// </summary>
  /// <remarks>Created: 5/20/2021.</remarks>
  /// <seealso cref="System.IDisposable" />
  public class PythonScriptMaker : IDisposable
  {
    /// <summary>
    /// Script file
    /// </summary>
    /// <remarks>Created: 5/20/2021.</remarks>
    private IntPtr _scriptFile;
    /// <summary>
    /// Site configuration
    /// </summary>
    /// <remarks>Created: 5/20/2021.</remarks>
    private SiteUpgradeConfiguration _siteConfig;
    /// <summary>
    /// WNTR settings
    /// </summary>
    /// <remarks>Created: 5/20/2021.</remarks>
    private WNTRSettings _wntrSets;
    /// <summary>
    /// Map from identified objects to their string identifiers.
    /// </summary>
    /// <remarks>Created: 5/20/2021.</remarks>
    Dictionary<IUniquelyIdentified, string> _stringIDMap;
    /// <summary>
    /// Map from identified objects to their variable names.
    /// </summary>
    /// <remarks>Created: 5/20/2021.</remarks>
    Dictionary<IUniquelyIdentified, string> _vNameMap;
    /// <summary>
    /// Initializes a new instance of the <see cref="PythonScriptMaker"/> class.
    /// </summary>
    /// <param name="siteConfig">The site configuration.</param>
    /// <param name="wntrSets">The WNTR sets.</param>
    /// <remarks>Created: 5/20/2021.</remarks>
    public PythonScriptMaker(SiteUpgradeConfiguration siteConfig, WNTRSettings wntrSets)
    {
      _siteConfig = siteConfig;
      _wntrSets = wntrSets;
      // IntPtr.Zero marks that no script file handle is held yet.
      _scriptFile = IntPtr.Zero;
      // Keys are compared through UniquelyIdentifiedComparer rather than the keys' own Equals. The
      // capacity of 24 only presizes the table.
      _vNameMap = new Dictionary<IUniquelyIdentified, string>(24, UniquelyIdentifiedComparer<IUniquelyIdentified>.INSTANCE);
      _stringIDMap = new Dictionary<IUniquelyIdentified, string>(24, UniquelyIdentifiedComparer<IUniquelyIdentified>.INSTANCE);
    }

    /// <summary>
    /// Releases unmanaged and - optionally - managed resources.
    /// </summary>
    /// <param name="disposing"><c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only unmanaged resources.</param>
    /// <remarks>Created: 5/20/2021.</remarks>
    protected virtual void Dispose(bool disposing)
    {
    }
    /// <summary>
    /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
    /// </summary>
    /// <remarks>Created: 5/20/2021.</remarks>
    public void Dispose()
    {
      // Passing true signals that managed resources may also be released.
      Dispose(true);
      // Suppressing finalization keeps a finalizer in a derived type from cleaning up a second
      // time.
      GC.SuppressFinalize(this);
      // KeepAlive keeps this instance reachable until disposal has finished.
      GC.KeepAlive(this);
    }
  }
}

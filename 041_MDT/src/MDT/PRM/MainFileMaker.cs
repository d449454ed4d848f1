using Distributions;
using Common;
using Common.Databinding;
using Common.Identified;
using Common.Logging;
using Common.Random;
using System;
using System.Collections.Generic;
using System.Runtime;
using System.Runtime.CompilerServices;
using std;

namespace MDT.PRM
{
  /// <summary>
  /// Makes external main.dss files for grid and consequences
  /// </summary>
  public partial class MainFileMaker : IDisposable
  {
    /// <summary>
    /// The site/upgrade configuration
    /// </summary>
    private SiteUpgradeConfiguration _siteConfig;

    /// <summary>
    /// The PRM settings
    /// </summary>
    private PRMSettings _prmSets;

    /// <summary>
    /// The WNTR simulator settings
    /// </summary>
    private WNTRSettings _wntrSets;

    /// <summary>
    /// The folder that holds the main.dss
    /// </summary>
    private unsafe std.path* _folder;

    /// <summary>
    /// The main file stream
    /// </summary>
    private unsafe std.ofstream* _mainFile;

    /// <summary>
    /// Map of objects to names
    /// </summary>
    private Dictionary<IUniquelyIdentified, string> _vNameMap;

    /// <summary>
    /// Map of objects to string ID
    /// </summary>
    private Dictionary<IUniquelyIdentified, string> _stringIDMap;

    /// <summary>
    /// Map of hazards to design basis threats
    /// </summary>
    private Dictionary<Hazard, DesignBasisThreat> _hazDBTMap;

    /// <summary>
    /// The random seed to use
    /// </summary>
    private uint _rSeed;

    #region Index holders

    /// <summary>
    /// The index of the next metering point
    /// </summary>
    private int _mgIndex;

    /// <summary>
    /// The index of the next distribution generator
    /// </summary>
    private int _dgIndex;

    /// <summary>
    /// The index of the next power generator
    /// </summary>
    private int _pgIndex;

    /// <summary>
    /// The index of the next water heater generator
    /// </summary>
    private int _wgIndex;

    /// <summary>
    /// The index of the next natural gas generator
    /// </summary>
    private int _ngIndex;

    /// <summary>
    /// The index of the next steam generator
    /// </summary>
    private int _sgIndex;

    /// <summary>
    /// The index of the next hydrogen generator
    /// </summary>
    private int _hgIndex;

    /// <summary>
    /// The index of the next battery
    /// </summary>
    private int _batIndex;

    /// <summary>
    /// The index of the next inverter
    /// </summary>
    private int _invIndex;

    /// <summary>
    /// The index of the next bus
    /// </summary>
    private int _busIndex;

    /// <summary>
    /// The index of the next distribution transformer
    /// </summary>
    private int _dtIndex;

    /// <summary>
    /// The index of the next power transformer
    /// </summary>
    private int _ptIndex;

    /// <summary>
    /// The index of the next distribution line
    /// </summary>
    private int _lIndex;

    /// <summary>
    /// The index of the next distribution switch
    /// </summary>
    private int _sIndex;

    /// <summary>
    /// The index of the next power transmission line
    /// </summary>
    private int _tIndex;

    /// <summary>
    /// The index of the next load component
    /// </summary>
    private int _loadIndex;

    /// <summary>
    /// The index of the next vulnerability artifact
    /// </summary>
    private int _vaIndex;

    /// <summary>
    /// The index of the next failure mode
    /// </summary>
    private int _fmIndex;

    /// <summary>
    /// The index of the next fragility curve
    /// </summary>
    private int _fcIndex;

    /// <summary>
    /// The index of the next battery problem set
    /// </summary>
    private int _bpIndex;

    /// <summary>
    /// The index of the next switch problem set
    /// </summary>
    private int _spIndex;

    /// <summary>
    /// The index of the next water heater problem set
    /// </summary>
    private int _wpIndex;

    /// <summary>
    /// The index of the next hydrogen node problem set
    /// </summary>
    private int _hpIndex;

    /// <summary>
    /// The index of the next load component problem set
    /// </summary>
    private int _lpIndex;

    /// <summary>
    /// The index of the next distributed generator problem set
    /// </summary>
    private int _dgpIndex;

    /// <summary>
    /// The index of the next power generator problem set
    /// </summary>
    private int _pgpIndex;

    /// <summary>
    /// The index of the next natural gas node problem set
    /// </summary>
    private int _ngpIndex;

    /// <summary>
    /// The next hazard index
    /// </summary>
    private int _hazIndex;

    #endregion

    #region Region methods

    /// <summary>
    /// Gets the random seed to use
    /// </summary>
    /// <returns>The seed for the realization</returns>
    private uint get_rand_seed()
    {
      // The seed falls back in order: the explicit seed, then a hash of the realized site, then a
      // random integer. Zero at each step means "not set".
      uint toRet = _rSeed;
      // A site hash that casts to zero falls through to the random fallback, so the same site does
      // not always give the same seed.
      if (toRet == 0u) toRet = (uint)_siteConfig.RealizedSite.MakeRealizationHash();
      // unchecked lets a negative random integer wrap into the uint range rather than throw, e.g.
      // -1 becomes 4294967295.
      if (toRet == 0u) toRet = unchecked((uint)GrowableArray.rand_int());
      return toRet;
    }

    /// <summary>
    /// Gets a null-terminated string
    /// </summary>
    /// <param name="str">The string</param>
    /// <returns>The null-terminated version</returns>
    private unsafe static std.path* nstr(std.path* str)
    {
      // Hands back the same pointer. No terminator is added or checked here.
      return str;
    }

    /// <summary>
    /// Really assign PDF
    /// </summary>
    /// <param name="col">The collection to use</param>
    /// <param name="iMult">The integer multiplier</param>
    private unsafe void assign_pdf(IListWithUndo<double> col, uint iMult)
    {
      // Writes through the instance's main file pointer, which may still be null if no file has
      // been opened.
      assign_pdf(col, iMult, _mainFile);

      // The only other use of the instance is a raw pointer, so this keeps the object, and any
      // release it triggers, from running until the call returns.
      GC.KeepAlive(this);
    }

    #endregion

    /// <summary>
    /// Initializes a new instance of the <see cref="MainFileMaker"/> class.
    /// Makes the main file
    /// </summary>
    /// <param name="siteConfig">The site configuration to use</param>
    /// <param name="prmSets">The PRM configuration to use</param>
    /// <param name="rSeed">The generation random seed to use</param>
    public unsafe MainFileMaker(SiteUpgradeConfiguration siteConfig, PRMSettings prmSets, uint rSeed)
    {
      _siteConfig = siteConfig;
      _prmSets = prmSets;
      // Both native pointers start null. The release path tests for null before freeing, so
      // disposing before anything is opened does nothing.
      _folder = null;
      _mainFile = null;
      // All three maps compare keys by unique identity, not by reference, so two objects with the
      // same identifier share one entry.
      _vNameMap = new Dictionary<IUniquelyIdentified, string>(24, UniquelyIdentifiedComparer<IUniquelyIdentified>.INSTANCE);
      _stringIDMap = new Dictionary<IUniquelyIdentified, string>(24, UniquelyIdentifiedComparer<IUniquelyIdentified>.INSTANCE);
      _hazDBTMap = new Dictionary<Hazard, DesignBasisThreat>(24, UniquelyIdentifiedComparer<Hazard>.INSTANCE);
      _rSeed = rSeed;
      // Every counter starts at 1, so the first component, hazard or problem set of each kind is
      // numbered 1, not 0.
      _mgIndex = _dgIndex = _pgIndex = _wgIndex = _ngIndex = _sgIndex = 1;
      _hgIndex = _batIndex = _invIndex = _busIndex = _dtIndex = _ptIndex = 1;
      _lIndex = _sIndex = _tIndex = _loadIndex = _vaIndex = _fmIndex = _fcIndex = 1;
      _bpIndex = _spIndex = _wpIndex = _hpIndex = _lpIndex = _dgpIndex = _pgpIndex = _ngpIndex = 1;
      _hazIndex = 1;
    }

    #region IDisposable Support

    /// <summary>
    /// Releases any resources used by the <see cref="MainFileMaker"/> class
    /// </summary>
    private unsafe void release_resources()
    {
      // Only the folder is released here. The main file pointer is not touched on this path.
      var s = _folder;
      if (s != null)
      {
        // Runs before delete, so the native object is torn down while its memory is still valid.
        Module1.DestroyPath(s);

        // The 32 here must match the allocation size of the folder object.
        Module1.delete(s, 32uL);
        _folder = null;
      }

      // Keeps the instance alive until the native release has finished, so finalization cannot
      // overlap the freeing.
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Called when the object is closing
    /// </summary>
    /// <param name="disposing">If <see langword="true"/> this is an explicit close</param>
    protected virtual void Dispose(bool disposing)
    {
      // Native resources are freed only on an explicit Dispose. A finalizer call with false frees
      // nothing.
      if (disposing) { release_resources(); }
    }

    /// <summary>
    /// Closes the <see cref="MainFileMaker"/> instance
    /// </summary>
    public void Dispose()
    {
      Dispose(true);
      // Stops any finalizer from running again after the explicit release.
      GC.SuppressFinalize(this);

      GC.KeepAlive(this);
    }

    #endregion
  }
}

#region USINGS
using System;
using System.ComponentModel;
using System.Linq;
using Common.Variant;
using Common.Serialization;
using Common.Logging;
using Common.Collections;
using DRANONO;
using DRANONO;
using MDT.Entities;
using DRANONO;
using Common.Entities;
using Common.Messaging;
using MDT.PRM.Logging;
using MDT.RP;
using DRANONO;
using DRANONO;
using Common.Exceptions;
using DRANONO;
using DRANONO;
using ADODB;
#endregion

namespace MDT.PRM
{
    /// <summary>
    /// A constraint that enforces requirements for heating fuel deferral.
    /// </summary>
    [DisplayName("Heating Fuel Deferred")]
    public class HeatRecoveryConstraint : MicrogridFuelConstraint
    {
        #region ERROR AND WARNING CODES

        /// <summary>
        /// The numeric values of these members are the log codes given to LOGENTMGR (0 and 1 by C#
        /// default). Reordering them changes the codes of existing entries.
        /// </summary>
        private enum ERRS
        {
            #region Error and Warning Codes
            DUPLICATE_CONS//!< Duplicate metric error.
            ,BAD_IMP_TYPE //!< Bad improvement type warning.
            #endregion
        };

        #endregion
        #region CONSTANTS

        private const string TYPE_NAME = "heating fuel deferred metric";   /*!< A user-friendly name for the type of constraint. */

        /// <summary>
        /// A log entry manager for this class.  This will define the log code and 
        /// message format to be associated with each log entry that is defined in
        /// and originates from this class.
        /// </summary>
        private static LogEntryManager<int> LOGENTMGR = new LogEntryManager<int>(typeof(HeatRecoveryConstraint), false);

        #endregion

        #region LOGGING METHODS

       /// \param reg
        public static void RegisterAllLogEntries(LogEntryRegistry<int, String> reg)
        {
            // The parent's entries are registered before this class's own, so one call puts both
            // sets in the registry.
            Constraint.RegisterAllLogEntries(reg);
            LOGENTMGR.RegisterAllEntries(reg);
        }

        /// <summary>
        /// Tests this constraint for duplicates.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public virtual Log CheckForDuplicates(Log errLog)
        {
            // A duplicate is reported with the DUPLICATE_CONS message defined in the static
            // constructor, which allows this metric only once.
            return Module1.ValidateHeatRecoveryDuplicates(errLog, this, (int)ERRS.DUPLICATE_CONS, LOGENTMGR);
        }

        /// <summary>
        /// Checks improvement type.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public override Log CheckImprovementType(Log errLog)
        {
            // Minimization is passed to the validator as the improvement type, together with the
            // BAD_IMP_TYPE code and this class's manager.
            return Module1.ValidateHeatRecoveryImprovement(errLog, this, (int)ERRS.BAD_IMP_TYPE, ImprovementType.MINIMIZE, LOGENTMGR);
        }

        /// <summary>
        /// Override for verifying the constraint.
        /// </summary>
       /// \param errLog The error log
       /// \return Log
        public override Log VerifyUsability(Log errLog)
        {
            // Base verification runs first, and the duplicate check adds to the log the base
            // returns.
            return CheckForDuplicates(base.VerifyUsability(errLog));
        }
        #endregion

        #region Properties

        /// <summary>
        /// Returns the fitness metric formatting for this kind of metric
        /// </summary>
        /// <remarks>
        /// This should match both the display unit format and the 
        /// priority unit format for simple import and export usage
        /// </remarks>
       /// \return System.String
        /// \date 12/1/2016
        public override string TypeName
        {
            get { return TYPE_NAME; }
        }

        /// <summary>
        /// Gets the preferred rendering in double.ToString() format for accessing the recorded value.
        /// </summary>
        ///
        /// <remarks>8/13/2018</remarks>
        ///
        /// <returns>A string designating the preferred format when rendering the measured value.</returns>
        public override string PreferredFormat
        {
            // A thousands separator and at most two decimals are shown. Example: 2500.125 renders
            // as "2,500.13".
            get { return "#,##0.##"; }
        }

        #endregion

        #region METODS

        /// <summary>
        /// Clones this constraint.
        /// </summary>
       /// \param forModel The model
       /// \param copyUID true to copy uid
       /// \return IModelEntity
        public override IModelEntity Clone(Model forModel, bool copyUID)
        {
            // Cloning into a model goes through Module1, while cloning into a microgrid uses the
            // copy constructor directly.
            IModelEntity clone = Module1.CloneHeatRecoveryConstraint(this, forModel, copyUID);

            return clone;
        }

        /// <summary>
        /// Clones this constraint.
        /// </summary>
       /// \param forMG The for mg
       /// \param copyUID true to copy uid
       /// \return IMicrogridEntity
        public override IMicrogridEntity Clone(Microgrid forMG, bool copyUID)
        {
            IMicrogridEntity clone = new HeatRecoveryConstraint(this, forMG, copyUID);

            return clone;
        }

        /// <summary>
        /// Gets the entry prototypes for the given list.
        /// </summary>
       /// \param [in,out] into The into
        public override void GetEntryPrototypes(List<LogEntryPrototype> into)
        {
            // Base prototypes come first, then this class's two entries are appended.
            base.GetEntryPrototypes(into);
            into.AddRange(LOGENTMGR.AllPrototypes);
        }

        /// <summary>
        /// Deserialize from the archive node that was created by a call to Serialize.
        /// </summary>
        ///
        /// <remarks>8/13/2018</remarks>
        ///
        /// <param name="typeTag">Information describing the type.</param>
        /// <param name="from">Object to be deserialized.</param>
        /// <param name="forAppVersion">The for application version.</param>
        /// <param name="errLog">Information describing the error.</param>
        ///
        /// <returns>
        /// A Log.
        /// </returns>
        public override Log Deserialize(object typeTag, IInputArchiveNode from, Version forAppVersion, Log errLog)
        {
            Log ret = base.Deserialize(typeTag, from, forAppVersion, errLog);
            // Units is set after base deserialization, so "GHFE/Year" always replaces any unit
            // text restored from the archive.
            Units = "GHFE/Year";
            return ret;
        }
        /// <summary>
        /// Evaluates the heating fuel the microgrid's recovered heat defers: the heat its thermal
        /// loads were served, in gallons of heating fuel, per year simulated.
        /// </summary>
       /// \param [in,out] upgConfig The upgrade configuration
       /// \param [in] installResp true to install resp
       /// \return Response
        public override Response Evaluate(SOSUpgradeConfiguration upgConfig, bool installResp)
        {
            SiteRealization realizedSite = Module1.AsSiteUpgradeConfiguration(upgConfig).RealizedSite;
            var puStatistics = realizedSite.PowerUtilityStatistics;
            double years = (puStatistics.OperatingDuration.Sum + puStatistics.NonOperatingDuration.Sum) / 8760.0;

            double heatServed = 0.0;
            foreach (var stats in realizedSite[Microgrid].AllThermalLoadInfo.Values) heatServed += stats.TotalLoadServed.Sum;

            return Module1.CreateAndInstallResponse(upgConfig, years > 0 ? heatServed / HEATING_FUEL_KWH_PER_GALLON / years : 0, this, installResp);
        }

        /// <summary>The heat in a gallon of heating fuel (kWh; that of diesel, which the PRM engine burns).</summary>
        private const double HEATING_FUEL_KWH_PER_GALLON = 40.7;
        #endregion

        #region Constructors

        /// <summary>
        /// Static constructor that defines the log entry prototypes of this class.
        /// </summary>
        static HeatRecoveryConstraint()
        {
            // Static field initializers run before this body, so LOGENTMGR already exists when
            // prototypes are set. The placeholders {0} to {2} match the three argument
            // descriptions in order.
            LOGENTMGR.set_Prototype((int)ERRS.DUPLICATE_CONS, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                "{0} of {1} duplicates {2}.",
                "The heating fuel deferred metric can only be expressed once.  Putting another metric of the exact same type could create a conflict and would result in double counting the value.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The type and name of the duplicate of this metric."
                }));

            LOGENTMGR.set_Prototype((int)ERRS.BAD_IMP_TYPE, Common.Logging.UtilFuncs.MakePrototype(LogCategories.Warning,
                "{0} of {1} has the unusual improvement type of {2}.",
                "The heating fuel deferred metric is expected to be a minimization or seek value metric.  A desire to minimize deferred heating fuel is unusual.  If this is the intent, then this warning can be safely ignored.",
                new string[] {
                    "The type and name of this metric.",
                    "The type and name of the owner of this metric.",
                    "The specified, unusual improvement type for this metric."
                }));
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        ///
        /// <remarks>8/13/2018</remarks>
        ///
        /// <param name="copy">The copy.</param>
        /// <param name="forMG">The for mg.</param>
        /// <param name="copyUID">true to copy uid.</param>
       public HeatRecoveryConstraint(HeatRecoveryConstraint copy, Microgrid forMG, bool copyUID) : base(copy, forMG, copyUID) { }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        ///
        /// <remarks>8/13/2018</remarks>
        ///
        /// <param name="copy">The copy.</param>
        /// <param name="copyUID">true to copy uid.</param>
        public HeatRecoveryConstraint(HeatRecoveryConstraint copy, bool copyUID) : base(copy, copyUID) { }

        /// <summary>
        /// Constructor.
        /// </summary>
        ///
        /// <remarks>8/13/2018</remarks>
        ///
        /// <param name="forProto">The for proto.</param>
        /// <param name="forMG">The for mg.</param>
        public HeatRecoveryConstraint(Prototype forProto, Microgrid forMG) : base(forProto, forMG)
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            // Each evaluation yields one value; cumulative and per-period responses are switched
            // off. Min mode means a lower value counts as better.
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            // Both non-copy constructors set the same fixed Notes text, so keep them in step when
            // editing it.
            Notes = "AMP specific calculation of heating fuel deferred through the application of excess renewable energy and heat extraction from fossil generators.";
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        ///
        /// <remarks>8/13/2018</remarks>
        ///
        /// <param name="forMG">The for mg.</param>
        /// <param name="name">The name.</param>
        public HeatRecoveryConstraint(Microgrid forMG, String name) : base(forMG, name, "GHFE/Year")
        {
            // Set defaults
            EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal;
            // These defaults match the prototype constructor; here the "GHFE/Year" unit is also
            // passed to the base constructor.
            UseCumulativeResponses = false;
            UsePeriodResponses = false;
            UseSingleValueResponse = true;
            Notes = "AMP specific calculation of heating fuel deferred through the application of excess renewable energy and heat extraction from fossil generators.";
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        ///
        /// <remarks>8/13/2018</remarks>
        ///
        /// <param name="forMG">The for mg.</param>
        public HeatRecoveryConstraint(Microgrid forMG) : this(forMG, "Heating Fuel Deferred") { }

        #endregion
    }
}

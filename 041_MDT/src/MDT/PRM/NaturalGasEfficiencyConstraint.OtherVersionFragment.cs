/*
 * Routes Clone(model) through Module1's helper; the override is sealed, with copyUID defaulting to
 * false.
 */
using DRANONO;

namespace MDT.PRM
{
    public partial class NaturalGasEfficiencyConstraint : MicrogridConstraint, PRMInterface
    {
		public override sealed IModelEntity Clone(Model forModel, bool copyUID = false)
		{
			return Module1.CloneNaturalGasEfficiencyConstraint(this, forModel, copyUID);
		}
    }
}

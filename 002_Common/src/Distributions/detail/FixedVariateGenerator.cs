/*
 * An IRandomNumberGenerator that returns the same constant on every draw and reports that constant
 * as both Min and Max.
 */
namespace Common.Distributions.detail
{
    public class FixedVariateGenerator : Common.Random.IRandomNumberGenerator
    {

        private double _fixedValue;

        public virtual double Next()
        {
            return _fixedValue;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public virtual double op_FunctionCall()
        {
            return _fixedValue;
        }



        public virtual double Min
        {
            get
            {
                return _fixedValue;
            }
        }



        public virtual double Max
        {
            get
            {
                return _fixedValue;
            }
        }


        /// <summary>
        /// For example, new FixedVariateGenerator(3.0) yields 3.0 from both Next and
        /// op_FunctionCall, and reports 3.0 for both Min and Max.
        /// </summary>
        public FixedVariateGenerator(double fixedValue)
        {
            _fixedValue = fixedValue;
        }

    }
}

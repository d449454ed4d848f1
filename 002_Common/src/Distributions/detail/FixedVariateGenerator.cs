namespace Common.Distributions.detail
{
    /// <summary>
    /// Generator that returns the one value given at construction from every call, so Min, Max and
    /// each sample are equal. Useful where a distribution has no spread and a sampler must still be
    /// supplied.
    /// </summary>
    public class FixedVariateGenerator : Common.Random.IRandomNumberGenerator
    {

        private double _fixedValue;

        public virtual double Next()
        {
            double a = _fixedValue;
            return a;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public virtual double op_FunctionCall()
        {
            double a = _fixedValue;
            return a;
        }



        public virtual double Min
        {
            get
            {
                double a = _fixedValue;
                return a;
            }
        }



        public virtual double Max
        {
            get
            {
                double a = _fixedValue;
                return a;
            }
        }


        public FixedVariateGenerator(double fixedValue)
        {
            _fixedValue = fixedValue;
        }

    }
}

using System;
using System.Runtime.Serialization;
using Common.Curves;
using Common.Util;
using static Common.Util.UtilFuncs;
using static Module1;

namespace Common.Distributions {
    /// <summary>
    /// The density curve of a distribution: its value at x is the distribution's PDF at x.
    /// </summary>
    [TypeName("PDF curve")]
    public class PDFCurve : DistributionCurve {
        public override string TypeName {
            get {
                return GetTypeName<PDFCurve>(this, "Name");
            }
        }

        public override double Sample(double atVal) {
            try {
                if (IsNullReference(Distribution))
                    return 0;
                // A curve is sampled across its whole display range, so arguments the
                // distribution rejects give their value without logging or throwing.
                var oldError = Distribution.CurrentErrorBehavior;
                Distribution.CurrentErrorBehavior = IDistribution.ErrorBehavior.Ignore;
                double _ret_ = Distribution.PDF(atVal);
                Distribution.CurrentErrorBehavior = oldError;
                return _ret_;
            } finally {
                GC.KeepAlive(this);
            }
        }

        public override ICurve Clone() {
            return new PDFCurve(this);
        }

        public PDFCurve(SerializationInfo info, ValueType context) : base(info, context) { }

        public PDFCurve(PDFCurve copy) : base(copy) { }

        public PDFCurve(IDistribution dist) : base(dist) { }

        public PDFCurve() : base() { }
    }
}

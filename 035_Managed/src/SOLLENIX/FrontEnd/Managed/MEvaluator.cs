using System;
using System.Collections.Generic;
using SOLLENIX.Engine;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// Hands the designs the engine needs evaluated to a managed <see cref="MEvaluationFunctor"/>:
    /// all at once if the functor is a batch evaluator, else one at a time. Designs the functor
    /// puts in the injections list join the population when the functor may inject designs.
    /// </summary>
    public class MEvaluator : IDesignEvaluator
    {
        private readonly MEvaluationFunctor _functor;

        public MEvaluator(MEvaluationFunctor functor)
        {
            _functor = functor ?? throw new ArgumentNullException(nameof(functor));
        }

        bool IDesignEvaluator.IsBatchEvaluator() { return _functor.IsBatchEvaluator(); }

        bool IDesignEvaluator.MayInjectDesigns() { return _functor.MayInjectDesigns(); }

        bool IDesignEvaluator.Evaluate(Design des, List<Design> injections)
        {
            List<MDesign> inj = new List<MDesign>();
            bool ok = _functor.Evaluate(new MDesign(des), inj);
            Collect(inj, injections);
            return ok;
        }

        bool IDesignEvaluator.Evaluate(IList<Design> designs, List<Design> injections)
        {
            DesignVector batch = new DesignVector(designs.Count);
            foreach (Design d in designs) batch.Add(new MDesign(d));
            List<MDesign> inj = new List<MDesign>();
            bool ok = _functor.Evaluate(batch, inj);
            Collect(inj, injections);
            return ok;
        }

        private static void Collect(List<MDesign> from, List<Design> into)
        {
            foreach (MDesign m in from) if (m != null) into.Add(m.Native);
        }
    }
}

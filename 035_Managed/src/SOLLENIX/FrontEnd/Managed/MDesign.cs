using System;
using SOLLENIX.Engine;

namespace SOLLENIX.FrontEnd.Managed
{
    /// <summary>
    /// A design handed to a managed evaluator. Variables are read as values (GetVariable) or as
    /// their representations (GetVariableRep: the value of a continuous variable, the index into
    /// the value list of a discrete one); the evaluator sets every objective and constraint, or
    /// marks the design ill-conditioned. The tag carries any object the evaluator wants to keep
    /// with the design.
    /// </summary>
    public class MDesign
    {
        internal MDesign(Design native)
        {
            Native = native;
        }

        internal Design Native { get; }

        /// <summary>A new, unevaluated design with the variables of the given one, e.g. to be
        /// changed and injected.</summary>
        public static MDesign Create(MDesign from)
        {
            if (from == null) throw new ArgumentNullException(nameof(from));
            return new MDesign(from.Native.Copy());
        }

        public ulong GetID() { return Native.ID; }
        public ulong GetNDV() { return (ulong)Native.Variables.Length; }
        public ulong GetNOF() { return (ulong)Native.Objectives.Length; }
        public ulong GetNCN() { return (ulong)Native.Constraints.Length; }

        public double GetVariable(ulong num)
        {
            int i = Index(num, Native.Variables.Length);
            return Native.Problem.Variables[i].ValueOfRep(Native.Variables[i]);
        }

        public double GetVariableRep(ulong num)
        {
            return Native.Variables[Index(num, Native.Variables.Length)];
        }

        /// <summary>Sets a variable to the allowed value nearest the given one.</summary>
        public void SetVariable(ulong num, double value)
        {
            int i = Index(num, Native.Variables.Length);
            Native.Variables[i] = Native.Problem.Variables[i].RepOfValue(value);
        }

        public double GetObjective(ulong num) { return Native.Objectives[Index(num, Native.Objectives.Length)]; }
        public void SetObjective(ulong num, double value) { Native.Objectives[Index(num, Native.Objectives.Length)] = value; }
        public double GetConstraint(ulong num) { return Native.Constraints[Index(num, Native.Constraints.Length)]; }
        public void SetConstraint(ulong num, double value) { Native.Constraints[Index(num, Native.Constraints.Length)] = value; }

        public object GetTag() { return Native.Tag; }
        public void SetTag(object tag) { Native.Tag = tag; }

        public bool IsEvaluated() { return Native.Evaluated; }
        public bool IsIllconditioned() { return Native.Illconditioned; }
        public void SetIllconditioned(bool lval) { Native.Illconditioned = lval; }
        public bool IsFeasible() { return Native.IsFeasible; }

        internal static int Index(ulong num, int count)
        {
            if (num >= (ulong)count) throw new ArgumentOutOfRangeException(nameof(num), num, "There are only " + count + ".");
            return (int)num;
        }
    }
}

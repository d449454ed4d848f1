// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): the column
// condition filter the program sets on a grid column (Conditions(0).Operator / .Parameter).
using System;
using System.Globalization;

namespace C1.Win.C1FlexGrid
{
    public enum ConditionOperator
    {
        None, Equals, NotEquals, GreaterThan, GreaterThanOrEqualTo, LessThan, LessThanOrEqualTo,
        Contains, DoesNotContain, BeginsWith, EndsWith
    }

    public class Condition
    {
        public ConditionOperator Operator { get; set; }
        public object Parameter { get; set; }
        public bool IsActive => Operator != ConditionOperator.None;

        /// <summary>True when the value meets the condition; an inactive condition passes all.</summary>
        public bool Apply(object value)
        {
            if (!IsActive) return true;
            string text = Convert.ToString(value, CultureInfo.CurrentCulture) ?? "";
            string par = Convert.ToString(Parameter, CultureInfo.CurrentCulture) ?? "";
            switch (Operator)
            {
                case ConditionOperator.Contains: return text.IndexOf(par, StringComparison.CurrentCultureIgnoreCase) >= 0;
                case ConditionOperator.DoesNotContain: return text.IndexOf(par, StringComparison.CurrentCultureIgnoreCase) < 0;
                case ConditionOperator.BeginsWith: return text.StartsWith(par, StringComparison.CurrentCultureIgnoreCase);
                case ConditionOperator.EndsWith: return text.EndsWith(par, StringComparison.CurrentCultureIgnoreCase);
            }
            int cmp = Compare(value, Parameter);
            switch (Operator)
            {
                case ConditionOperator.Equals: return cmp == 0;
                case ConditionOperator.NotEquals: return cmp != 0;
                case ConditionOperator.GreaterThan: return cmp > 0;
                case ConditionOperator.GreaterThanOrEqualTo: return cmp >= 0;
                case ConditionOperator.LessThan: return cmp < 0;
                case ConditionOperator.LessThanOrEqualTo: return cmp <= 0;
            }
            return true;
        }

        private static int Compare(object a, object b)
        {
            if (a is IConvertible && b is IConvertible)
            {
                try
                {
                    double x = Convert.ToDouble(a, CultureInfo.CurrentCulture), y = Convert.ToDouble(b, CultureInfo.CurrentCulture);
                    return x.CompareTo(y);
                }
                catch (Exception) { }
            }
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase);
        }
    }

    /// <summary>Passes the values that meet its two conditions (both, or either when AndConditions is False).</summary>
    public class ConditionFilter
    {
        public ConditionFilter() { Conditions = new[] { new Condition(), new Condition() }; }
        public Condition[] Conditions { get; }
        public bool AndConditions { get; set; } = true;
        public bool IsActive => Conditions[0].IsActive || Conditions[1].IsActive;
        public void Reset() { foreach (var c in Conditions) { c.Operator = ConditionOperator.None; c.Parameter = null; } }

        public bool Apply(object value)
        {
            if (!Conditions[1].IsActive) return Conditions[0].Apply(value);
            if (!Conditions[0].IsActive) return Conditions[1].Apply(value);
            return AndConditions ? Conditions[0].Apply(value) && Conditions[1].Apply(value)
                                 : Conditions[0].Apply(value) || Conditions[1].Apply(value);
        }
    }
}

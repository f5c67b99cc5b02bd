// Stand-in for the vendor's validation library (DevExpress.Persistent.Validation): the rule
// attributes the business classes carry and the rule set that checks them on objects (the
// framework checks the Save context when objects are saved, and code calls
// Validator.RuleSet.ValidateAll). Written from the project's callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using DevExpress.Data.Filtering;

namespace DevExpress.Persistent.Validation
{
    /// <summary>
    /// Rule attributes declared on a class and its public properties are collected once per type by
    /// reflection. Each rule is checked on an object for the context names it shares with the
    /// request, such as "Save", "Delete" or "*". A rule is first skipped when its TargetCriteria
    /// fails or the value is empty. Otherwise it gives a Valid or Invalid result, and an invalid
    /// result carries the message with its placeholders filled in. ValidateAll throws a
    /// ValidationException that lists every broken rule.
    /// </summary>
    [Flags]
    public enum DefaultContexts { Save = 1, Delete = 2 }

    public enum ValueComparisonType { Equals, NotEquals, GreaterThan, GreaterThanOrEqual, LessThan, LessThanOrEqual }

    /// <summary>Whether a unique-value check also sees the objects changed in the current transaction.</summary>
    public enum CriteriaEvaluationBehavior { InTransaction, BeforeTransaction }

    public enum ValidationState { Valid, Invalid, Skipped }

    /// <summary>Whether a range rule's bounds are values or expressions evaluated on the object.</summary>
    public enum ParametersMode { Value, Expression }

    /// <summary>The outcome of one rule on one object.</summary>
    public class ValidationResult
    {
        public ValidationResult(ValidationRuleBaseAttribute rule, object target, string propertyName, ValidationState state, string errorMessage)
        { Rule = rule; Target = target; PropertyName = propertyName; State = state; ErrorMessage = errorMessage; }
        public ValidationRuleBaseAttribute Rule { get; }
        public object Target { get; }
        public string PropertyName { get; }
        public ValidationState State { get; }
        public string ErrorMessage { get; }
    }

    /// <summary>The outcomes of all rules of a context on a set of objects.</summary>
    public class RuleSetValidationResult
    {
        public List<ValidationResult> Results { get; } = new List<ValidationResult>();
        public ValidationState State { get { return Results.Any(r => r.State == ValidationState.Invalid) ? ValidationState.Invalid : ValidationState.Valid; } }
        public IEnumerable<ValidationResult> BrokenRules { get { return Results.Where(r => r.State == ValidationState.Invalid); } }
        public string GetFormattedErrorMessage() { return string.Join(Environment.NewLine, BrokenRules.Select(r => r.ErrorMessage)); }
    }

    public class ValidationException : Exception
    {
        public ValidationException(RuleSetValidationResult result) : base("Data Validation Error:" + Environment.NewLine + result.GetFormattedErrorMessage()) { Result = result; }
        public RuleSetValidationResult Result { get; }
    }

    /// <summary>A rule: its id, contexts ("Save", "Delete", own names; ";"-separated; "*" = all) and common options.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = true, Inherited = true)]
    public abstract class ValidationRuleBaseAttribute : Attribute
    {
        protected ValidationRuleBaseAttribute(string id, string contexts) { Id = id; Contexts = contexts ?? ""; }
        protected ValidationRuleBaseAttribute(string id, DefaultContexts contexts) : this(id, ContextsToString(contexts)) { }

        public string Id { get; set; }
        public string Contexts { get; }
        /// <summary>The rule applies only to objects satisfying this criteria.</summary>
        public string TargetCriteria { get; set; }
        public bool SkipNullOrEmptyValues { get; set; } = true;
        public string CustomMessageTemplate { get; set; }
        public string MessageTemplate { get; set; }

        internal static string ContextsToString(DefaultContexts c)
        {
            var list = new List<string>();
            if ((c & DefaultContexts.Save) != 0) list.Add("Save");
            if ((c & DefaultContexts.Delete) != 0) list.Add("Delete");
            return string.Join(";", list);
        }
        internal static IEnumerable<string> Split(string contexts)
        {
            return (contexts ?? "").Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim()).Where(s => s.Length > 0);
        }
        internal bool AppliesTo(IEnumerable<string> contexts)
        {
            var mine = Split(Contexts).ToList();
            return mine.Contains("*") || contexts.Any(c => c == "*" || mine.Contains(c, StringComparer.OrdinalIgnoreCase));
        }

        /// <summary>Checks the rule on the object; propertyName is null for a rule on the class.</summary>
        public ValidationResult Validate(object target, string propertyName)
        {
            if (!string.IsNullOrWhiteSpace(TargetCriteria) && !CriteriaOperator.Parse(TargetCriteria).Fit(target))
                return new ValidationResult(this, target, propertyName, ValidationState.Skipped, null);
            object value = propertyName == null ? null : GetValue(target, propertyName);
            if (SkipNullOrEmptyValues && SkipsEmpty(target, propertyName, value))
                return new ValidationResult(this, target, propertyName, ValidationState.Skipped, null);
            bool ok = IsValid(target, propertyName, value);
            string msg = null;
            if (!ok)
            {
                string template = CustomMessageTemplate ?? MessageTemplate ?? DefaultMessage;
                msg = template.Replace("{TargetPropertyName}", propertyName ?? "").Replace("{TargetObject}", Convert.ToString(target))
                              .Replace("{RuleId}", Id ?? "");
            }
            return new ValidationResult(this, target, propertyName, ok ? ValidationState.Valid : ValidationState.Invalid, msg);
        }

        protected virtual bool UsesSkip { get { return true; } }
        /// <summary>Whether the rule is not checked for an empty value (SkipNullOrEmptyValues).</summary>
        protected virtual bool SkipsEmpty(object target, string propertyName, object value) { return propertyName != null && UsesSkip && IsEmptyValue(value); }
        protected abstract bool IsValid(object target, string propertyName, object value);
        protected abstract string DefaultMessage { get; }

        internal static object GetValue(object target, string propertyName)
        {
            PropertyInfo p = target.GetType().GetProperty(propertyName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);
            if (p != null && p.GetIndexParameters().Length == 0) return p.GetValue(target, null);
            FieldInfo f = target.GetType().GetField(propertyName, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);
            return f?.GetValue(target);
        }

        /// <summary>Null, an empty or blank string, DateTime.MinValue, an empty Guid or an empty collection.</summary>
        public static bool IsEmptyValue(object value)
        {
            if (value == null || value is DBNull) return true;
            if (value is string s) return string.IsNullOrWhiteSpace(s);
            if (value is DateTime d) return d == DateTime.MinValue;
            if (value is Guid g) return g == Guid.Empty;
            if (value is ICollection c) return c.Count == 0;
            return false;
        }

        /// <summary>Compares two values, converting the right one to the left one's type.</summary>
        internal static int Compare(object left, object right)
        {
            if (left == null && right == null) return 0;
            if (left == null) return -1;
            if (right == null) return 1;
            Type t = Nullable.GetUnderlyingType(left.GetType()) ?? left.GetType();
            if (t.IsEnum)
            {
                long l = Convert.ToInt64(left);
                long r = right is string rs ? Convert.ToInt64(Enum.Parse(t, rs)) : Convert.ToInt64(right);
                return l.CompareTo(r);
            }
            if (IsNumeric(left) && (IsNumeric(right) || right is string))
                return Convert.ToDouble(left).CompareTo(Convert.ToDouble(right, System.Globalization.CultureInfo.InvariantCulture));
            if (left is DateTime ld) return ld.CompareTo(right is DateTime rd ? rd : Convert.ToDateTime(right, System.Globalization.CultureInfo.InvariantCulture));
            if (left is bool lb) return lb.CompareTo(Convert.ToBoolean(right));
            if (left is string ls) return string.Compare(ls, Convert.ToString(right), StringComparison.Ordinal);
            if (left is IComparable cmp && t.IsInstanceOfType(right)) return cmp.CompareTo(right);
            return Equals(left, right) ? 0 : 1;
        }
        internal static bool IsNumeric(object o)
        {
            return o is byte || o is sbyte || o is short || o is ushort || o is int || o is uint || o is long || o is ulong || o is float || o is double || o is decimal;
        }
    }

    /// <summary>The member must not be empty.</summary>
    public class RuleRequiredFieldAttribute : ValidationRuleBaseAttribute
    {
        public RuleRequiredFieldAttribute() : base(null, DefaultContexts.Save) { }
        public RuleRequiredFieldAttribute(string id, DefaultContexts contexts) : base(id, contexts) { }
        public RuleRequiredFieldAttribute(string id, string contexts) : base(id, contexts) { }
        public RuleRequiredFieldAttribute(string id, DefaultContexts contexts, string messageTemplate) : base(id, contexts) { MessageTemplate = messageTemplate; }
        public RuleRequiredFieldAttribute(string id, string contexts, string messageTemplate) : base(id, contexts) { MessageTemplate = messageTemplate; }
        protected override bool UsesSkip { get { return false; } }
        protected override bool IsValid(object target, string propertyName, object value) { return !IsEmptyValue(value); }
        protected override string DefaultMessage { get { return "\"{TargetPropertyName}\" must not be empty."; } }
    }

    /// <summary>The member's value lies between a minimum and a maximum (inclusive).</summary>
    public class RuleRangeAttribute : ValidationRuleBaseAttribute
    {
        public RuleRangeAttribute(string id, DefaultContexts contexts, object minimumValue, object maximumValue) : base(id, contexts) { MinimumValue = minimumValue; MaximumValue = maximumValue; }
        public RuleRangeAttribute(string id, string contexts, object minimumValue, object maximumValue) : base(id, contexts) { MinimumValue = minimumValue; MaximumValue = maximumValue; }
        public RuleRangeAttribute(string id, DefaultContexts contexts, string minimumValue, string maximumValue, ParametersMode mode) : this(id, contexts, minimumValue, maximumValue) { Mode = mode; }
        public object MinimumValue { get; }
        public object MaximumValue { get; }
        public ParametersMode Mode { get; }
        protected override bool IsValid(object target, string propertyName, object value)
        {
            return Compare(value, Bound(target, MinimumValue)) >= 0 && Compare(value, Bound(target, MaximumValue)) <= 0;
        }
        object Bound(object target, object bound)
        {
            return Mode == ParametersMode.Expression ? CriteriaOperator.Parse((string)bound).Evaluate(target) : bound;
        }
        protected override string DefaultMessage { get { return "\"{TargetPropertyName}\" must be between " + MinimumValue + " and " + MaximumValue + "."; } }
    }

    /// <summary>The object satisfies a criteria.</summary>
    public class RuleCriteriaAttribute : ValidationRuleBaseAttribute
    {
        public RuleCriteriaAttribute(string id, DefaultContexts contexts, string criteria) : base(id, contexts) { Criteria = criteria; }
        public RuleCriteriaAttribute(string id, string contexts, string criteria) : base(id, contexts) { Criteria = criteria; }
        public RuleCriteriaAttribute(string id, DefaultContexts contexts, string criteria, string messageTemplate) : base(id, contexts) { Criteria = criteria; MessageTemplate = messageTemplate; }
        public RuleCriteriaAttribute(string id, string contexts, string criteria, string messageTemplate) : base(id, contexts) { Criteria = criteria; MessageTemplate = messageTemplate; }
        public string Criteria { get; }
        protected override bool UsesSkip { get { return false; } }
        protected override bool IsValid(object target, string propertyName, object value)
        {
            return string.IsNullOrWhiteSpace(Criteria) || CriteriaOperator.Parse(Criteria).Fit(target);
        }
        protected override string DefaultMessage { get { return "The object does not satisfy the criteria: " + Criteria; } }
        /// <summary>Skipped when a member the criteria reads (ClientAddress.House) is empty on the object.</summary>
        protected override bool SkipsEmpty(object target, string propertyName, object value)
        {
            return !string.IsNullOrWhiteSpace(Criteria) && UsedMembers(CriteriaOperator.Parse(Criteria)).Any(m => IsEmptyValue(m.Evaluate(target)));
        }
        /// <summary>The members of the object an expression reads; an aggregate's condition reads its collection's elements.</summary>
        private static IEnumerable<OperandProperty> UsedMembers(CriteriaOperator op)
        {
            IEnumerable<CriteriaOperator> parts;
            switch (op)
            {
                case OperandProperty p: return new[] { p };
                case BinaryOperator b: parts = new[] { b.LeftOperand, b.RightOperand }; break;
                case GroupOperator g: parts = g.Operands; break;
                case UnaryOperator u: parts = new[] { u.Operand }; break;
                case InOperator i: parts = new[] { i.LeftOperand }.Concat(i.Operands); break;
                case BetweenOperator w: parts = new[] { w.TestExpression, w.BeginExpression, w.EndExpression }; break;
                case FunctionOperator f: parts = f.Operands; break;
                default: return Enumerable.Empty<OperandProperty>();
            }
            return parts.Where(x => !ReferenceEquals(x, null)).SelectMany(UsedMembers);
        }
    }

    /// <summary>The member's value compares with a given value as required.</summary>
    public class RuleValueComparisonAttribute : ValidationRuleBaseAttribute
    {
        public RuleValueComparisonAttribute(string id, DefaultContexts contexts, ValueComparisonType valueComparison, object rightOperand) : base(id, contexts) { ValueComparison = valueComparison; RightOperand = rightOperand; }
        public RuleValueComparisonAttribute(string id, string contexts, ValueComparisonType valueComparison, object rightOperand) : base(id, contexts) { ValueComparison = valueComparison; RightOperand = rightOperand; }
        public ValueComparisonType ValueComparison { get; }
        public object RightOperand { get; }
        protected override bool IsValid(object target, string propertyName, object value)
        {
            int c = Compare(value, RightOperand);
            switch (ValueComparison)
            {
                case ValueComparisonType.Equals: return c == 0;
                case ValueComparisonType.NotEquals: return c != 0;
                case ValueComparisonType.GreaterThan: return c > 0;
                case ValueComparisonType.GreaterThanOrEqual: return c >= 0;
                case ValueComparisonType.LessThan: return c < 0;
                default: return c <= 0;
            }
        }
        protected override string DefaultMessage { get { return "\"{TargetPropertyName}\" must be " + ValueComparison + " " + RightOperand + "."; } }
    }

    /// <summary>No other stored object of the class has the same value of the member.</summary>
    public class RuleUniqueValueAttribute : ValidationRuleBaseAttribute
    {
        public RuleUniqueValueAttribute(string id, DefaultContexts contexts) : base(id, contexts) { }
        public RuleUniqueValueAttribute(string id, string contexts) : base(id, contexts) { }
        public CriteriaEvaluationBehavior CriteriaEvaluationBehavior { get; set; } = CriteriaEvaluationBehavior.InTransaction;
        protected override bool IsValid(object target, string propertyName, object value)
        {
            var session = (target as DevExpress.Xpo.PersistentBase)?.Session;
            if (session == null) return true;
            Type type = target.GetType();
            var others = session.GetObjects(type, CriteriaOperator.Parse("[" + propertyName + "] = ?", value)).Cast<object>().ToList();
            if (CriteriaEvaluationBehavior == CriteriaEvaluationBehavior.InTransaction)
            {
                // objects of this transaction: their current values count, deleted ones do not
                others = others.Where(o => !session.IsObjectMarkedDeleted(o) && Equals(GetValue(o, propertyName), value)).ToList();
                others.AddRange(session.GetObjectsToSave().Cast<object>().Where(o => type.IsInstanceOfType(o) && !others.Contains(o) && Equals(GetValue(o, propertyName), value)));
            }
            return !others.Any(o => !ReferenceEquals(o, target));
        }
        protected override string DefaultMessage { get { return "\"{TargetPropertyName}\" must be unique."; } }
    }

    /// <summary>A bool member (computed by the class) must be true.</summary>
    public class RuleFromBoolPropertyAttribute : ValidationRuleBaseAttribute
    {
        public RuleFromBoolPropertyAttribute(string id, DefaultContexts contexts) : base(id, contexts) { }
        public RuleFromBoolPropertyAttribute(string id, string contexts) : base(id, contexts) { }
        /// <summary>Members the message refers to (";"-separated).</summary>
        public string UsedProperties { get; set; }
        protected override bool UsesSkip { get { return false; } }
        protected override bool IsValid(object target, string propertyName, object value) { return value is bool b && b; }
        protected override string DefaultMessage { get { return "\"{TargetPropertyName}\" is not valid."; } }
    }

    /// <summary>The rules of the business classes, checked per context.</summary>
    public class RuleSet
    {
        private static readonly Dictionary<Type, List<Tuple<ValidationRuleBaseAttribute, string>>> rulesByType = new Dictionary<Type, List<Tuple<ValidationRuleBaseAttribute, string>>>();

        /// <summary>The rules of a class: (rule, property name or null for a class rule).</summary>
        public static IList<Tuple<ValidationRuleBaseAttribute, string>> GetRules(Type type)
        {
            lock (rulesByType)
            {
                if (rulesByType.TryGetValue(type, out var list)) return list;
                list = new List<Tuple<ValidationRuleBaseAttribute, string>>();
                foreach (ValidationRuleBaseAttribute a in type.GetCustomAttributes(typeof(ValidationRuleBaseAttribute), true))
                    list.Add(Tuple.Create(a, (string)null));
                foreach (var p in type.GetProperties(BindingFlags.Public | BindingFlags.Instance).GroupBy(x => x.Name).Select(g => g.First()))
                    foreach (ValidationRuleBaseAttribute a in p.GetCustomAttributes(typeof(ValidationRuleBaseAttribute), true))
                        list.Add(Tuple.Create(a, p.Name));
                foreach (var t in list.Where(x => string.IsNullOrEmpty(x.Item1.Id)))
                    t.Item1.Id = type.Name + "." + (t.Item2 ?? "") + "." + t.Item1.GetType().Name.Replace("Attribute", "");
                rulesByType[type] = list;
                return list;
            }
        }

        public RuleSetValidationResult ValidateTarget(object target, string contexts)
        {
            var result = new RuleSetValidationResult();
            if (target == null) return result;
            var ctx = ValidationRuleBaseAttribute.Split(contexts).ToList();
            foreach (var r in GetRules(target.GetType()).Where(x => x.Item1.AppliesTo(ctx)))
                result.Results.Add(r.Item1.Validate(target, r.Item2));
            return result;
        }
        public RuleSetValidationResult ValidateTarget(object target, DefaultContexts contexts) { return ValidateTarget(target, ValidationRuleBaseAttribute.ContextsToString(contexts)); }

        public RuleSetValidationResult ValidateAllTargets(IEnumerable targets, string contexts)
        {
            var result = new RuleSetValidationResult();
            foreach (object t in targets) result.Results.AddRange(ValidateTarget(t, contexts).Results);
            return result;
        }

        /// <summary>Checks every object; throws ValidationException listing the broken rules, else returns true.</summary>
        public bool ValidateAll(ExpressApp.IObjectSpace objectSpace, IEnumerable targets, string contexts)
        {
            var result = ValidateAllTargets(targets ?? new object[0], contexts);
            if (result.State == ValidationState.Invalid) throw new ValidationException(result);
            return true;
        }
        public bool ValidateAll(ExpressApp.IObjectSpace objectSpace, IEnumerable targets, DefaultContexts contexts)
        {
            return ValidateAll(objectSpace, targets, ValidationRuleBaseAttribute.ContextsToString(contexts));
        }
    }

    public static class Validator
    {
        public static RuleSet RuleSet { get; } = new RuleSet();
    }
}

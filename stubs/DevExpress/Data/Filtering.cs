// Stand-in for the vendor criteria language (DevExpress.Data.Filtering): CriteriaOperator.Parse and
// the operator classes the project constructs. Written from the project's callers only.
// Criteria are evaluated in memory against loaded objects (CriteriaOperator.Fit / Evaluate).
// Comparisons are loose the way the project's criteria strings need them: an enum compares equal to
// its name ('eInProgress') or its number, a bool to 'True'/1, a persistent object to its key, and
// string equality ignores case (as MariaDB's default collation does).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;

namespace DevExpress.Data.Filtering
{
    /// <summary>
    /// DevExpress's BinaryOperatorType also has the bitwise operators BitwiseAnd, BitwiseOr and
    /// BitwiseXor. This stub leaves them out, so neither the parser nor Evaluate knows them.
    /// </summary>
    public enum BinaryOperatorType { Equal, NotEqual, Greater, Less, LessOrEqual, GreaterOrEqual, Like, Plus, Minus, Multiply, Divide, Modulo }
    public enum GroupOperatorType { And, Or }
    public enum UnaryOperatorType { Not, IsNull, Minus, Plus }
    public enum Aggregate { Exists, Count, Max, Min, Avg, Sum, Single }
    /// <summary>
    /// Only the functions listed here exist in this stub; any other one gives "unknown function"
    /// when parsed. DevExpress's FunctionOperatorType has many more, such as further date
    /// differences and the Replace, PadLeft, Sqrt or Log functions.
    /// </summary>
    public enum FunctionOperatorType
    {
        None, Iif, IsNull, IsNullOrEmpty, Now, Today, UtcNow, GetDate, GetYear, GetMonth, GetDay, GetHour, GetMinute, GetSecond,
        GetDayOfWeek, GetDayOfYear, AddDays, AddMonths, AddYears, AddHours, AddMinutes, Round, Abs, Len, Upper, Lower, Trim,
        Concat, Substring, Contains, StartsWith, EndsWith, ToStr, ToInt, ToLong, ToDouble, ToDecimal, Floor, Ceiling,
        LocalDateTimeToday, DateDiffDay, Max, Min,
        /// <summary>
        /// In DevExpress, CurrentUserId is not a member of FunctionOperatorType. It is a custom
        /// function that the security system registers, so a criterion built with this enum member
        /// only works against this stub.
        /// </summary>
        CurrentUserId // the security system's function: the logged-on user's key
    }

    /// <summary>A filter or expression over objects, parsed from the criteria language or built from operators.</summary>
    public abstract class CriteriaOperator
    {
        public static CriteriaOperator Parse(string criteria, params object[] parameters)
        {
            if (string.IsNullOrWhiteSpace(criteria)) return null;
            return new CriteriaParser(criteria, parameters).ParseAll();
        }
        public static CriteriaOperator And(params CriteriaOperator[] operands) { return GroupOperator.Combine(GroupOperatorType.And, operands); }
        public static CriteriaOperator Or(params CriteriaOperator[] operands) { return GroupOperator.Combine(GroupOperatorType.Or, operands); }
        public static CriteriaOperator And(IEnumerable<CriteriaOperator> operands) { return GroupOperator.Combine(GroupOperatorType.And, operands.ToArray()); }
        public static CriteriaOperator Or(IEnumerable<CriteriaOperator> operands) { return GroupOperator.Combine(GroupOperatorType.Or, operands.ToArray()); }
        public static string ToString(CriteriaOperator criteria) { return ReferenceEquals(criteria, null) ? null : criteria.ToString(); }

        /// <summary>The value of this expression for the object (a criterion gives a bool).</summary>
        public abstract object Evaluate(object target);
        /// <summary>True when the object satisfies this criterion.</summary>
        public bool Fit(object target) { return CriteriaEvaluator.ToBool(Evaluate(target)); }
    }

    public class OperandProperty : CriteriaOperator
    {
        public OperandProperty() { }
        public OperandProperty(string propertyName) { PropertyName = propertyName; }
        public string PropertyName { get; set; }
        public override object Evaluate(object target) { return CriteriaEvaluator.GetPath(target, PropertyName); }
        public override string ToString() { return "[" + PropertyName + "]"; }
    }

    public class OperandValue : CriteriaOperator
    {
        public OperandValue() { }
        public OperandValue(object value) { Value = value; }
        public object Value { get; set; }
        public override object Evaluate(object target) { return Value; }
        public override string ToString() { return CriteriaEvaluator.Literal(Value); }
    }

    public class ConstantValue : OperandValue
    {
        public ConstantValue() { }
        public ConstantValue(object value) : base(value) { }
    }

    public class BinaryOperator : CriteriaOperator
    {
        public BinaryOperator() { }
        public BinaryOperator(CriteriaOperator left, CriteriaOperator right, BinaryOperatorType type) { LeftOperand = left; RightOperand = right; OperatorType = type; }
        public BinaryOperator(string propertyName, object value, BinaryOperatorType type) : this(new OperandProperty(propertyName), value as CriteriaOperator ?? new OperandValue(value), type) { }
        public BinaryOperator(string propertyName, object value) : this(propertyName, value, BinaryOperatorType.Equal) { }
        public CriteriaOperator LeftOperand { get; set; }
        public CriteriaOperator RightOperand { get; set; }
        public BinaryOperatorType OperatorType { get; set; }
        public override object Evaluate(object target)
        {
            object l = LeftOperand?.Evaluate(target), r = RightOperand?.Evaluate(target);
            switch (OperatorType)
            {
                case BinaryOperatorType.Equal: return CriteriaEvaluator.AreEqual(l, r);
                case BinaryOperatorType.NotEqual: return !CriteriaEvaluator.AreEqual(l, r);
                case BinaryOperatorType.Like: return CriteriaEvaluator.Like(l, r);
                case BinaryOperatorType.Plus: case BinaryOperatorType.Minus: case BinaryOperatorType.Multiply:
                case BinaryOperatorType.Divide: case BinaryOperatorType.Modulo: return CriteriaEvaluator.Arithmetic(OperatorType, l, r);
            }
            if (l == null || r == null) return false;
            int c = CriteriaEvaluator.Compare(l, r);
            switch (OperatorType)
            {
                case BinaryOperatorType.Greater: return c > 0;
                case BinaryOperatorType.Less: return c < 0;
                case BinaryOperatorType.LessOrEqual: return c <= 0;
                case BinaryOperatorType.GreaterOrEqual: return c >= 0;
            }
            return false;
        }
        public override string ToString()
        {
            string op;
            switch (OperatorType)
            {
                case BinaryOperatorType.Equal: op = "="; break;
                case BinaryOperatorType.NotEqual: op = "<>"; break;
                case BinaryOperatorType.Greater: op = ">"; break;
                case BinaryOperatorType.Less: op = "<"; break;
                case BinaryOperatorType.LessOrEqual: op = "<="; break;
                case BinaryOperatorType.GreaterOrEqual: op = ">="; break;
                case BinaryOperatorType.Like: op = "Like"; break;
                case BinaryOperatorType.Plus: op = "+"; break;
                case BinaryOperatorType.Minus: op = "-"; break;
                case BinaryOperatorType.Multiply: op = "*"; break;
                case BinaryOperatorType.Divide: op = "/"; break;
                default: op = "%"; break;
            }
            return LeftOperand + " " + op + " " + RightOperand;
        }
    }

    public class GroupOperator : CriteriaOperator
    {
        public GroupOperator() { Operands = new List<CriteriaOperator>(); }
        public GroupOperator(params CriteriaOperator[] operands) : this(GroupOperatorType.And, operands) { }
        public GroupOperator(GroupOperatorType type, params CriteriaOperator[] operands) : this(type, (IEnumerable<CriteriaOperator>)operands) { }
        public GroupOperator(GroupOperatorType type, IEnumerable<CriteriaOperator> operands)
        {
            OperatorType = type;
            Operands = new List<CriteriaOperator>((operands ?? Enumerable.Empty<CriteriaOperator>()).Where(o => !ReferenceEquals(o, null)));
        }
        public GroupOperatorType OperatorType { get; set; }
        public List<CriteriaOperator> Operands { get; private set; }
        public static CriteriaOperator Combine(GroupOperatorType type, params CriteriaOperator[] operands)
        {
            var list = (operands ?? new CriteriaOperator[0]).Where(o => !ReferenceEquals(o, null)).ToList();
            if (list.Count == 0) return null;
            if (list.Count == 1) return list[0];
            return new GroupOperator(type, list);
        }
        public override object Evaluate(object target)
        {
            if (OperatorType == GroupOperatorType.And) return Operands.All(o => o.Fit(target));
            return Operands.Count == 0 || Operands.Any(o => o.Fit(target));
        }
        public override string ToString()
        {
            return "(" + string.Join(OperatorType == GroupOperatorType.And ? " And " : " Or ", Operands.Select(o => o.ToString())) + ")";
        }
    }

    public class UnaryOperator : CriteriaOperator
    {
        public UnaryOperator() { }
        public UnaryOperator(UnaryOperatorType type, CriteriaOperator operand) { OperatorType = type; Operand = operand; }
        public UnaryOperator(UnaryOperatorType type, string propertyName) : this(type, new OperandProperty(propertyName)) { }
        public UnaryOperatorType OperatorType { get; set; }
        public CriteriaOperator Operand { get; set; }
        public override object Evaluate(object target)
        {
            object v = Operand?.Evaluate(target);
            switch (OperatorType)
            {
                case UnaryOperatorType.Not: return !CriteriaEvaluator.ToBool(v);
                case UnaryOperatorType.IsNull: return v == null;
                case UnaryOperatorType.Minus: return v == null ? null : CriteriaEvaluator.Arithmetic(BinaryOperatorType.Minus, 0, v);
                default: return v;
            }
        }
        public override string ToString()
        {
            switch (OperatorType)
            {
                case UnaryOperatorType.Not: return "Not (" + Operand + ")";
                case UnaryOperatorType.IsNull: return Operand + " Is Null";
                case UnaryOperatorType.Minus: return "-" + Operand;
                default: return "+" + Operand;
            }
        }
    }

    public class NotOperator : UnaryOperator
    {
        public NotOperator() { OperatorType = UnaryOperatorType.Not; }
        public NotOperator(CriteriaOperator operand) : base(UnaryOperatorType.Not, operand) { }
    }

    public class NullOperator : UnaryOperator
    {
        public NullOperator() { OperatorType = UnaryOperatorType.IsNull; }
        public NullOperator(string propertyName) : base(UnaryOperatorType.IsNull, propertyName) { }
        public NullOperator(CriteriaOperator operand) : base(UnaryOperatorType.IsNull, operand) { }
    }

    public class InOperator : CriteriaOperator
    {
        public InOperator() { Operands = new List<CriteriaOperator>(); }
        public InOperator(CriteriaOperator left, IEnumerable<CriteriaOperator> operands) { LeftOperand = left; Operands = new List<CriteriaOperator>(operands); }
        public InOperator(string propertyName, IEnumerable values) : this()
        {
            LeftOperand = new OperandProperty(propertyName);
            if (values != null) foreach (object v in values) Operands.Add(v as CriteriaOperator ?? new OperandValue(v));
        }
        public InOperator(string propertyName, params CriteriaOperator[] operands) : this(new OperandProperty(propertyName), operands) { }
        public CriteriaOperator LeftOperand { get; set; }
        public List<CriteriaOperator> Operands { get; private set; }
        public override object Evaluate(object target)
        {
            object l = LeftOperand?.Evaluate(target);
            return Operands.Any(o => CriteriaEvaluator.AreEqual(l, o.Evaluate(target)));
        }
        public override string ToString() { return LeftOperand + " In (" + string.Join(", ", Operands.Select(o => o.ToString())) + ")"; }
    }

    public class BetweenOperator : CriteriaOperator
    {
        public BetweenOperator() { }
        public BetweenOperator(CriteriaOperator test, CriteriaOperator begin, CriteriaOperator end) { TestExpression = test; BeginExpression = begin; EndExpression = end; }
        public BetweenOperator(string propertyName, object begin, object end) : this(new OperandProperty(propertyName), new OperandValue(begin), new OperandValue(end)) { }
        public CriteriaOperator TestExpression { get; set; }
        public CriteriaOperator BeginExpression { get; set; }
        public CriteriaOperator EndExpression { get; set; }
        public override object Evaluate(object target)
        {
            object v = TestExpression?.Evaluate(target), b = BeginExpression?.Evaluate(target), e = EndExpression?.Evaluate(target);
            if (v == null || b == null || e == null) return false;
            return CriteriaEvaluator.Compare(v, b) >= 0 && CriteriaEvaluator.Compare(v, e) <= 0;
        }
        public override string ToString() { return TestExpression + " Between(" + BeginExpression + ", " + EndExpression + ")"; }
    }

    public class FunctionOperator : CriteriaOperator
    {
        public FunctionOperator() { Operands = new List<CriteriaOperator>(); }
        public FunctionOperator(FunctionOperatorType type, params CriteriaOperator[] operands) : this(type, (IEnumerable<CriteriaOperator>)operands) { }
        public FunctionOperator(FunctionOperatorType type, IEnumerable<CriteriaOperator> operands) { OperatorType = type; Operands = new List<CriteriaOperator>(operands ?? new CriteriaOperator[0]); }
        public FunctionOperatorType OperatorType { get; set; }
        public List<CriteriaOperator> Operands { get; private set; }
        public override object Evaluate(object target)
        {
            object[] a = Operands.Select(o => o?.Evaluate(target)).ToArray();
            return CriteriaEvaluator.Function(OperatorType, a);
        }
        public override string ToString() { return OperatorType + "(" + string.Join(", ", Operands.Select(o => o.ToString())) + ")"; }
    }

    /// <summary>An aggregate over a collection property of the object ("" = the object itself when used by Session.Evaluate).</summary>
    public class AggregateOperand : CriteriaOperator
    {
        public AggregateOperand() { }
        public AggregateOperand(string collectionProperty, Aggregate type) : this(collectionProperty, type, null, null) { }
        public AggregateOperand(string collectionProperty, Aggregate type, CriteriaOperator condition) : this(collectionProperty, type, null, condition) { }
        public AggregateOperand(string collectionProperty, Aggregate type, CriteriaOperator expression, CriteriaOperator condition)
        {
            CollectionProperty = string.IsNullOrEmpty(collectionProperty) ? null : new OperandProperty(collectionProperty);
            AggregateType = type; AggregatedExpression = expression; Condition = condition;
        }
        public OperandProperty CollectionProperty { get; set; }
        public Aggregate AggregateType { get; set; }
        public CriteriaOperator AggregatedExpression { get; set; }
        public CriteriaOperator Condition { get; set; }
        public override object Evaluate(object target)
        {
            IEnumerable items = CollectionProperty == null ? target as IEnumerable : CollectionProperty.Evaluate(target) as IEnumerable;
            return EvaluateOver(items == null ? new object[0] : items.Cast<object>());
        }
        /// <summary>The aggregate over the given objects (Condition applied to each).</summary>
        public object EvaluateOver(IEnumerable<object> items)
        {
            var list = items.Where(o => ReferenceEquals(Condition, null) || Condition.Fit(o)).ToList();
            if (AggregateType == Aggregate.Count) return list.Count;
            if (AggregateType == Aggregate.Exists) return list.Count > 0;
            var values = list.Select(o => ReferenceEquals(AggregatedExpression, null) ? o : AggregatedExpression.Evaluate(o)).Where(v => v != null).ToList();
            switch (AggregateType)
            {
                case Aggregate.Single: return values.FirstOrDefault();
                case Aggregate.Max: return values.Count == 0 ? null : values.Aggregate((x, y) => CriteriaEvaluator.Compare(x, y) >= 0 ? x : y);
                case Aggregate.Min: return values.Count == 0 ? null : values.Aggregate((x, y) => CriteriaEvaluator.Compare(x, y) <= 0 ? x : y);
                case Aggregate.Sum: return values.Aggregate((object)0, (x, y) => CriteriaEvaluator.Arithmetic(BinaryOperatorType.Plus, x, y));
                case Aggregate.Avg: return values.Count == 0 ? null : Convert.ToDouble(values.Aggregate((object)0, (x, y) => CriteriaEvaluator.Arithmetic(BinaryOperatorType.Plus, x, y))) / values.Count;
            }
            return null;
        }
        public override string ToString() { return "[" + (CollectionProperty?.PropertyName ?? "") + "][" + Condition + "]." + AggregateType + "(" + AggregatedExpression + ")"; }
    }

    /// <summary>Reads property paths and compares values for in-memory evaluation.</summary>
    public static class CriteriaEvaluator
    {
        /// <summary>Hook set by the ORM: the value of a special member (GCRecord) or a key of a persistent object.</summary>
        public static Func<object, string, Tuple<bool, object>> SpecialMember;
        public static Func<object, object> KeyOf;

        public static object GetPath(object target, string path)
        {
            if (target == null || string.IsNullOrEmpty(path)) return target;
            object cur = target, owner = null;
            string[] parts = path.Split('.').Select(x => x.Trim().Trim('[', ']')).ToArray();
            for (int i = 0; i < parts.Length; i++)
            {
                if (cur == null) return CountThroughNull(owner.GetType(), parts, i - 1);
                if (parts[i].Equals("This", StringComparison.OrdinalIgnoreCase) || parts[i] == "^") continue;
                owner = cur;
                cur = GetMember(cur, parts[i]);
            }
            return cur;
        }

        /// <summary>
        /// A path through an unset reference is null, but the Count of a collection reached through it
        /// counts no objects (as an aggregate does): 0 ("ChartOfAccounts.Children.Count=0" with no account).
        /// </summary>
        private static object CountThroughNull(Type type, string[] parts, int from)
        {
            for (int i = from; i < parts.Length - 1 && type != null; i++)
                type = type.GetProperties().FirstOrDefault(x => string.Equals(x.Name, parts[i], StringComparison.OrdinalIgnoreCase))?.PropertyType;
            bool count = parts[parts.Length - 1].Equals("Count", StringComparison.OrdinalIgnoreCase);
            return count && type != null && type != typeof(string) && typeof(IEnumerable).IsAssignableFrom(type) ? 0 : null;
        }

        public static object GetMember(object obj, string name)
        {
            if (SpecialMember != null) { var s = SpecialMember(obj, name); if (s != null && s.Item1) return s.Item2; }
            Type t = obj.GetType();
            PropertyInfo p = null;
            try { p = t.GetProperty(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase); }
            catch (AmbiguousMatchException) { p = t.GetProperties(BindingFlags.Public | BindingFlags.Instance).FirstOrDefault(x => x.Name == name && x.GetIndexParameters().Length == 0); }
            if (p != null && p.GetIndexParameters().Length == 0) return p.GetValue(obj, null);
            FieldInfo f = t.GetField(name, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (f != null) return f.GetValue(obj);
            throw new InvalidOperationException("Property '" + name + "' not found on " + t.FullName);
        }

        public static bool ToBool(object v)
        {
            if (v == null) return false;
            if (v is bool b) return b;
            if (v is string s) { bool r; if (bool.TryParse(s, out r)) return r; return s == "1"; }
            try { return Convert.ToDouble(v, CultureInfo.InvariantCulture) != 0; } catch { return false; }
        }

        private static bool IsNumeric(object v)
        {
            return v is int || v is long || v is short || v is byte || v is decimal || v is double || v is float || v is uint || v is ulong || v is ushort || v is sbyte;
        }

        private static object Normalize(object v)
        {
            if (v == null || v is DBNull) return null;
            if (KeyOf != null && !(v is string) && !v.GetType().IsPrimitive && !(v is Guid) && !(v is DateTime) && !(v is decimal) && !(v is Enum))
            {
                object k = KeyOf(v);
                if (k != null) return k;
            }
            return v;
        }

        public static bool AreEqual(object a, object b)
        {
            a = Normalize(a); b = Normalize(b);
            if (a == null || b == null) return a == null && b == null;
            if (a is Enum || b is Enum)
            {
                if (a is Enum && b is Enum) return Convert.ToInt64(a) == Convert.ToInt64(b);
                object e = a is Enum ? a : b, o = a is Enum ? b : a;
                if (o is string so) { long n; if (long.TryParse(so, out n)) return Convert.ToInt64(e) == n; return string.Equals(e.ToString(), so.Trim(), StringComparison.OrdinalIgnoreCase); }
                if (IsNumeric(o)) return Convert.ToInt64(e) == Convert.ToInt64(o);
                return false;
            }
            if (a is bool || b is bool) return ToBool(a) == ToBool(b);
            if (a is Guid || b is Guid) return string.Equals(a.ToString(), b.ToString(), StringComparison.OrdinalIgnoreCase);
            if (a is string sa && b is string sb) return string.Equals(sa, sb, StringComparison.OrdinalIgnoreCase);
            try { return Compare(a, b) == 0; } catch { return Equals(a, b); }
        }

        public static int Compare(object a, object b)
        {
            a = Normalize(a); b = Normalize(b);
            if (a == null) return b == null ? 0 : -1;
            if (b == null) return 1;
            if (a is Enum) a = Convert.ToInt64(a);
            if (b is Enum) b = Convert.ToInt64(b);
            if (IsNumeric(a) && IsNumeric(b))
            {
                if (a is double || a is float || b is double || b is float) return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b));
                return Convert.ToDecimal(a).CompareTo(Convert.ToDecimal(b));
            }
            if (a is DateTime da) return da.CompareTo(b is DateTime db ? db : Convert.ToDateTime(b, CultureInfo.InvariantCulture));
            if (b is DateTime) return -Compare(b, a);
            if (a is bool || b is bool) return ToBool(a).CompareTo(ToBool(b));
            if (IsNumeric(a) && b is string) { decimal d; if (decimal.TryParse((string)b, NumberStyles.Any, CultureInfo.InvariantCulture, out d)) return Convert.ToDecimal(a).CompareTo(d); }
            if (IsNumeric(b) && a is string) return -Compare(b, a);
            return string.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase);
        }

        public static bool Like(object value, object pattern)
        {
            if (value == null || pattern == null) return false;
            string p = "^" + Regex.Escape(pattern.ToString()).Replace("%", ".*").Replace("_", ".") + "$";
            return Regex.IsMatch(value.ToString(), p, RegexOptions.IgnoreCase | RegexOptions.Singleline);
        }

        public static object Arithmetic(BinaryOperatorType op, object a, object b)
        {
            a = Normalize(a); b = Normalize(b);
            if (a == null || b == null) return null;
            if (op == BinaryOperatorType.Plus && (a is string || b is string)) return Convert.ToString(a) + Convert.ToString(b);
            if (a is DateTime && b is TimeSpan) return op == BinaryOperatorType.Minus ? (DateTime)a - (TimeSpan)b : (DateTime)a + (TimeSpan)b;
            if (a is DateTime && b is DateTime && op == BinaryOperatorType.Minus) return (DateTime)a - (DateTime)b;
            if (a is double || a is float || b is double || b is float)
            {
                double x = Convert.ToDouble(a), y = Convert.ToDouble(b);
                switch (op) { case BinaryOperatorType.Plus: return x + y; case BinaryOperatorType.Minus: return x - y; case BinaryOperatorType.Multiply: return x * y; case BinaryOperatorType.Divide: return x / y; default: return x % y; }
            }
            decimal m = Convert.ToDecimal(a), n = Convert.ToDecimal(b);
            object r;
            switch (op) { case BinaryOperatorType.Plus: r = m + n; break; case BinaryOperatorType.Minus: r = m - n; break; case BinaryOperatorType.Multiply: r = m * n; break; case BinaryOperatorType.Divide: r = m / n; break; default: r = m % n; break; }
            if ((a is int || a is long || a is short) && (b is int || b is long || b is short) && op != BinaryOperatorType.Divide) return Convert.ToInt64(r);
            return r;
        }

        private static DateTime D(object v) { return v is DateTime d ? d : Convert.ToDateTime(v, CultureInfo.InvariantCulture); }

        public static object Function(FunctionOperatorType f, object[] a)
        {
            object a0 = a.Length > 0 ? Normalize(a[0]) : null;
            switch (f)
            {
                case FunctionOperatorType.Now: return DateTime.Now;
                case FunctionOperatorType.UtcNow: return DateTime.UtcNow;
                case FunctionOperatorType.Today: case FunctionOperatorType.LocalDateTimeToday: return DateTime.Today;
                case FunctionOperatorType.CurrentUserId: return ExpressApp.SecuritySystem.CurrentUserId;
                case FunctionOperatorType.IsNull: return a.Length >= 2 ? (a0 ?? a[1]) : a0 == null;
                case FunctionOperatorType.IsNullOrEmpty: return a0 == null || a0.ToString().Length == 0;
                case FunctionOperatorType.Iif:
                    for (int i = 0; i + 1 < a.Length; i += 2) if (ToBool(a[i])) return a[i + 1];
                    return a.Length % 2 == 1 ? a[a.Length - 1] : null;
            }
            if (a0 == null) return null;
            switch (f)
            {
                case FunctionOperatorType.GetDate: return D(a0).Date;
                case FunctionOperatorType.GetYear: return D(a0).Year;
                case FunctionOperatorType.GetMonth: return D(a0).Month;
                case FunctionOperatorType.GetDay: return D(a0).Day;
                case FunctionOperatorType.GetHour: return D(a0).Hour;
                case FunctionOperatorType.GetMinute: return D(a0).Minute;
                case FunctionOperatorType.GetSecond: return D(a0).Second;
                case FunctionOperatorType.GetDayOfWeek: return (int)D(a0).DayOfWeek;
                case FunctionOperatorType.GetDayOfYear: return D(a0).DayOfYear;
                case FunctionOperatorType.AddDays: return D(a0).AddDays(Convert.ToDouble(a[1]));
                case FunctionOperatorType.AddMonths: return D(a0).AddMonths(Convert.ToInt32(a[1]));
                case FunctionOperatorType.AddYears: return D(a0).AddYears(Convert.ToInt32(a[1]));
                case FunctionOperatorType.AddHours: return D(a0).AddHours(Convert.ToDouble(a[1]));
                case FunctionOperatorType.AddMinutes: return D(a0).AddMinutes(Convert.ToDouble(a[1]));
                case FunctionOperatorType.DateDiffDay: return a[1] == null ? null : (int)(D(a[1]).Date - D(a0).Date).TotalDays;
                case FunctionOperatorType.Round:
                    int digits = a.Length > 1 && a[1] != null ? Convert.ToInt32(a[1]) : 0;
                    if (a0 is double || a0 is float) return Math.Round(Convert.ToDouble(a0), digits, MidpointRounding.AwayFromZero);
                    return Math.Round(Convert.ToDecimal(a0), digits, MidpointRounding.AwayFromZero);
                case FunctionOperatorType.Abs: return a0 is double ? Math.Abs((double)a0) : Math.Abs(Convert.ToDecimal(a0));
                case FunctionOperatorType.Floor: return Math.Floor(Convert.ToDecimal(a0));
                case FunctionOperatorType.Ceiling: return Math.Ceiling(Convert.ToDecimal(a0));
                case FunctionOperatorType.Len: return a0.ToString().Length;
                case FunctionOperatorType.Upper: return a0.ToString().ToUpperInvariant();
                case FunctionOperatorType.Lower: return a0.ToString().ToLowerInvariant();
                case FunctionOperatorType.Trim: return a0.ToString().Trim();
                case FunctionOperatorType.ToStr: return Convert.ToString(a0, CultureInfo.InvariantCulture);
                case FunctionOperatorType.ToInt: return Convert.ToInt32(a0);
                case FunctionOperatorType.ToLong: return Convert.ToInt64(a0);
                case FunctionOperatorType.ToDouble: return Convert.ToDouble(a0);
                case FunctionOperatorType.ToDecimal: return Convert.ToDecimal(a0);
                case FunctionOperatorType.Concat: return string.Concat(a.Select(x => Convert.ToString(x)));
                case FunctionOperatorType.Substring:
                    { string s = a0.ToString(); int st = Math.Min(Convert.ToInt32(a[1]), s.Length); return a.Length > 2 ? s.Substring(st, Math.Min(Convert.ToInt32(a[2]), s.Length - st)) : s.Substring(st); }
                case FunctionOperatorType.Contains: return a[1] != null && a0.ToString().IndexOf(a[1].ToString(), StringComparison.OrdinalIgnoreCase) >= 0;
                case FunctionOperatorType.StartsWith: return a[1] != null && a0.ToString().StartsWith(a[1].ToString(), StringComparison.OrdinalIgnoreCase);
                case FunctionOperatorType.EndsWith: return a[1] != null && a0.ToString().EndsWith(a[1].ToString(), StringComparison.OrdinalIgnoreCase);
                case FunctionOperatorType.Max: return a.Where(x => x != null).Aggregate((x, y) => Compare(x, y) >= 0 ? x : y);
                case FunctionOperatorType.Min: return a.Where(x => x != null).Aggregate((x, y) => Compare(x, y) <= 0 ? x : y);
            }
            throw new NotSupportedException("Criteria function " + f);
        }

        public static string Literal(object v)
        {
            if (v == null) return "null";
            if (v is string s) return "'" + s.Replace("'", "''") + "'";
            if (v is DateTime d) return "#" + d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "#";
            if (v is bool b) return b ? "True" : "False";
            if (v is Guid g) return "{" + g + "}";
            // An enum value is written as its number here, so ToString gives "[Status] = 2".
            // DevExpress writes enum values in the ##Enum#Type,Name# form, and so does the
            // tokenizer's own input syntax, which means the text form differs from the library's.
            if (v is Enum) return Convert.ToInt64(v).ToString(CultureInfo.InvariantCulture);
            if (v is IFormattable f && IsNumeric(v)) return f.ToString(null, CultureInfo.InvariantCulture);
            object k = KeyOf?.Invoke(v);
            if (k != null) return Literal(k);
            return "'" + v.ToString().Replace("'", "''") + "'";
        }
    }

    /// <summary>Parser of the criteria language as the project writes it.</summary>
    internal sealed class CriteriaParser
    {
        private readonly List<string> tokens = new List<string>();
        private readonly List<int> kinds = new List<int>(); // 0 ident, 1 number, 2 string, 3 symbol, 4 param, 5 date
        private readonly object[] parameters;
        private int pos, paramIndex;
        private readonly string text;

        public CriteriaParser(string text, object[] parameters)
        {
            this.text = text; this.parameters = parameters ?? new object[0];
            Tokenize(text);
        }

        private void Tokenize(string s)
        {
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '\'')
                {
                    var sb = new StringBuilder(); i++;
                    while (i < s.Length) { if (s[i] == '\'') { if (i + 1 < s.Length && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } break; } sb.Append(s[i]); i++; }
                    i++; Add(sb.ToString(), 2); continue;
                }
                if (c == '#' && i + 5 < s.Length && s.Substring(i, 6) == "##Enum")
                {
                    // ##Enum#Type.Name,Value# : the enum value (its name; comparisons match names)
                    int j = s.IndexOf('#', i + 6 + 1); string body = s.Substring(i + 7, j - i - 7); i = j + 1;
                    int comma = body.LastIndexOf(',');
                    string typeName = body.Substring(0, comma), valueName = body.Substring(comma + 1);
                    Type et = AppDomain.CurrentDomain.GetAssemblies().Select(a => { try { return a.GetType(typeName, false); } catch { return null; } }).FirstOrDefault(x => x != null && x.IsEnum);
                    AddValue(et != null ? Enum.Parse(et, valueName) : valueName); continue;
                }
                if (c == '#') { int j = s.IndexOf('#', i + 1); Add(s.Substring(i + 1, j - i - 1), 5); i = j + 1; continue; }
                bool glued = i > 0 && !char.IsWhiteSpace(s[i - 1]) && tokens.Count > 0 && ((kinds[kinds.Count - 1] == 0 && !IsKeyword(tokens[tokens.Count - 1])) || (kinds[kinds.Count - 1] == 3 && tokens[tokens.Count - 1] == "]"));
                if (c == '[' && glued) { Add("[", 3); i++; continue; }
                if (c == ']') { Add("]", 3); i++; continue; }
                if (c == '[') { int j = s.IndexOf(']', i); string name = s.Substring(i + 1, j - i - 1); i = j + 1;
                    while (i < s.Length && s[i] == '.') { int k = i + 1; if (k < s.Length && s[k] == '[') { int e = s.IndexOf(']', k); name += "." + s.Substring(k + 1, e - k - 1); i = e + 1; } else { int e = k; while (e < s.Length && (char.IsLetterOrDigit(s[e]) || s[e] == '_')) e++; name += "." + s.Substring(k, e - k); i = e; } }
                    Add(name, 0); continue; }
                if (c == '{') { int j = s.IndexOf('}', i); Add(s.Substring(i + 1, j - i - 1), 6); i = j + 1; continue; }
                if (c == '?') { Add("?", 4); i++; continue; }
                if (char.IsDigit(c))
                {
                    int j = i; while (j < s.Length && (char.IsDigit(s[j]) || s[j] == '.')) j++;
                    string num = s.Substring(i, j - i);
                    while (j < s.Length && "mMfFdDlL".IndexOf(s[j]) >= 0 && (j + 1 >= s.Length || !char.IsLetterOrDigit(s[j + 1]))) j++;
                    Add(num, 1); i = j; continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '^' || c == '@')
                {
                    int j = i; while (j < s.Length && (char.IsLetterOrDigit(s[j]) || s[j] == '_' || s[j] == '.' || s[j] == '^' || s[j] == '@')) j++;
                    Add(s.Substring(i, j - i), 0); i = j; continue;
                }
                string two = i + 1 < s.Length ? s.Substring(i, 2) : null;
                if (two == "<>" || two == "<=" || two == ">=" || two == "!=" || two == "==" || two == "&&" || two == "||") { Add(two, 3); i += 2; continue; }
                Add(c.ToString(), 3); i++;
            }
        }
        private void Add(string t, int k) { tokens.Add(t); kinds.Add(k); values.Add(null); }
        private void AddValue(object v) { tokens.Add("value"); kinds.Add(7); values.Add(v); }
        private readonly List<object> values = new List<object>();
        private static readonly string[] keywords = { "and", "or", "not", "in", "like", "between", "is", "null" };
        private static bool IsKeyword(string t) { return keywords.Contains(t, StringComparer.OrdinalIgnoreCase); }

        private bool AtEnd => pos >= tokens.Count;
        private string Peek(int ahead = 0) => pos + ahead < tokens.Count ? tokens[pos + ahead] : null;
        private bool IsWord(string w, int ahead = 0) => pos + ahead < tokens.Count && kinds[pos + ahead] == 0 && string.Equals(tokens[pos + ahead], w, StringComparison.OrdinalIgnoreCase);
        private bool IsSym(string w, int ahead = 0) => pos + ahead < tokens.Count && kinds[pos + ahead] == 3 && tokens[pos + ahead] == w;
        private void Expect(string sym) { if (!IsSym(sym)) throw Error("'" + sym + "' expected"); pos++; }
        /// <summary>
        /// Every parse error in this stub is a FormatException whose message holds the whole
        /// criteria text and the token position. DevExpress reports parse errors as a
        /// CriteriaParserException instead, so a catch written for that type does not fire here.
        /// </summary>
        private Exception Error(string msg) { return new FormatException("Criteria '" + text + "': " + msg + " at token " + pos); }

        public CriteriaOperator ParseAll()
        {
            var r = ParseOr();
            if (!AtEnd) throw Error("unexpected '" + Peek() + "'");
            return r;
        }

        private CriteriaOperator ParseOr()
        {
            var l = ParseAnd();
            var list = new List<CriteriaOperator> { l };
            while (IsWord("or") || IsSym("||")) { pos++; list.Add(ParseAnd()); }
            return list.Count == 1 ? l : new GroupOperator(GroupOperatorType.Or, list);
        }

        private CriteriaOperator ParseAnd()
        {
            var l = ParseNot();
            var list = new List<CriteriaOperator> { l };
            while (IsWord("and") || IsSym("&&")) { pos++; list.Add(ParseNot()); }
            return list.Count == 1 ? l : new GroupOperator(GroupOperatorType.And, list);
        }

        private CriteriaOperator ParseNot()
        {
            if (IsWord("not") || IsSym("!")) { pos++; return new UnaryOperator(UnaryOperatorType.Not, ParseNot()); }
            return ParseComparison();
        }

        private CriteriaOperator ParseComparison()
        {
            var l = ParseAdditive();
            while (true)
            {
                if (IsSym("=") || IsSym("==")) { pos++; l = new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.Equal); }
                else if (IsSym("<>") || IsSym("!=")) { pos++; l = new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.NotEqual); }
                else if (IsSym("<")) { pos++; l = new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.Less); }
                else if (IsSym(">")) { pos++; l = new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.Greater); }
                else if (IsSym("<=")) { pos++; l = new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.LessOrEqual); }
                else if (IsSym(">=")) { pos++; l = new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.GreaterOrEqual); }
                else if (IsWord("like")) { pos++; l = new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.Like); }
                else if (IsWord("not") && IsWord("like", 1)) { pos += 2; l = new UnaryOperator(UnaryOperatorType.Not, new BinaryOperator(l, ParseAdditive(), BinaryOperatorType.Like)); }
                else if (IsWord("is") && IsWord("null", 1)) { pos += 2; l = new UnaryOperator(UnaryOperatorType.IsNull, l); }
                else if (IsWord("is") && IsWord("not", 1) && IsWord("null", 2)) { pos += 3; l = new UnaryOperator(UnaryOperatorType.Not, new UnaryOperator(UnaryOperatorType.IsNull, l)); }
                else if (IsWord("in")) { pos++; l = new InOperator(l, ParseList()); }
                else if (IsWord("not") && IsWord("in", 1)) { pos += 2; l = new UnaryOperator(UnaryOperatorType.Not, new InOperator(l, ParseList())); }
                else if (IsWord("between")) { pos++; var args = ParseList(); if (args.Count != 2) throw Error("Between needs two values"); l = new BetweenOperator(l, args[0], args[1]); }
                else return l;
            }
        }

        private List<CriteriaOperator> ParseList()
        {
            Expect("(");
            var list = new List<CriteriaOperator>();
            if (IsSym(")")) { pos++; return list; }
            while (true)
            {
                var item = ParseOr();
                // a parameter holding a list expands into its items
                if (item is OperandValue ov && !(ov.Value is string) && ov.Value is IEnumerable en && !(ov.Value is byte[]))
                    foreach (object o in en) list.Add(new OperandValue(o));
                else list.Add(item);
                if (IsSym(",")) { pos++; continue; }
                Expect(")"); return list;
            }
        }

        private CriteriaOperator ParseAdditive()
        {
            var l = ParseMultiplicative();
            while (IsSym("+") || IsSym("-"))
            {
                var t = Peek() == "+" ? BinaryOperatorType.Plus : BinaryOperatorType.Minus; pos++;
                l = new BinaryOperator(l, ParseMultiplicative(), t);
            }
            return l;
        }

        private CriteriaOperator ParseMultiplicative()
        {
            var l = ParseUnary();
            while (IsSym("*") || IsSym("/") || IsSym("%"))
            {
                var t = Peek() == "*" ? BinaryOperatorType.Multiply : Peek() == "/" ? BinaryOperatorType.Divide : BinaryOperatorType.Modulo; pos++;
                l = new BinaryOperator(l, ParseUnary(), t);
            }
            return l;
        }

        private CriteriaOperator ParseUnary()
        {
            if (IsSym("-")) { pos++; var o = ParseUnary(); if (o is OperandValue v && v.Value != null && !(v.Value is string)) return new OperandValue(CriteriaEvaluator.Arithmetic(BinaryOperatorType.Minus, 0, v.Value)); return new UnaryOperator(UnaryOperatorType.Minus, o); }
            if (IsSym("+")) { pos++; return ParseUnary(); }
            return ParsePrimary();
        }

        private CriteriaOperator ParsePrimary()
        {
            if (AtEnd) throw Error("unexpected end");
            string t = tokens[pos]; int k = kinds[pos];
            switch (k)
            {
                case 1:
                    pos++;
                    // A number with a decimal point always becomes a decimal here, and its type
                    // suffix (m, f, d) is skipped unread during tokenizing. In DevExpress a plain
                    // 1.5 is a double, 1.5m a decimal and 1.5f a single, so a value's type, and
                    // any arithmetic that depends on it, can differ.
                    if (t.Contains(".")) return new OperandValue(decimal.Parse(t, CultureInfo.InvariantCulture));
                    long n = long.Parse(t, CultureInfo.InvariantCulture);
                    return new OperandValue(n >= int.MinValue && n <= int.MaxValue ? (object)(int)n : n);
                case 2: pos++; return new OperandValue(t);
                case 4: pos++; if (paramIndex >= parameters.Length) throw Error("too few parameters"); return new OperandValue(parameters[paramIndex++]);
                case 5: pos++; return new OperandValue(DateTime.Parse(t, CultureInfo.InvariantCulture));
                case 6: pos++; return new OperandValue(Guid.Parse(t));
                case 7: pos++; return new OperandValue(values[pos - 1]);
                case 3:
                    if (t == "(") { pos++; var inner = ParseOr(); Expect(")"); return inner; }
                    throw Error("unexpected '" + t + "'");
            }
            // identifier: keyword, function or property
            if (IsWord("null")) { pos++; return new OperandValue(null); }
            if (IsWord("true")) { pos++; return new OperandValue(true); }
            if (IsWord("false")) { pos++; return new OperandValue(false); }
            pos++;
            if (IsSym("("))
            {
                int dot = t.LastIndexOf('.');
                Aggregate agg;
                if (dot > 0 && Enum.TryParse(t.Substring(dot + 1), true, out agg))
                {
                    // Collection.Sum(expr) / Collection.Count()
                    var aargs = ParseList();
                    return new AggregateOperand(t.Substring(0, dot), agg, aargs.FirstOrDefault(), null);
                }
                var args = ParseList();
                FunctionOperatorType f;
                if (!Enum.TryParse(t, true, out f)) throw Error("unknown function " + t);
                return new FunctionOperator(f, args);
            }
            if (IsSym("[")) return ParseCollectionCondition(t);
            return new OperandProperty(t);
        }

        /// <summary>Collection[condition] optionally followed by .Count() / .Exists() / .Sum(expr) / .Min / .Max / .Avg.</summary>
        private CriteriaOperator ParseCollectionCondition(string collection)
        {
            Expect("[");
            CriteriaOperator cond = null;
            if (!IsSym("]")) cond = ParseOr();
            Expect("]");
            Aggregate type = Aggregate.Exists; CriteriaOperator expr = null;
            if (IsSym(".") && pos + 1 < tokens.Count && kinds[pos + 1] == 0)
            {
                pos++;
                string fn = tokens[pos++];
                if (!Enum.TryParse(fn, true, out type)) throw Error("unknown aggregate " + fn);
                var args = ParseList();
                if (args.Count > 0) expr = args[0];
            }
            return new AggregateOperand(collection, type, expr, cond);
        }
    }
}

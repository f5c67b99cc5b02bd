// Stand-in for the vendor's business class library (DevExpress.Persistent.Base): named date
// ranges and the audit trail service.
using System;
using System.Collections.Generic;

namespace DevExpress.Persistent.Base
{
    public enum TimeIntervalType { Day, Week, Month, Quarter, Year }

    /// <summary>A date and an offset from it in a unit of time.</summary>
    public class RangePoint
    {
        public RangePoint(DateTime date, int offset, TimeIntervalType interval) { Date = date; Offset = offset; Interval = interval; }
        public DateTime Date { get; }
        public int Offset { get; }
        public TimeIntervalType Interval { get; }
        public DateTime Value
        {
            get
            {
                switch (Interval)
                {
                    case TimeIntervalType.Week: return Date.AddDays(7 * Offset);
                    case TimeIntervalType.Month: return Date.AddMonths(Offset);
                    case TimeIntervalType.Quarter: return Date.AddMonths(3 * Offset);
                    case TimeIntervalType.Year: return Date.AddYears(Offset);
                    default: return Date.AddDays(Offset);
                }
            }
        }
    }

    public class DateRange
    {
        public DateRange(string name, RangePoint start, RangePoint end) { Name = name; Start = start; End = end; }
        public string Name { get; }
        public RangePoint Start { get; }
        public RangePoint End { get; }
    }

    /// <summary>The named date ranges that criteria and filters can refer to.</summary>
    public static class DateRangeRepository
    {
        private static readonly Dictionary<string, DateRange> ranges = new Dictionary<string, DateRange>();
        public static void RegisterRange(DateRange range) { lock (ranges) ranges[range.Name] = range; }
        public static DateRange FindRange(string name) { lock (ranges) return ranges.TryGetValue(name, out DateRange r) ? r : null; }
    }
}

namespace DevExpress.Persistent.AuditTrail
{
    public enum ObjectAuditingMode { Full, Lightweight, CreationOnly }

    public class SaveAuditTrailDataEventArgs : System.ComponentModel.HandledEventArgs
    {
        public SaveAuditTrailDataEventArgs(DevExpress.Xpo.Session session, IList<object> data) { Session = session; AuditTrailDataItems = data; }
        public DevExpress.Xpo.Session Session { get; }
        public IList<object> AuditTrailDataItems { get; }
    }

    /// <summary>One recorded change of an object.</summary>
    public class AuditDataItem
    {
        public AuditDataItem(object auditObject, string propertyName, object oldValue, object newValue, string operationType)
        { AuditObject = auditObject; PropertyName = propertyName; OldValue = oldValue; NewValue = newValue; OperationType = operationType; }
        public object AuditObject { get; }
        public string PropertyName { get; }
        public object OldValue { get; }
        public object NewValue { get; }
        public string OperationType { get; }
    }

    /// <summary>Gives the time stamp of the recorded changes of a save.</summary>
    public interface IAuditTimestampStrategy
    {
        DateTime GetTimestamp(AuditDataItem auditDataItem);
        void OnBeginSaveTransaction(DevExpress.Xpo.Session session);
    }

    /// <summary>Collects object changes and saves them unless a handler marks the save handled.</summary>
    public class AuditTrailService
    {
        public static AuditTrailService Instance { get; } = new AuditTrailService();
        /// <summary>Set by the audit trail module of an application: sessions then store the changes they write.</summary>
        public bool Enabled { get; set; }
        public ObjectAuditingMode ObjectAuditingMode { get; set; }
        public IAuditTimestampStrategy TimestampStrategy { get; set; }
        public event EventHandler<SaveAuditTrailDataEventArgs> SaveAuditTrailData;

        /// <summary>Returns false when a handler took over (Handled), so nothing is to be written.</summary>
        public bool OnSaveAuditTrailData(DevExpress.Xpo.Session session, IList<object> data)
        {
            var args = new SaveAuditTrailDataEventArgs(session, data);
            SaveAuditTrailData?.Invoke(this, args);
            return !args.Handled;
        }
    }
}

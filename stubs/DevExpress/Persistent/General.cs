// Stand-in for the vendor's business class library interfaces (DevExpress.Persistent.Base.General):
// tree nodes, scheduler resources, task status, stored reports. Written from the project's callers.
using System.ComponentModel;

namespace DevExpress.Persistent.Base.General
{
    /// <summary>Status of a task (Completed is 4: criteria compare Status with 4).</summary>
    public enum TaskStatus { NotStarted = 0, InProgress = 1, WaitingForSomeoneElse = 2, Deferred = 3, Completed = 4 }

    /// <summary>A node of a tree shown by tree list editors.</summary>
    public interface ITreeNode
    {
        string Name { get; }
        ITreeNode Parent { get; }
        IBindingList Children { get; }
    }

    public interface ITreeNodeImageProvider
    {
        System.Drawing.Image GetImage(out string imageName);
    }

    /// <summary>A scheduler appointment: the list views of its classes are shown by the scheduler list editors.</summary>
    public interface IEvent
    {
        string Subject { get; set; }
        string Description { get; set; }
        System.DateTime StartOn { get; set; }
        System.DateTime EndOn { get; set; }
        bool AllDay { get; set; }
        string Location { get; set; }
    }

    /// <summary>A scheduler resource (a person events are assigned to).</summary>
    public interface IResource
    {
        object Id { get; }
        string Caption { get; set; }
        int OleColor { get; }
        System.Drawing.Color Color { get; set; }
    }

    /// <summary>A stored report definition.</summary>
    public interface IReportData
    {
        string ReportName { get; }
        System.Type DataType { get; }
        byte[] Content { get; set; }
    }
}

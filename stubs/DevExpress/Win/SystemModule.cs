// Stand-in for the vendor application framework's Windows system controllers
// (DevExpress.ExpressApp.Win.SystemModule): opening a list view's object, printing a view, and the
// Windows handling of unsaved changes; and the Windows model extensions the code reads.
using System;
using System.ComponentModel;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.SystemModule;

namespace DevExpress.ExpressApp.Win.SystemModule
{
    public class CustomOpenObjectEventArgs : HandledEventArgs
    {
        public CustomOpenObjectEventArgs(object objectToOpen, ShowViewParameters parameters) { ObjectToOpen = objectToOpen; ShowViewParameters = parameters; }
        public object ObjectToOpen { get; }
        public ShowViewParameters ShowViewParameters { get; }
    }

    /// <summary>Opens the object under the cursor of a list view; handlers may do it their own way.</summary>
    public partial class OpenObjectController : ViewController
    {
        public OpenObjectController()
        {
            TargetViewType = ViewType.ListView;
            OpenObjectAction = new SimpleAction(this, "OpenObject", "View") { Caption = "Open Related Record" };
            OpenObjectAction.Execute += (s, e) => OpenObject(View?.CurrentObject, e.ShowViewParameters);
        }
        public SimpleAction OpenObjectAction { get; }
        public event EventHandler<CustomOpenObjectEventArgs> CustomOpenObject;

        protected virtual void OpenObject(object obj, ShowViewParameters parameters)
        {
            if (obj == null) return;
            var args = new CustomOpenObjectEventArgs(obj, parameters);
            CustomOpenObject?.Invoke(this, args);
        }
    }

    public class CustomShowPrintPreviewEventArgs : HandledEventArgs { }

    /// <summary>Prints or previews the view; handlers may print it their own way.</summary>
    public partial class PrintingController : ViewController
    {
        public PrintingController()
        {
            PrintAction = new SimpleAction(this, "Print", "Print") { Caption = "Print" };
            PrintPreviewAction = new SimpleAction(this, "PrintPreview", "Print") { Caption = "Print Preview" };
            PrintAction.Execute += (s, e) => Print();
            PrintPreviewAction.Execute += (s, e) => ShowPrintPreview();
        }
        public SimpleAction PrintAction { get; }
        public SimpleAction PrintPreviewAction { get; }
        public event EventHandler<HandledEventArgs> CustomPrint;
        public event EventHandler<CustomShowPrintPreviewEventArgs> CustomShowPrintPreview;

        /// <summary>What the view shows that can be printed: its control.</summary>
        protected virtual object GetPrintable() { return View?.Control; }

        public void Print()
        {
            var e = new HandledEventArgs();
            CustomPrint?.Invoke(this, e);
        }

        public void ShowPrintPreview()
        {
            var e = new CustomShowPrintPreviewEventArgs();
            CustomShowPrintPreview?.Invoke(this, e);
        }
    }

    /// <summary>Unsaved changes on the Windows side: handled per ModificationsHandlingMode.</summary>
    public partial class WinModificationsController : ModificationsController { }

    public interface IModelListViewShowFindPanel
    {
        bool ShowFindPanel { get; set; }
    }
}

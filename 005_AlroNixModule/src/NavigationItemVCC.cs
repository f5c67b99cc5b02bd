/*
 * Takes over the navigation action of SISShowNavigationItemController for a single item. When
 * NAVInvoiceReport_ListView is chosen, it shows the detail view of a new NAVInvoiceReport instead
 * of a list view. Every other enabled item goes to the base behaviour.
 */
using System.Windows.Forms;
using DevExpress.Xpo;
using DevExpress.ExpressApp;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Actions;
using DevExpress.Persistent.BaseImpl;
using AlroNix.Module.Win;
using DevExpress.ExpressApp.Xpo;
using DevExpress.ExpressApp.Win.Editors;
using DevExpress.XtraEditors;
using DevExpress.Persistent.Base;
using DevExpress.ExpressApp.Win;
namespace AlroNix.Module
{
    public class NavigationItemVCC : SISShowNavigationItemController
    {
        private System.ComponentModel.IContainer components = null;
        public NavigationItemVCC()
        {
            InitializeComponent();
            RegisterActions(components);
        }
        protected override void OnActivated()
        {
            base.OnActivated();
        }
        protected override void OnDeactivated()
        {
            base.OnDeactivated();
        }

        protected override void ShowNavigationItem(SingleChoiceActionExecuteEventArgs args)
        {


            // If no item is selected or the item is disabled, neither branch runs, and nothing is
            // shown, not even by the base controller.
            if (args.SelectedChoiceActionItem != null && (bool)args.SelectedChoiceActionItem.Enabled)
            {
                switch (args.SelectedChoiceActionItem.Id)
                {
                    case ("NAVInvoiceReport_ListView"):
                        // A new object space for each click gives every opening its own blank
                        // report object, separate from other views' changes.
                        XPObjectSpace nonPersistentObjectSpace = (XPObjectSpace)Application.CreateObjectSpace();
                        NAVInvoiceReport navInvoiceReport = nonPersistentObjectSpace.CreateObject<NAVInvoiceReport>();
                        // The true argument makes this a root view, so it works with the object
                        // space created just above.
                        args.ShowViewParameters.CreatedView = Application.CreateDetailView(nonPersistentObjectSpace, "NAVInvoiceReport_DetailView", true, navInvoiceReport);
                        break;

                    default:
                        base.ShowNavigationItem(args);
                        break;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

    }
}

/*
 * A view controller with two single-selection actions: one opens the folder held in a DocumentPath
 * member, and the other links a customer and an offer header to BusinessDirectory entries.
 * OnActivated first switches both actions off under the empty key, then switches each one back on
 * by view id or by list-view class name, so their visibility is worked out again for every view.
 * Both handlers read SelectedObjects[0] and rely on the RequireSingleObject dependency set in
 * InitializeComponent. The directory handler commits through the view's object space, so it saves
 * any pending edits in that space along with the new entries.
 */
using System;
using DevExpress.Xpo;
using DevExpress.ExpressApp;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Actions;
using DevExpress.Persistent.BaseImpl;
using DevExpress.ExpressApp.Win;
using System.Windows.Forms;
using AlroNix.Module.Win;
using System.Linq;
using DevExpress.ExpressApp.Xpo;
using DevExpress.XtraEditors;
namespace AlroNix.Module
{
    public class CustomersOrderVC : ViewController
    {
        SimpleAction aOpenWindowsExplorer;
        SimpleAction aCustomer_SyncBusinessDirectory;
        private System.ComponentModel.IContainer components = null;

        public CustomersOrderVC()
        {
            InitializeComponent();
        }
        protected override void OnActivated()
        {
            base.OnActivated();
            // Both actions share the "" key, so each later SetItemValue on that key replaces this
            // false, and any matching branch below leaves the action active.
            Frame.GetController<CustomersOrderVC>().aCustomer_SyncBusinessDirectory.Active.SetItemValue("", false);
            Frame.GetController<CustomersOrderVC>().aOpenWindowsExplorer.Active.SetItemValue("", false);
            if (View.Id == "DBV_OfferOutRows_ListView")
            {
                Frame.GetController<CustomersOrderVC>().aCustomer_SyncBusinessDirectory.Active.SetItemValue("", true);
            }


            // Contains also matches ids that extend this name, such as
            // OfferOutHeader_ListView_Editable, which the sync handler accepts as well.
            if (View.Id.Contains("OfferOutHeader_ListView"))
            {
                Frame.GetController<CustomersOrderVC>().aCustomer_SyncBusinessDirectory.Active.SetItemValue("", true);
            }



            // Here the match is on the full model class name of a list view, so every list view of
            // Customers or CustomersOrder shows the folder action.
            if (View is DevExpress.ExpressApp.ListView)
            {
                switch (((DevExpress.ExpressApp.ListView)View).Model.ModelClass.Name)
                {
                    case ("AlroNix.Module.Customers"):
                    case ("AlroNix.Module.CustomersOrder"):
                        Frame.GetController<CustomersOrderVC>().aOpenWindowsExplorer.Active.SetItemValue("", true);
                        break;
                }
            }
            switch (View.Id)
            {
                case ("DBV_OfferOutRows_ListView"):
                case ("DBV_Products_ListView"):
                    Frame.GetController<CustomersOrderVC>().aOpenWindowsExplorer.Active.SetItemValue("", true);
                    break;
            }

        }
        protected override void OnViewControlsCreated()
        {
            base.OnViewControlsCreated();
        }
        protected override void OnDeactivated()
        {
            base.OnDeactivated();

        }       

        /// <summary>
        /// The folder comes from the selected object, unless it sits in a list view of Products,
        /// Contacts or OfferOutRows, where the related ProductGroups, Customers or OfferOutHeader
        /// object supplies DocumentPath instead.
        /// </summary>
        private void aOpenWindowsExplorer_Execute(object sender, SimpleActionExecuteEventArgs e)
        {
            XPObjectSpace os = (XPObjectSpace)View.ObjectSpace;
            XPObjectSpace newos = (XPObjectSpace)Application.CreateObjectSpace();

            XPBaseObject cu = (XPBaseObject)View.SelectedObjects[0];

            if (View is DevExpress.ExpressApp.ListView)
            {
                switch (((DevExpress.ExpressApp.ListView)View).Model.ModelClass.Name)
                {
                    case ("AlroNix.Module.Products"):
                        cu = ((Products)cu).ProductGroups;
                        break;
                    case ("AlroNix.Module.Contacts"):
                        cu = ((Contacts)cu).Customers;
                        break;
                    case ("AlroNix.Module.OfferOutRows"):
                        cu = ((OfferOutRows)cu).OfferOutHeader;
                        break;


                }


            }
            try
            {
                // The chain stops when the object is null, when the path is empty or when no such
                // directory exists. A null DocumentPath throws on ToString and falls into the
                // empty catch, so nothing opens and no message appears.
                if (cu != null)
                    if (!string.IsNullOrEmpty(cu.GetMemberValue("DocumentPath").ToString()))
                        if (System.IO.Directory.Exists(cu.GetMemberValue("DocumentPath").ToString()))
                        {
                            // Process.Start with a directory path hands it to the Windows shell,
                            // which opens the folder in Explorer.
                            System.Diagnostics.Process.Start(cu.GetMemberValue("DocumentPath").ToString());
                        }
            }
            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// Finds the offer header either through a selected row or as the selected header itself,
        /// and any other view id returns without any change. It then makes sure the header's
        /// customer, and after that the header, each have a MasterBusinessDirectory entry.
        /// </summary>
        private void aCustomer_SyncBusinessDirectory_Execute(object sender, SimpleActionExecuteEventArgs e)
        {

            XPObjectSpace os = (XPObjectSpace)View.ObjectSpace;
            Customers customer = null; ;
            OfferOutHeader OfferOutHeader = null;
            switch (View.Id)
            {
                case "DBV_OfferOutRows_ListView":
                    OfferOutHeader = ((OfferOutRows)View.SelectedObjects[0]).OfferOutHeader;
                    customer = OfferOutHeader.Customers;
                    break;
                case "OfferOutHeader_ListView":
                case "OfferOutHeader_ListView_Editable":
                    OfferOutHeader = (OfferOutHeader)(View.SelectedObjects[0]);
                    customer = OfferOutHeader.Customers;
                    break;

                default:
                    return;

            }
            /* создаем запись групировки наименования ФИО */
            if (customer.MasterBusinessDirectory == null)
            {
                // The shared root is the entry named 'Ügyfelek' with no parent. If none exists,
                // one is created in the same session and saved by the commit below, together with
                // its child.
                BusinessDirectory businessDirectoryMaster = os.FindObject<BusinessDirectory>(CriteriaOperator.Parse("ShortName='Ügyfelek' AND IsNull(BusinessDirectory_Parent)=True"));
                if (businessDirectoryMaster == null)
                {
                    businessDirectoryMaster = new BusinessDirectory(os.Session);
                    businessDirectoryMaster.ShortName = "Ügyfelek";
                    businessDirectoryMaster.BusinessDirectory_Parent = null;
                }

                BusinessDirectory businessDirectory = new BusinessDirectory(os.Session);
                // The name joins FullName, two spaces, the city of Address1, one space, and
                // CustomerNumber.
                businessDirectory.ShortName = string.Format("{0}  {1} {2}", customer.FullName, customer.Address1.City, customer.CustomerNumber);
                businessDirectory.BusinessDirectory_Parent = businessDirectoryMaster;
                businessDirectory.Save();
                customer.MasterBusinessDirectory = businessDirectory;
                // This commit has to happen before the header block, because that block uses the
                // customer's entry as the parent of the header's entry.
                os.CommitChanges();
            }



            // An existing entry on either the customer or the header is left as it is, so running
            // the action again creates no duplicates.
            if (OfferOutHeader.MasterBusinessDirectory == null)
            {


                BusinessDirectory businessDirectory = new BusinessDirectory(os.Session);
                businessDirectory.ShortName = string.Format("{0}", OfferOutHeader.DocumentNumber);
                businessDirectory.BusinessDirectory_Parent = OfferOutHeader.Customers.MasterBusinessDirectory;
                businessDirectory.Save();
                OfferOutHeader.MasterBusinessDirectory = businessDirectory;
                os.CommitChanges();
            }

        }

        /// <summary>
        /// Disposing the container also disposes both actions it owns.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Both actions need exactly one selected object. Adding them to Actions is what makes them
        /// belong to this controller.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.aCustomer_SyncBusinessDirectory = new DevExpress.ExpressApp.Actions.SimpleAction(this.components);
            this.aOpenWindowsExplorer = new DevExpress.ExpressApp.Actions.SimpleAction(this.components);
            // 
            // aCustomer_SyncBusinessDirectory
            // 
            this.aCustomer_SyncBusinessDirectory.Caption = "aCustomer_SyncBusinessDirectory";
            this.aCustomer_SyncBusinessDirectory.Category = "ObjectsCreation";
            this.aCustomer_SyncBusinessDirectory.ConfirmationMessage = null;
            this.aCustomer_SyncBusinessDirectory.Id = "aCustomer_SyncBusinessDirectory";
            this.aCustomer_SyncBusinessDirectory.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject;
            this.aCustomer_SyncBusinessDirectory.ToolTip = null;
            this.aCustomer_SyncBusinessDirectory.Execute += new DevExpress.ExpressApp.Actions.SimpleActionExecuteEventHandler(this.aCustomer_SyncBusinessDirectory_Execute);
            // 
            // aOpenWindowsExplorer
            // 
            this.aOpenWindowsExplorer.Caption = "aOpen Windows Explorer";
            this.aOpenWindowsExplorer.Category = "ObjectsCreation";
            this.aOpenWindowsExplorer.ConfirmationMessage = null;
            this.aOpenWindowsExplorer.Id = "aOpenWindowsExplorer";
            this.aOpenWindowsExplorer.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject;
            this.aOpenWindowsExplorer.ToolTip = null;
            this.aOpenWindowsExplorer.Execute += new DevExpress.ExpressApp.Actions.SimpleActionExecuteEventHandler(this.aOpenWindowsExplorer_Execute);
            // 
            // CustomersOrderVC
            // 
            this.Actions.Add(this.aCustomer_SyncBusinessDirectory);
            this.Actions.Add(this.aOpenWindowsExplorer);
        }

    }
}

/*
 * Adds a zoom action that opens a modal list view holding the rows of the current list. It works
 * on BusinessDirectory views and on the two DBV row views. OnActivated decides whether the action
 * is shown and hides several BusinessDirectory_VC actions in two specific views. OnDeactivated
 * hides the action again. Execute copies the current list's objects into a nested object space and
 * shows them through a chosen "_Zoom" list view.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.Xpo;
using DevExpress.Persistent.Base;
using DevExpress.ExpressApp.Actions;
using DevExpress.Xpo;
using DevExpress.Data.Filtering;
using AlroNix.Module.Utils.Report;
using VELTEVIK.BusinessObjects;

namespace AlroNix.Module.Controllers
{
    public class ZoomListViewVC : ViewController
    {
        /// <summary>
        /// Created in InitializeComponent and registered in Actions. Its visibility is driven only
        /// through the shared Active key used below.
        /// </summary>
        private SimpleAction aZoomListView;
        private System.ComponentModel.IContainer components = null;

        public ZoomListViewVC()
        {
            InitializeComponent();
        }
        protected override void OnActivated()
        {
            base.OnActivated();
            // Frame.GetController returns the frame's instance of this controller type, so these
            // calls change the action of the controller being activated.
            ZoomListViewVC zoomListViewVC = Frame.GetController<ZoomListViewVC>();
            // The action starts hidden. Each check below writes the same Active key, so the last
            // matching check decides. For example, the zoom view first matches the Contains test
            // (true) and is then set back to false below.
            zoomListViewVC.aZoomListView.Active.SetItemValue("", false);
            
            // This is a substring match, so it also catches the zoom view itself and the Customers
            // nested view further down.
            if (View.Id.Contains("BusinessDirectory"))
            {
                zoomListViewVC.aZoomListView.Active.SetItemValue("", true);
            }
            if (View.Id == "DBV_OfferOutRows_ListView")
            {
                zoomListViewVC.aZoomListView.Active.SetItemValue("", true);
            }
            if (View.Id == "DBV_OrderInRows_ListView")
            {
                zoomListViewVC.aZoomListView.Active.SetItemValue("", true);
            }

            // This is the popup opened by Execute. It hides its own zoom action and four
            // BusinessDirectory_VC actions. GetController must find a BusinessDirectory_VC in this
            // frame for these lines to run.
            if (View.Id == "BusinessDirectory_ListView_Zoom")
            {
                zoomListViewVC.aZoomListView.Active.SetItemValue("", false);
                BusinessDirectory_VC businessDirectoryVC =Frame.GetController<BusinessDirectory_VC>();
                businessDirectoryVC.aBusinessDirectory_SetRoleEnabled.Active.SetItemValue("", false);
                businessDirectoryVC.aBusinessDirectory_SetRoleDisabled.Active.SetItemValue("", false);
                businessDirectoryVC.aBusinessDirectory_NewDashboard.Active.SetItemValue("", false);
                businessDirectoryVC.aBusinessDirectory_OpenDashboardWithDesigner.Active.SetItemValue("", false);                
            }

            // This view id contains "BusinessDirectory", so the zoom action stays visible here.
            // Only the five BusinessDirectory_VC actions, including the viewer one, are hidden.
            if (View.Id == "Customers_Customers_BusinessDirectory_ListView")
            {
                BusinessDirectory_VC businessDirectoryVC = Frame.GetController<BusinessDirectory_VC>();
                businessDirectoryVC.aBusinessDirectory_SetRoleEnabled.Active.SetItemValue("", false);
                businessDirectoryVC.aBusinessDirectory_SetRoleDisabled.Active.SetItemValue("", false);
                businessDirectoryVC.aBusinessDirectory_NewDashboard.Active.SetItemValue("", false);
                businessDirectoryVC.aBusinessDirectory_OpenDashboardWithDesigner.Active.SetItemValue("", false);
                businessDirectoryVC.aBusinessDirectory_OpenDashboardWithViewer.Active.SetItemValue("", false);
            }

        }
        protected override void OnViewControlsCreated()
        {
            base.OnViewControlsCreated();
        }
        /// <summary>
        /// This uses the same view-id tests as OnActivated, so the action does not stay visible
        /// after leaving a view where it was turned on.
        /// </summary>
        protected override void OnDeactivated()
        {
            if (View.Id.Contains("BusinessDirectory"))
            {
                Frame.GetController<ZoomListViewVC>().aZoomListView.Active.SetItemValue("", false);
            }
            if (View.Id == "DBV_OfferOutRows_ListView")
            {
                Frame.GetController<ZoomListViewVC>().aZoomListView.Active.SetItemValue("", false);
            }
            if (View.Id == "DBV_OrderInRows_ListView")
            {
                Frame.GetController<ZoomListViewVC>().aZoomListView.Active.SetItemValue("", false);
            }
            base.OnDeactivated();
        }

        /// <summary>
        /// Builds the popup's collection. The result is a BusinessDirectory source by default, or
        /// an OfferOutRows or OrderInRows source for the DBV views that have a selection.
        /// </summary>
        private void aZoomListView_Execute(object sender, SimpleActionExecuteEventArgs e)
        {
            XPObjectSpace objectSpace = (XPObjectSpace)View.ObjectSpace;
            // The child object space lets the popup work on copies of the parent's objects.
            // Changes committed there flow back into the parent space instead of straight to the
            // database.
            XPObjectSpace nestedObjectSpace = (XPObjectSpace)objectSpace.CreateNestedObjectSpace();            
            CollectionSource cs = new CollectionSource(nestedObjectSpace, typeof(BusinessDirectory));
            string viewid = "BusinessDirectory_ListView_Zoom";
            cs.BeginUpdateCriteria();
            // The criterion "1=2" matches no row, so the source loads nothing from the database
            // and holds only the objects added below. For example, a list of 40 rows gives a popup
            // of exactly those 40.
            cs.Criteria.Add("Clear", CriteriaOperator.Parse("1=2"));
            cs.EndUpdateCriteria();
            CollectionSourceBase listPropertyCollection = null;
            // Every object in the list is copied, not just the selection. GetObject maps each
            // object into the nested space.
            if (View.Id.Contains("BusinessDirectory") && View is ListView)
            {
                listPropertyCollection = ((ListView)View).CollectionSource;
                if (listPropertyCollection.List != null)
                {
                    foreach (object o in listPropertyCollection.List)
                    {
                        cs.Add(nestedObjectSpace.GetObject(o));
                    }
                }
            }
            // A selection is needed to switch to the OfferOutRows zoom view, but all listed rows
            // are copied. With no selection, the default empty BusinessDirectory source is shown,
            // because this view id does not contain "BusinessDirectory".
            if (View.Id == "DBV_OfferOutRows_ListView")
            {
                if (View.SelectedObjects.Count > 0)
                {
                    viewid = "OfferOutRows_ListView_Zoom";
                    cs = new CollectionSource(nestedObjectSpace, typeof(OfferOutRows));
                    cs.BeginUpdateCriteria();
                    cs.Criteria.Add("Clear", CriteriaOperator.Parse("1=2"));
                    cs.EndUpdateCriteria();

                    listPropertyCollection = ((ListView)View).CollectionSource;
                    if (listPropertyCollection.List != null)
                    {
                        for (int i = 0; i < listPropertyCollection.List.Count; i++)
                        {
                            cs.Add(nestedObjectSpace.GetObject(listPropertyCollection.List[i]));
                        }
                    }

                }
            }
            // Follows the same pattern as the offer rows branch, using OrderInRows and its zoom
            // view.
            if (View.Id == "DBV_OrderInRows_ListView")
            {
                if (View.SelectedObjects.Count > 0)
                {
                    viewid = "OrderInRows_ListView_Zoom";
                    cs = new CollectionSource(nestedObjectSpace, typeof(OrderInRows));
                    cs.BeginUpdateCriteria();
                    cs.Criteria.Add("Clear", CriteriaOperator.Parse("1=2"));
                    cs.EndUpdateCriteria();

                    listPropertyCollection = ((ListView)View).CollectionSource;
                    if (listPropertyCollection.List != null)
                    {
                        for (int i = 0; i < listPropertyCollection.List.Count; i++)
                        {
                            cs.Add(nestedObjectSpace.GetObject(listPropertyCollection.List[i]));
                        }
                    }
                }
            }
            ShowViewParameters showViewParameters = new ShowViewParameters();
            // The source frame is the current one. No action is given as the trigger.
            ShowViewSource showViewSource = new ShowViewSource(Frame, null);

            // isRoot is false, so the list view is created as a nested view over the supplied
            // collection source and its nested object space.
            showViewParameters.CreatedView = Application.CreateListView(viewid, cs, false);
            showViewParameters.NewWindowTarget = NewWindowTarget.Separate;
            // A separate modal window blocks the calling frame until the popup closes.
            showViewParameters.TargetWindow = TargetWindow.NewModalWindow;
            Application.ShowViewStrategy.ShowView(showViewParameters, showViewSource);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The action is placed in the ObjectsCreation category and wired to aZoomListView_Execute.
        /// No target type is set, so OnActivated alone controls where it appears.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            aZoomListView = new SimpleAction(components);
            aZoomListView.Caption = "aZoom List View";
            aZoomListView.Category = "ObjectsCreation";
            aZoomListView.ConfirmationMessage = null;
            aZoomListView.Id = "aZoomListView";
            aZoomListView.ToolTip = null;
            aZoomListView.Execute += new SimpleActionExecuteEventHandler(aZoomListView_Execute);
            Actions.Add(aZoomListView);
        }

    }

    
}

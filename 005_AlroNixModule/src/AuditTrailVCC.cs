/*
 * A detail-view controller that owns one single-selection action, aGetAuditTrailC, and switches it
 * off whenever the controller activates. The action is created and wired in InitializeComponent,
 * and the constructor then registers it with the controller.
 */
using System;
using System.Windows.Forms;
using DevExpress.Xpo;
using DevExpress.ExpressApp;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Actions;
using DevExpress.Persistent.BaseImpl;
using AlroNix.Module.Win;
using System.Linq;
using DevExpress.ExpressApp.Xpo;
using DevExpress.ExpressApp.Win.Editors;
using DevExpress.XtraEditors;
using DevExpress.Persistent.Base;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model;
using DevExpress.Data;
using DevExpress.XtraEditors.Controls;
using DevExpress.ExpressApp.SystemModule;


using DevExpress.ExpressApp.Utils;
namespace AlroNix.Module
{
    public class AuditTrailVCC : ViewController
    {
        /// <summary>
        /// Created in InitializeComponent and owned by the components container; it can run only
        /// when exactly one object is selected.
        /// </summary>
        internal SimpleAction aGetAuditTrailC;
        private System.ComponentModel.IContainer components = null;
        public AuditTrailVCC()
        {
            InitializeComponent();
            RegisterActions(components);
            // Limits activation to detail views, so OnActivated never runs for list views.
            TargetViewType = ViewType.DetailView;

        }

        protected override void OnActivated()
        {
            base.OnActivated();
            // The empty-string key in the Active list is set to false, and the action stays hidden
            // until some code sets that same key back to true.
            Frame.GetController<AuditTrailVCC>().aGetAuditTrailC.Active.SetItemValue("", false);

            if (View.Id.Contains("AuditDataItemPersistent"))
            {
                Frame.GetController<AuditTrailVCC>().aGetAuditTrailC.Active.SetItemValue("", false);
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

        private void aGetAuditTrail_Execute(object sender, SimpleActionExecuteEventArgs e)
        {

        }

        /// <summary>
        /// Disposing the container also disposes the action it owns.
        /// </summary>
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
            this.aGetAuditTrailC = new DevExpress.ExpressApp.Actions.SimpleAction(this.components);
            this.aGetAuditTrailC.Caption = "aGet Audit Trail C";
            this.aGetAuditTrailC.Category = "View";
            this.aGetAuditTrailC.ConfirmationMessage = null;
            this.aGetAuditTrailC.Id = "aGetAuditTrailC";
            this.aGetAuditTrailC.SelectionDependencyType = DevExpress.ExpressApp.Actions.SelectionDependencyType.RequireSingleObject;
            this.aGetAuditTrailC.ToolTip = null;
            this.aGetAuditTrailC.Execute += new DevExpress.ExpressApp.Actions.SimpleActionExecuteEventHandler(this.aGetAuditTrail_Execute);
        }
    }
}

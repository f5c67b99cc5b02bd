/*
 * Supplies the database updater for the module above. Both schema hooks pass straight through to
 * ModuleUpdater, so no data is seeded or migrated.
 */
using System;
using DevExpress.Data.Filtering;

using DevExpress.ExpressApp;
using DevExpress.ExpressApp.Model.Core;
using DevExpress.ExpressApp.Utils;
using DevExpress.ExpressApp.Updating;
using DevExpress.ExpressApp.Xpo;

using DevExpress.Persistent.Base;
using DevExpress.Xpo;
using DevExpress.ExpressApp.Reports;
using DevExpress.XtraReports.UI;
using Xpo = DevExpress.Xpo;
using VELTEVIK.BusinessObjects;


namespace AlroNix.Module.CSharp.DatabaseUpdate {
    public class Updater : ModuleUpdater { 
        public Updater(IObjectSpace objectSpace, Version currentDBVersion) :
            base(objectSpace, currentDBVersion) {
        }
        /// <summary>
        /// Runs after XAF has brought the schema up to date. Object-space changes made here would
        /// land in the updated tables.
        /// </summary>
        public override void UpdateDatabaseAfterUpdateSchema() {
            base.UpdateDatabaseAfterUpdateSchema();
        }

        public override void UpdateDatabaseBeforeUpdateSchema()
        {
            base.UpdateDatabaseBeforeUpdateSchema();
        }
    }
}

/*
 * Registers an XAF module that pulls in the clone, validation, WinForms validation, view-variants
 * and both AlroNix modules as dependencies. It also supplies a single database updater. XAF reads
 * RequiredModuleTypes while it builds the module list, so the dependencies are added in the
 * constructor through InitializeComponent.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using DevExpress.Data.Filtering;
using DevExpress.Persistent.Base;
using DevExpress.Xpo;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Layout;
using DevExpress.ExpressApp.Updating;
using VELTEVIK.BusinessObjects;

namespace AlroNix.Module.CSharp
{
    public sealed class CSharpModule : ModuleBase
    {
        private System.ComponentModel.IContainer components = null;

        public CSharpModule()
        {
            InitializeComponent();
        }

        public override IEnumerable<ModuleUpdater> GetModuleUpdaters(IObjectSpace objectSpace, Version versionFromDB)
        {
            // The updater gets the module's object space and the stored database version, so the
            // XAF update pipeline decides when to call its hooks.
            ModuleUpdater updater = new DatabaseUpdate.Updater(objectSpace, versionFromDB);
            return new ModuleUpdater[] { updater };
        }

        public override void Setup(XafApplication application)
        {
            base.Setup(application);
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
        /// The order of the dependency list does not set the order in which modules load; XAF
        /// resolves the dependencies itself.
        /// </summary>
        private void InitializeComponent()
        {
            RequiredModuleTypes.Add(typeof(DevExpress.ExpressApp.CloneObject.CloneObjectModule));
            RequiredModuleTypes.Add(typeof(DevExpress.ExpressApp.Validation.ValidationModule));
            RequiredModuleTypes.Add(typeof(DevExpress.ExpressApp.Validation.Win.ValidationWindowsFormsModule));
            RequiredModuleTypes.Add(typeof(DevExpress.ExpressApp.ViewVariantsModule.ViewVariantsModule));
            RequiredModuleTypes.Add(typeof(AlroNix.Module.AlroNixModule));
            RequiredModuleTypes.Add(typeof(AlroNix.Module.Win.AlroNixWindowsFormsModule));
        }
    }
}

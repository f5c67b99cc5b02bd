/*
 * Exports invoices into an indented XML file for the tax authority schema named in the root
 * element. The selected NAVInvoiceReport object supplies the document-number range, date range and
 * output folder. The action handler builds a criteria string with positional parameters, loads the
 * matching InvoiceHeader rows in date order from a fresh object space, and then validates the
 * selected report object. Only if that validation passes does it stream one element per invoice:
 * header, issuer, buyer, line items, clauses, payment data and VAT summary. It ends with a message
 * box that shows the written path.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using DevExpress.ExpressApp;
using DevExpress.ExpressApp.Actions;
using DevExpress.ExpressApp.Editors;
using DevExpress.ExpressApp.Model;
using DevExpress.ExpressApp.Utils;
using DevExpress.Persistent.Base;
using DevExpress.Xpo;
using DevExpress.Data.Filtering;
using DevExpress.ExpressApp.Xpo;
using DevExpress.ExpressApp.Reports;
using DevExpress.XtraReports.UI;
using DevExpress.ExpressApp.Reports.Win;
using DevExpress.ExpressApp.Security;
using DevExpress.ExpressApp.SystemModule;
using DevExpress.Persistent.Validation;
using DevExpress.XtraReports.Parameters;
using DevExpress.XtraReports.UserDesigner;
using System.Xml;
using VELTEVIK.BusinessObjects;

namespace AlroNix.Module
{
    public class NavInvoiceReportVC : ViewController
    {
        /// <summary>
        /// Configured in InitializeComponent to appear only for NAVInvoiceReport objects, with at
        /// least one selected.
        /// </summary>
        private SimpleAction aCreateNAVInvoiceReportXML;
        private System.ComponentModel.IContainer components = null;

        public NavInvoiceReportVC()
        {
            InitializeComponent();
            RegisterActions(components);
        }
        protected override void OnActivated()
        {
            base.OnActivated();
        }
        protected override void OnViewControlsCreated()
        {
            base.OnViewControlsCreated();
        }
        protected override void OnDeactivated()
        {
            base.OnDeactivated();
        }

        private void aCreateNAVInvoiceReportXML_Execute(object sender, SimpleActionExecuteEventArgs e)
        {
            XPObjectSpace objectSpace = (XPObjectSpace)View.ObjectSpace;
            // A fresh object space loads the invoices from the database. Unsaved edits in the
            // current view's object space are not seen by the query.
            XPObjectSpace os = (XPObjectSpace)Application.CreateObjectSpace();
            // Only the first selected report object drives the export. RequireMultipleObjects
            // guarantees that at least one is selected.
            NAVInvoiceReport nave = (NAVInvoiceReport)View.SelectedObjects[0];
            // These base conditions keep only finalized, non-proforma invoices that have a
            // non-empty document number.
            string filter = " IsEditable=false and IsProforma=false and DocumentNumber!='' and IsNull(DocumentNumber)=false";
            List<object> parameters = new List<object>();
            // The number range is applied only when both ends are filled. The '?' placeholders
            // bind in the order the values are added, so the parameters list must follow the order
            // of the filter text.
            if (!string.IsNullOrEmpty(nave.DocumentNumberFrom) & !string.IsNullOrEmpty(nave.DocumentNumberTo))
            {
                // This compares strings, not numbers. A range from A100 to A200 also includes
                // A1000, because '1' sorts before '2'.
                filter += " and (DocumentNumber>=? and DocumentNumber <=?)";
                parameters.Add(nave.DocumentNumberFrom);
                parameters.Add(nave.DocumentNumberTo);
            }
            // The date range is applied every time. GetDate drops the time part, so an invoice
            // created late in the evening on ToDate is still included.
            filter += " and (GetDate(DateCreated)>=? and GetDate(DateCreated)<=?)";
            parameters.Add(nave.FromDate);
            parameters.Add(nave.ToDate);
            XPCollection<InvoiceHeader> invoices = new XPCollection<InvoiceHeader>(os.Session, CriteriaOperator.Parse(filter, parameters.ToArray()));
            // Sorting by creation time sets the order of the szamla elements in the file.
            invoices.Sorting.Add(new SortProperty("DateCreated", DevExpress.Xpo.DB.SortingDirection.Ascending));
            // The name has minute precision, so a second export in the same minute to the same
            // folder reuses the name. XmlWriter.Create then overwrites the earlier file.
            string Outputfile = string.Format("NR{0:yyyyMMddHHmm}.xml", DateTime.Now);
            // The file is written only when the selected report objects pass the Save-context
            // validation rules. Otherwise nothing is written and no message appears.
            if (Validator.RuleSet.ValidateAll(View.ObjectSpace, View.SelectedObjects, DefaultContexts.Save))
            {
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.NewLineOnAttributes = true;
            // The folder and file name are joined with a backslash. The using block closes the
            // writer and flushes the file when it ends.
            using (XmlWriter writer = XmlWriter.Create(string.Format("{0}\\{1}", nave.OutputPath, Outputfile), settings))
            {
                writer.WriteStartDocument();
                writer.WriteStartElement("szamlak", "http://schemas.nav.gov.hu/2013/szamla");
                writer.WriteElementString("export_datuma", DateTime.Now.ToString("yyyy-MM-dd"));
                // Reading Count loads the collection before the loop. The count written here
                // matches the number of szamla elements that follow.
                writer.WriteElementString("export_szla_db", invoices.Count.ToString());
                writer.WriteElementString("kezdo_ido", nave.FromDate.ToString("yyyy-MM-dd"));
                writer.WriteElementString("zaro_ido", nave.ToDate.ToString("yyyy-MM-dd"));
                // Both range bounds are written even when they were empty and the number filter
                // was skipped.
                writer.WriteElementString("kezdo_szamlaszam", nave.DocumentNumberFrom);
                writer.WriteElementString("zaro_szamlaszam", nave.DocumentNumberTo);
                foreach (InvoiceHeader inv in invoices)
                {
                    writer.WriteStartElement("szamla");
                    writer.WriteStartElement("fejlec");
                    writer.WriteElementString("szlasorszam", inv.DocumentNumber);
                    // The invoice type and, further down, the small-taxpayer flag are fixed values
                    // for every invoice.
                    writer.WriteElementString("szlatipus", "1");
                    writer.WriteElementString("szladatum", inv.DateCreated.ToString("yyyy-MM-dd"));
                    writer.WriteElementString("teljdatum", inv.DateExecution.ToString("yyyy-MM-dd"));
                    writer.WriteEndElement();
                    writer.WriteStartElement("szamlakibocsato");
                    // The issuer's tax number, name, postcode and city come from the values saved
                    // on the invoice. The street parts below are read from the issuer's current
                    // address object.
                    writer.WriteElementString("adoszam", inv.Saved_CustomersFrom_VATNumber);
                    writer.WriteElementString("kisadozo", "false");
                    writer.WriteElementString("nev", inv.Saved_CustomersFrom_Name);
                        writer.WriteStartElement("cim");
                        writer.WriteElementString("iranyitoszam", inv.Saved_CustomersFrom_Address_ZipPostal);
                        writer.WriteElementString("telepules", inv.Saved_CustomersFrom_Address_City);
                        // GetMemberValue reads the structured street name by member name. If it is
                        // null, the saved free-text street is used instead, so kozterulet_neve is
                        // written for every issuer.
                        if (inv.CustomersFrom.Address1.GetMemberValue("NameOfStreet") != null)
                        {
                            writer.WriteElementString("kozterulet_neve", inv.CustomersFrom.Address1.GetMemberValue("NameOfStreet").ToString());
                        }
                        else
                        {
                            writer.WriteElementString("kozterulet_neve", inv.Saved_CustomersFrom_Address_Street);
                        }
                        // The remaining address parts are optional. Each is written only when its
                        // member value is not null and is left out of the file otherwise.
                        if (inv.CustomersFrom.Address1.GetMemberValue("District") != null)
                        {
                            writer.WriteElementString("kerulet", inv.CustomersFrom.Address1.GetMemberValue("District").ToString());
                        }
                        if (inv.CustomersFrom.Address1.GetMemberValue("TypeOfStreet") != null)
                        {
                            writer.WriteElementString("kozterulet_jellege", inv.CustomersFrom.Address1.GetMemberValue("TypeOfStreet").ToString());
                        }
                        if (inv.CustomersFrom.Address1.GetMemberValue("NumberOfStreet") != null)
                        {
                            writer.WriteElementString("hazszam", inv.CustomersFrom.Address1.GetMemberValue("NumberOfStreet").ToString());
                        }
                        if (inv.CustomersFrom.Address1.GetMemberValue("Building") != null)
                        {
                            writer.WriteElementString("epulet", inv.CustomersFrom.Address1.GetMemberValue("Building").ToString());
                        }
                        if (inv.CustomersFrom.Address1.GetMemberValue("StairCase") != null)
                        {
                            writer.WriteElementString("lepcsohaz", inv.CustomersFrom.Address1.GetMemberValue("StairCase").ToString());
                        }
                        if (inv.CustomersFrom.Address1.GetMemberValue("Floor") != null)
                        {
                            writer.WriteElementString("szint", inv.CustomersFrom.Address1.GetMemberValue("Floor").ToString());
                        }
                        if (inv.CustomersFrom.Address1.GetMemberValue("NumberOfDoor") != null)
                        {
                            writer.WriteElementString("ajto", inv.CustomersFrom.Address1.GetMemberValue("NumberOfDoor").ToString());
                        }
                        // The three sole-trader elements are written empty for every invoice.
                        writer.WriteElementString("egyeni_vallalkozo", "");
                        writer.WriteElementString("ev_nyilv_tart_szam", "");
                        writer.WriteElementString("ev_neve", "");
                    // This closes cim. The next line closes szamlakibocsato, even though the
                    // indentation suggests otherwise.
                    writer.WriteEndElement();
                writer.WriteEndElement();
                writer.WriteStartElement("vevo");
                    // No tax number element is written for the buyer. The name, postcode and city
                    // come from the saved invoice values.
                    writer.WriteElementString("nev", inv.Saved_Customers_Name);
                        writer.WriteStartElement("cim");
                        writer.WriteElementString("iranyitoszam", inv.Saved_Customers_Address_ZipPostal);
                        writer.WriteElementString("telepules", inv.Saved_Customers_Address_City);
                        // This uses the same street fallback as the issuer, taken from the buyer's
                        // current address object.
                        if (inv.Customers.Address1.GetMemberValue("NameOfStreet") != null)
                        {
                            writer.WriteElementString("kozterulet_neve", inv.Customers.Address1.GetMemberValue("NameOfStreet").ToString());
                        }
                        else
                        {
                            writer.WriteElementString("kozterulet_neve", inv.Saved_Customers_Address_Street);
                        }
                        if (inv.Customers.Address1.GetMemberValue("District") != null)
                        {
                            writer.WriteElementString("kerulet", inv.Customers.Address1.GetMemberValue("District").ToString());
                        }
                        if (inv.Customers.Address1.GetMemberValue("TypeOfStreet") != null)
                        {
                            writer.WriteElementString("kozterulet_jellege", inv.Customers.Address1.GetMemberValue("TypeOfStreet").ToString());
                        }
                        if (inv.Customers.Address1.GetMemberValue("NumberOfStreet") != null)
                        {
                            writer.WriteElementString("hazszam", inv.Customers.Address1.GetMemberValue("NumberOfStreet").ToString());
                        }
                        if (inv.Customers.Address1.GetMemberValue("Building") != null)
                        {
                            writer.WriteElementString("epulet", inv.Customers.Address1.GetMemberValue("Building").ToString());
                        }
                        if (inv.Customers.Address1.GetMemberValue("StairCase") != null)
                        {
                            writer.WriteElementString("lepcsohaz", inv.Customers.Address1.GetMemberValue("StairCase").ToString());
                        }
                        if (inv.Customers.Address1.GetMemberValue("Floor") != null)
                        {
                            writer.WriteElementString("szint", inv.Customers.Address1.GetMemberValue("Floor").ToString());
                        }
                        if (inv.Customers.Address1.GetMemberValue("NumberOfDoor") != null)
                        {
                            writer.WriteElementString("ajto", inv.Customers.Address1.GetMemberValue("NumberOfDoor").ToString());
                        }
                    // This closes the buyer's cim. The next line closes vevo.
                    writer.WriteEndElement();
                writer.WriteEndElement();
                    // Each invoice row becomes its own item element.
                    foreach (InvoiceRows invr in inv.InvoiceRows)
                    {
                        writer.WriteStartElement("termek_szolgaltatas_tetelek");
                        writer.WriteElementString("termeknev", invr.ShortName);
                        // "F" with the invariant culture gives two decimals and a dot separator,
                        // so 3.5 is written as "3.50" regardless of the machine's locale.
                        writer.WriteElementString("menny", invr.QTT.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteElementString("mertekegys", invr.Units.ShortName);
                        writer.WriteElementString("nettoar", invr.SumPriceHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteElementString("nettoegysar", invr.ListPriceHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteElementString("adokulcs", invr.VAT.KeyValue.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        // Item VAT is derived rather than read: with a gross amount of 1270.00 and
                        // a net amount of 1000.00, it is written as "270.00".
                        writer.WriteElementString("adoertek", (invr.SumPriceBruttoHUF - invr.SumPriceHUF).ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteElementString("bruttoar", invr.SumPriceBruttoHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteEndElement();
                    }
                // The tax-exemption clause is written as false for every invoice.
                writer.WriteStartElement("zaradekok");
                writer.WriteElementString("adoment_hiv","false");
                writer.WriteEndElement();
                writer.WriteStartElement("nem_kotelezo");
                writer.WriteElementString("fiz_hatarido", inv.DatePayment.ToString("yyyy-MM-dd"));
                writer.WriteElementString("fiz_mod", inv.PaymentOption.ShortName);
                writer.WriteElementString("penznem", inv.CurrencyName.ShortName);
                writer.WriteEndElement();
                writer.WriteStartElement("osszesites");
                    // Unlike the items, the summary uses the amounts stored on each VAT row. It
                    // writes one afarovat element per VAT row.
                    foreach (InvoiceVATRows invv in inv.InvoiceVATRows)
                    {
                        writer.WriteStartElement("afarovat");
                        writer.WriteElementString("nettoar", invv.AmountNettoHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteElementString("adokulcs", invv.VAT.KeyValue.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteElementString("adoertek", invv.AmountVATHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteElementString("bruttoar", invv.AmountBruttoHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                        writer.WriteEndElement();
                    }
                    // The grand totals come from the invoice header's stored totals.
                    writer.WriteStartElement("vegosszeg");
                    writer.WriteElementString("nettoarossz", inv.TotalNettoHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                    writer.WriteElementString("afaertekossz", inv.TotalVATHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                    writer.WriteElementString("bruttoarossz", inv.TotalBruttoHUF.ToString("F", System.Globalization.CultureInfo.InvariantCulture));
                    writer.WriteEndElement();
                // This closes osszesites. The next line closes the szamla element for this
                // invoice.
                writer.WriteEndElement();
                writer.WriteEndElement();
                }
                // This closes the root szamlak element. WriteEndDocument then closes anything
                // still open.
                writer.WriteEndElement();                
                writer.WriteEndDocument();
                // The message runs inside the using block and shows the same path that was passed
                // to XmlWriter.Create.
                MessageBox.Show(
                    string.Format("A letöltés befejeződött !\nA fájl a következő helyen :\n{0}", string.Format("{0}\\{1}", nave.OutputPath, Outputfile)),
                    "Adatletöltés állapota", MessageBoxButtons.OK);
            }
            }
        }

        private void simpleAction1_Execute(object sender, SimpleActionExecuteEventArgs e)
        {
            ReportsController ReportsController1 = Frame.GetController<ReportsController>();
            ReportsController1.ShowReportDesignerAction.DoExecute();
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
        /// Setting TargetObjectType hides the action outside NAVInvoiceReport views.
        /// ActionMeaning.Accept marks it as a confirming action. The confirmation text is the
        /// action id string, so the user must confirm before Execute runs.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            aCreateNAVInvoiceReportXML = new SimpleAction(components);
            aCreateNAVInvoiceReportXML.ActionMeaning = ActionMeaning.Accept;
            aCreateNAVInvoiceReportXML.Caption = "aCreate NAVInvoice Report XML";
            aCreateNAVInvoiceReportXML.ConfirmationMessage = "aCreateNAVInvoiceReportXML";
            aCreateNAVInvoiceReportXML.Id = "aCreateNAVInvoiceReportXML";
            aCreateNAVInvoiceReportXML.TargetObjectType = typeof(NAVInvoiceReport);
            aCreateNAVInvoiceReportXML.SelectionDependencyType = SelectionDependencyType.RequireMultipleObjects;
            aCreateNAVInvoiceReportXML.ToolTip = null;
            aCreateNAVInvoiceReportXML.Execute += new SimpleActionExecuteEventHandler(aCreateNAVInvoiceReportXML_Execute);
            Actions.Add(aCreateNAVInvoiceReportXML);
        }
    }
}

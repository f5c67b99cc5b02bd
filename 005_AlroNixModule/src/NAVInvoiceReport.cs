/*
 * A non-persistent parameter object for an invoice report, holding a date range, three
 * document-number strings and an output folder. It cannot be created through New, and it is listed
 * under the Reports navigation group. NavigationItemVCC builds one in a fresh object space and
 * shows its detail view. Saving it is validated: FromDate and ToDate are required, and the
 * criteria rule needs CheckFilePath to be true, so OutputPath must name an existing directory.
 */
using System;
using DevExpress.Xpo;
using DevExpress.ExpressApp;
using DevExpress.Persistent.Base;
using DevExpress.Persistent.BaseImpl;
using DevExpress.Persistent.Validation;
namespace AlroNix.Module
{
    [DefaultClassOptions]
    [CreatableItem(false)]
    [NonPersistent]
    [NavigationItem("Reports")]
    [RuleCriteria("NAVInvoiceReport-OutputPath", DefaultContexts.Save, "CheckFilePath = true")]
    public class NAVInvoiceReport : BaseObject
    {
        public NAVInvoiceReport(Session session) : base(session) { }
        public override void AfterConstruction()
        {
            base.AfterConstruction();
        }
        private DateTime _fromDate;
        [RuleRequiredField("NAVInvoiceReport-FromDate", DefaultContexts.Save)]
        public DateTime FromDate
        {
            get { return _fromDate; }
            set
            {
                // SetPropertyValue stores the value and raises the change notification that the
                // detail view and the validation rules respond to.
                SetPropertyValue("FromDate", ref _fromDate, value);
            }
        }
        private DateTime _toDate;
        [RuleRequiredField("NAVInvoiceReport-ToDate", DefaultContexts.Save)]
        public DateTime ToDate
        {
            get { return _toDate; }
            set
            {
                SetPropertyValue("ToDate", ref _toDate, value);
            }
        }
        private string _documentNumberFrom;

        public string DocumentNumberFrom
        {
            get { return _documentNumberFrom; }
            set
            {
                SetPropertyValue("DocumentNumberFrom", ref _documentNumberFrom, value);
            }
        }

        private string _documentNumberTo;

        public string DocumentNumberTo
        {
            get { return _documentNumberTo; }
            set
            {
                SetPropertyValue("DocumentNumberTo", ref _documentNumberTo, value);
            }
        }
        private string _documentNumberBegin;

        public string DocumentNumberBegin
        {
            get { return _documentNumberBegin; }
            set
            {
                SetPropertyValue("DocumentNumberBegin", ref _documentNumberBegin, value);
            }
        }


        private string _outputPath;
        /// <summary>
        /// Allows paths of up to 900 characters.
        /// </summary>
        [Size(900)]
        public string OutputPath
        {
            get { return _outputPath; }
            set
            {
                SetPropertyValue("OutputPath", ref _outputPath, value);
            }
        }
        /// <summary>
        /// Hidden from the UI, it is read only by the class-level RuleCriteria on save.
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public bool CheckFilePath
        {
            get
            {
                // Directory.Exists returns false for a null, empty or missing path, so a blank
                // OutputPath fails the save rule.
                if (System.IO.Directory.Exists(OutputPath))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }


    }

}

// Stand-in for the vendor application framework (DevExpress.ExpressApp.Editors): the helper that
// turns the criteria text of a criteria editor into a criteria for the list's object type.
using System;
using DevExpress.Data.Filtering;

namespace DevExpress.ExpressApp.Editors
{
    public static class CriteriaEditorHelper
    {
        /// <summary>The parsed criteria; empty text gives no criteria (all objects).</summary>
        public static CriteriaOperator GetCriteriaOperator(string criteriaText, Type objectType, IObjectSpace objectSpace)
        {
            if (string.IsNullOrWhiteSpace(criteriaText)) return null;
            return CriteriaOperator.Parse(criteriaText);
        }
    }
}

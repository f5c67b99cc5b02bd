// Stand-in for the vendor framework's model node undo (DevExpress.ExpressApp.Model.Core.ModelNode.Undo):
// the model remembers each node's values and children as built from the modules (classes, views and
// the modules' model files); Undo puts a node and its subtree back to that state, dropping what was
// changed since (a user's customisation of a view). The proxy a node is seen through casts back to
// ModelNode. Written from the callers (002 ResetSettingsVC: CType(View.Model, ModelNode).Undo()).
using System.Collections.Generic;
using System.Linq;

namespace DevExpress.ExpressApp.Model.Core
{
    /// <remarks>A node is a MarshalByRefObject so that its proxy can be cast back to ModelNode (as the callers do).</remarks>
    public partial class ModelNode : System.MarshalByRefObject
    {
        private Dictionary<string, object> baselineValues;
        private List<ModelNode> baselineNodes;
        private int? baselineIndex;

        /// <summary>Remembers the current values and children of this node and its subtree as the state Undo returns to.</summary>
        internal void TakeBaseline()
        {
            baselineValues = new Dictionary<string, object>(values);
            baselineNodes = new List<ModelNode>(nodes);
            baselineIndex = Index;
            foreach (ModelNode n in nodes) n.TakeBaseline();
        }

        /// <summary>Drops the changes of this node and its subtree made since the model was built.</summary>
        public void Undo()
        {
            if (baselineValues == null) { values.Clear(); nodes.Clear(); return; }
            values.Clear();
            Index = baselineIndex;
            foreach (var kv in baselineValues) values[kv.Key] = kv.Value;
            nodes.Clear();
            nodes.AddRange(baselineNodes);
            foreach (ModelNode n in nodes.ToList()) n.Undo();
        }
    }
}

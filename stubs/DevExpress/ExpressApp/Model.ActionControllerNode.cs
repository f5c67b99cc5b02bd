// Stand-in for the vendor application framework's model (DevExpress.ExpressApp.Model): the
// controller node an action node belongs to (its Name is the controller's full type name).
namespace DevExpress.ExpressApp.Model
{
    public partial interface IModelController : IModelNode { string Name { get; } }
    public partial interface IModelAction { IModelController Controller { get; } }
}

// Stand-in for the vendor business class library (DevExpress.Persistent.Base.Security): a user
// that has roles (User implements it); the project's role checks read its Roles.
namespace DevExpress.Persistent.Base.Security
{
    public partial interface IUserWithRoles
    {
        System.Collections.IList Roles { get; }
    }
}

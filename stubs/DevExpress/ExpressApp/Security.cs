// Stand-in for the vendor application framework's security (DevExpress.ExpressApp.Security):
// standard authentication by user name and password against the stored users, and the current
// user of the running application.
using System;
using System.Linq;
using DevExpress.Data.Filtering;

namespace DevExpress.ExpressApp.Security
{
    public interface ISecurityStrategyBase
    {
        Type UserType { get; }
        object User { get; }
        object UserId { get; }
        string UserName { get; }
        void Logon(IObjectSpace objectSpace, object logonParameters);
        void Logoff();
        AuthenticationBase Authentication { get; }
    }

    public abstract class AuthenticationBase
    {
        public Type LogonParametersType { get; set; }
        public object LogonParameters { get; set; }
        public abstract object Authenticate(IObjectSpace objectSpace, Type userType, object logonParameters);
    }

    /// <summary>Finds the active user by name and checks the password.</summary>
    public class AuthenticationStandard : AuthenticationBase
    {
        public override object Authenticate(IObjectSpace objectSpace, Type userType, object logonParameters)
        {
            var p = (AuthenticationStandardLogonParameters)logonParameters;
            if (string.IsNullOrEmpty(p.UserName)) throw new AuthenticationException("", "Enter a user name.");
            var user = objectSpace.FindObject(userType, CriteriaOperator.Parse("UserName = ?", p.UserName)) as DevExpress.Persistent.Base.Security.IAuthenticationStandardUser;
            if (user == null || !user.ComparePassword(p.Password))
                throw new AuthenticationException(p.UserName, "Login failed for '" + p.UserName + "'. Make sure your user name is correct and retype the password in the correct case.");
            if (user is DevExpress.Persistent.BaseImpl.User u && !u.IsActive)
                throw new AuthenticationException(p.UserName, "The user '" + p.UserName + "' is not active.");
            return user;
        }
    }

    public class AuthenticationException : Exception
    {
        public AuthenticationException(string userName, string message) : base(message) { UserName = userName; }
        public string UserName { get; }
    }

    [DevExpress.Xpo.NonPersistent]
    public class AuthenticationStandardLogonParameters
    {
        public string UserName { get; set; }
        [System.ComponentModel.PasswordPropertyText(true)]
        public string Password { get; set; }
    }

    public class SecurityStrategyBase : System.ComponentModel.Component, ISecurityStrategyBase
    {
        public Type UserType { get; set; }
        public Type RoleType { get; set; }
        public AuthenticationBase Authentication { get; set; }
        public object User { get; private set; }
        public object UserId { get { return (User as DevExpress.Persistent.BaseImpl.BaseObject)?.Oid; } }
        public string UserName { get { return (User as DevExpress.Persistent.Base.Security.IAuthenticationStandardUser)?.UserName; } }

        public void Logon(IObjectSpace objectSpace, object logonParameters)
        {
            User = Authentication.Authenticate(objectSpace, UserType, logonParameters);
            SecuritySystem.SetInstance(this);
        }

        public void Logoff() { User = null; }
    }

    public class SecurityComplex : SecurityStrategyBase { }
    /// <summary>
    /// Adds nothing to the base in this stub: logon only authenticates the user and checks no roles
    /// or permissions, unlike the framework's complex strategy, which grants access by the
    /// permissions of the user's roles.
    /// </summary>
    public class SecurityStrategyComplex : SecurityStrategyBase { }

    public partial class EditModelPermission
    {
        public static bool AlwaysGranted { get; set; }
    }
}

namespace DevExpress.ExpressApp
{
    /// <summary>The security of the running application and its logged-on user.</summary>
    public static class SecuritySystem
    {
        public static Security.ISecurityStrategyBase Instance { get; private set; }
        internal static void SetInstance(Security.ISecurityStrategyBase security) { Instance = security; }
        public static object CurrentUser { get { return Instance?.User; } }
        public static object CurrentUserId { get { return Instance?.UserId; } }
        public static string CurrentUserName { get { return Instance?.UserName; } }
    }
}

// Stand-in for the framework's separate database update tool: loads an application assembly (the
// Windows program or a web site), creates its application class with the modules it registers,
// and brings the database up to them: the schema of every exported class, then each module's
// updaters. Usage: DBUpdater <application assembly> <connection string> [-forceUpdate]; -forceUpdate (as the
// tool's last parameter) runs the update also on a database that is up to date.
using System;
using System.Linq;
using System.Reflection;
using DevExpress.ExpressApp;

namespace DBUpdater
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            bool force = args.Length == 3 && args[2] == "-forceUpdate";
            if (args.Length != 2 && !force)
            {
                Console.Error.WriteLine("usage: DBUpdater <application assembly> <connection string> [-forceUpdate]");
                return 2;
            }
            Assembly assembly = Assembly.LoadFrom(args[0]);
            // The update runs in the program's folder, where the updaters find the data files shipped with it.
            Environment.CurrentDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(args[0]));
            Type appType = assembly.GetTypes().First(t => typeof(XafApplication).IsAssignableFrom(t) && !t.IsAbstract);
            using (var application = (XafApplication)Activator.CreateInstance(appType, true))
            {
                application.ConnectionString = args[1];
                application.Setup();
                var updater = new DatabaseUpdater(application);
                if (!force && updater.IsUpToDate())
                {
                    Console.WriteLine("The database is up to date.");
                    return 0;
                }
                updater.Update();
                Console.WriteLine("The database has been updated.");
            }
            return 0;
        }
    }
}

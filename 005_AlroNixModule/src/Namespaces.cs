// Namespaces that files of this part name with `using` although nothing of theirs is used: they are
// declared empty here so that those files compile as they are.
namespace VELTEVIK.BusinessObjects { }
namespace AlroNix.Module.Utils.Report { }

// Stand-in for the AutoCAD .NET API (AutoCAD is a CAD program that can't be had here):
// only the members that 002_FTP uses. The host program that runs plug-ins is stubs/Host.
namespace Autodesk.AutoCAD.Runtime
{
  public interface IExtensionApplication
  {
    void Initialize();
    void Terminate();
  }

  [System.AttributeUsage(System.AttributeTargets.Method)]
  public class CommandMethodAttribute : System.Attribute
  {
    public CommandMethodAttribute(string globalName) { GlobalName = globalName; }
    public string GlobalName { get; }
  }

  public class Exception : System.Exception
  {
  }
}

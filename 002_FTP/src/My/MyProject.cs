namespace FTP.My;

[global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "8.0.0.0")]
[global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
internal static class MyProject
{
    internal static MyComputer Computer { get; } = new MyComputer();
}

// Stand-in for Crownwood DotNetMagic, written from the project's callers (GLEditor): shared enums.
namespace Crownwood.DotNetMagic.Common
{
    /// <summary>Look asked for by the callers; the stand-in draws both the same way.</summary>
    public enum VisualStyle { IDE, Office2003 }

    /// <summary>Layout direction of a toolbar; the stand-in lays out horizontally only.</summary>
    public enum Direction { Horizontal }
}

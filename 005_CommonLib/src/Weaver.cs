/*
 * Declares two empty internal classes in the global namespace.
 */
using System.Reflection;

internal class Module
{
}
internal class AssemblyMarker
{
    public AssemblyMarker() { }
}

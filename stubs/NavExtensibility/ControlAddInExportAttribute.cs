// Stand-in for the NAV client's ControlAddInExportAttribute (Microsoft.Dynamics.Framework.UI.Extensibility):
// marks the class the client loads as a control add-in, under the name the page field asks for.
using System;

namespace Microsoft.Dynamics.Framework.UI.Extensibility
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = false, Inherited = false)]
    public sealed class ControlAddInExportAttribute : Attribute
    {
        public ControlAddInExportAttribute(string name)
        {
            Name = name;
        }

        /// <summary>The name the client finds the add-in by.</summary>
        public string Name { get; }
    }
}

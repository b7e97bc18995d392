// Stand-in for the NAV client's ApplicationVisibleAttribute (Microsoft.Dynamics.Framework.UI.Extensibility):
// marks the add-in members that C/AL code may call.
using System;

namespace Microsoft.Dynamics.Framework.UI.Extensibility
{
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Event, AllowMultiple = false, Inherited = false)]
    public sealed class ApplicationVisibleAttribute : Attribute
    {
        public ApplicationVisibleAttribute()
        {
        }
    }
}

// Stand-in for the NAV client's IControlAddIn and IControlAddInSite (Microsoft.Dynamics.Framework.UI.Extensibility):
// the client hands every add-in its site before it asks for the control.
namespace Microsoft.Dynamics.Framework.UI.Extensibility
{
    /// <summary>The place on a page where the client hosts an add-in.</summary>
    public interface IControlAddInSite
    {
    }

    public interface IControlAddIn
    {
        void Initialize(IControlAddInSite site);
    }
}

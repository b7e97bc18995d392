// Stand-in for the NAV client's ControlAddInEventHandler (Microsoft.Dynamics.Framework.UI.Extensibility):
// the handler of the ControlAddIn event, which the client turns into the page's OnControlAddIn trigger.
namespace Microsoft.Dynamics.Framework.UI.Extensibility
{
    public delegate void ControlAddInEventHandler(int index, string data);
}

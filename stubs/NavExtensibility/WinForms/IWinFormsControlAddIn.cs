// Stand-in for the NAV client's IWinFormsControlAddIn (Microsoft.Dynamics.Framework.UI.Extensibility.WinForms):
// an add-in that hands the client a Windows Forms control.
using System.Windows.Forms;

namespace Microsoft.Dynamics.Framework.UI.Extensibility.WinForms
{
    public interface IWinFormsControlAddIn : IControlAddIn
    {
        Control Control { get; }

        bool AllowCaptionControl { get; }
    }
}

// Stand-in for the NAV client's WinFormsControlAddInBase (Microsoft.Dynamics.Framework.UI.Extensibility.WinForms):
// the base of a Windows Forms add-in; the client reads Control, which asks the add-in's CreateControl once.
using System.Windows.Forms;

namespace Microsoft.Dynamics.Framework.UI.Extensibility.WinForms
{
    public abstract class WinFormsControlAddInBase
    {
        private Control control;

        protected WinFormsControlAddInBase()
        {
        }

        /// <summary>Creates the control the client hosts; called once, on the first read of Control.</summary>
        protected abstract Control CreateControl();

        public Control Control
        {
            get
            {
                if (control == null)
                {
                    control = CreateControl();
                }
                return control;
            }
        }
    }
}

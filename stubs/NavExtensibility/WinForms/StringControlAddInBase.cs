// Stand-in for the NAV client's StringControlAddInBase (Microsoft.Dynamics.Framework.UI.Extensibility.WinForms):
// a Windows Forms add-in bound to a text field that raises the ControlAddIn event to the page.
namespace Microsoft.Dynamics.Framework.UI.Extensibility.WinForms
{
    public abstract class StringControlAddInBase : WinFormsControlAddInBase, IValueControlAddInDefinition<string>, IEventControlAddInDefinition
    {
        private string value;

        protected StringControlAddInBase()
        {
        }

        /// <summary>The text of the page field the add-in is bound to; the client sets it.</summary>
        public virtual string Value
        {
            get { return value; }
            set { this.value = value; }
        }

        /// <summary>Whether the add-in changed Value for the client to write back; the base never does.</summary>
        public virtual bool HasValueChanged
        {
            get { return false; }
        }

        public event ControlAddInEventHandler ControlAddIn;

        /// <summary>
        /// Raises ControlAddIn on the calling thread and returns once every handler has returned,
        /// so what the page's trigger set is in place when the caller goes on.
        /// </summary>
        protected void RaiseControlAddInEvent(int index, string data)
        {
            ControlAddInEventHandler handler = ControlAddIn;
            if (handler != null)
            {
                handler(index, data);
            }
        }
    }
}

// Stand-in for the NAV client's add-in definitions (Microsoft.Dynamics.Framework.UI.Extensibility):
// IEventControlAddInDefinition, IValueControlAddInDefinition(Of T) and IStringControlAddInDefinition.
namespace Microsoft.Dynamics.Framework.UI.Extensibility
{
    /// <summary>An add-in that raises the ControlAddIn event to the page.</summary>
    public interface IEventControlAddInDefinition
    {
        event ControlAddInEventHandler ControlAddIn;
    }

    /// <summary>An add-in bound to the value of a page field.</summary>
    public interface IValueControlAddInDefinition<T>
    {
        T Value { get; set; }

        bool HasValueChanged { get; }
    }

    /// <summary>An add-in bound to a text field that also raises events.</summary>
    public interface IStringControlAddInDefinition : IValueControlAddInDefinition<string>, IEventControlAddInDefinition
    {
    }
}

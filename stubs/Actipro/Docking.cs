// Compile-level stand-in for Actipro's WPF docking controls (ActiproSoftware.Windows.Controls.Docking), which no registry serves: only the types and members the editor's dock site uses. It docks, splits and draws nothing of its own: members return defaults.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/docking", "ActiproSoftware.Windows.Controls.Docking")]

namespace ActiproSoftware.Windows.Controls.Docking
{
    /// <summary>
    /// DockSite never raises WindowClosed, and DockingWindowEventArgs.Window always gives null,
    /// unlike Actipro's DockSite, which raises the event with the window that closed.
    /// </summary>
    public class DockSite : ContentControl
    {
        public event EventHandler<DockingWindowEventArgs> WindowClosed;
    }

    public class DockingWindowEventArgs : RoutedEventArgs
    {
        public ContentControl Window { get { return null; } }
    }

    [ContentProperty("Children")]
    public class SplitContainer : Control
    {
        public Orientation Orientation { get; set; }
        public System.Collections.ObjectModel.Collection<FrameworkElement> Children { get; } = new System.Collections.ObjectModel.Collection<FrameworkElement>();
        public void ResizeSlots(params double[] slotSizes) { }
    }

    public class Workspace : ContentControl
    {
    }

    public class TabbedMdiHost : ContentControl
    {
    }

    public class TabbedMdiContainer : ItemsControl
    {
    }

    public class ToolWindowContainer : ItemsControl
    {
        public void Dock() { }
    }

    public class ToolWindow : ContentControl
    {
        public string Title { get; set; }
        public void Dock() { }
        public void Activate() { }
        public void Close() { }
    }

    public class DocumentWindow : ContentControl
    {
        public string Title { get; set; }
        public string Description { get; set; }
        public bool IsSelected { get { return false; } }
        public bool IsReadOnly { get; set; }
        public void Activate() { }
        public void Close() { }
    }
}

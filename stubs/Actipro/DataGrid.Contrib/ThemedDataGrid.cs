// Compile-level stand-in for Actipro's ThemedDataGrid (ActiproSoftware.Windows.Controls.DataGrid, assembly ActiproSoftware.DataGrid.Contrib.Wpf), which no registry serves: the WPF DataGrid under Actipro's name, with nothing of its own.
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/datagrid", "ActiproSoftware.Windows.Controls.DataGrid")]

namespace ActiproSoftware.Windows.Controls.DataGrid
{
    public class ThemedDataGrid : System.Windows.Controls.DataGrid
    {
    }
}

// Compile-level stand-in for Actipro's WPF property grid (ActiproSoftware.Windows.Controls.PropertyGrid, .Primitives, .Editors), which no registry serves: only the types and members the editor uses. It lists, edits and draws nothing of its own: members return defaults.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using ActiproSoftware.Windows.Controls.PropertyGrid.Primitives;

[assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/propertygrid", "ActiproSoftware.Windows.Controls.PropertyGrid")]

namespace ActiproSoftware.Windows.Controls.PropertyGrid
{
    /// <summary>
    /// Each enum here has a single member. SelectedObject, DataFactory and IsCategorized are real
    /// dependency properties, so values bound to them are stored. Refresh does nothing, though, and
    /// no data factory is ever asked for accessors, so no rows are built, unlike Actipro's grid.
    /// </summary>
    public enum PropertyGridSortMode
    {
        None
    }

    public enum PropertyGridRowShowMode
    {
        AllSelected
    }

    public class PropertyGrid : Control
    {
        public static readonly RoutedCommand ShowPropertyDialogCommand = new RoutedCommand();
        public static readonly DependencyProperty IsCategorizedProperty = DependencyProperty.Register("IsCategorized", typeof(bool), typeof(PropertyGrid));
        public static readonly DependencyProperty SelectedObjectProperty = DependencyProperty.Register("SelectedObject", typeof(object), typeof(PropertyGrid));
        public static readonly DependencyProperty DataFactoryProperty = DependencyProperty.Register("DataFactory", typeof(IDataFactory), typeof(PropertyGrid));

        public bool IsCategorized
        {
            get { return (bool)GetValue(IsCategorizedProperty); }
            set { SetValue(IsCategorizedProperty, value); }
        }

        public object SelectedObject
        {
            get { return GetValue(SelectedObjectProperty); }
            set { SetValue(SelectedObjectProperty, value); }
        }

        public IDataFactory DataFactory
        {
            get { return (IDataFactory)GetValue(DataFactoryProperty); }
            set { SetValue(DataFactoryProperty, value); }
        }

        public bool CreateRowDefinitionsOnRefresh { get; set; }
        public bool CreateColumnDefinitionsOnRefresh { get; set; }
        public bool IsCategorizedAvailable { get; set; }
        public bool ClearSelectionOnLostFocus { get; set; }
        public bool ShowPropertyDialogButton { get; set; }
        public bool ShowRowToolTips { get; set; }
        public bool ShowPropertyGroupHeader { get; set; }
        public bool IsCategorizedVisible { get; set; }
        public PropertyGridSortMode SortBy { get; set; }
        public PropertyGridRowShowMode RowShowMode { get; set; }
        public SelectionMode SelectionMode { get; set; }

        public void Refresh() { }
    }

    public class PropertyGridPropertyItem : FrameworkElement, IDataAccessor
    {
        public virtual object Value { get; set; }
        /// <summary>
        /// Does nothing in this stub, unlike Actipro's item, whose Reset restores the property's
        /// default value.
        /// </summary>
        public virtual void Reset() { }
        public bool CanReset { get; set; }
        public bool IsModified { get; set; }
        public string DisplayName { get; set; }
        public Type ValueType { get; set; }
        public bool IsReadOnly { get; set; }
        public IEnumerable StandardValues { get; set; }
        public DataTemplate ValueTemplate { get; set; }
        public object DefaultValue { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls.PropertyGrid.Primitives
{
    public interface IDataAccessor
    {
    }

    public class DataFactoryOptions
    {
    }

    public interface IDataFactory
    {
        IList<IDataAccessor> GetDataAccessors(object[] values, DataFactoryOptions options);
    }

    public class CategoryDataAccessor : IDataAccessor
    {
        public CategoryDataAccessor(string displayName) { DisplayName = displayName; }
        public string DisplayName { get; }
        public IList<IDataAccessor> Accessors { get; } = new List<IDataAccessor>();
    }

    public class PropertyGridDataAccessorItem : FrameworkElement
    {
    }
}

namespace ActiproSoftware.Windows.Controls.PropertyGrid.Editors
{
    public static class BuiltinEditors
    {
        /// <summary>
        /// Gives null in this stub, unlike Actipro's BuiltinEditors, which returns a resource key
        /// for the dialog text box template.
        /// </summary>
        public static object DialogTextBoxValueTemplateKey { get { return null; } }
    }
}

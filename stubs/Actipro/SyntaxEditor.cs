// Compile-level stand-in for Actipro's WPF SyntaxEditor control and its view/indicator/margin/highlighting types (ActiproSoftware.Windows.Controls.SyntaxEditor, .Indicators, .Margins, .Highlighting, .EditActions, .Implementation, .Primitives), which no registry serves; it draws and computes nothing: members return defaults.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;

[assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/syntaxeditor", "ActiproSoftware.Windows.Controls.SyntaxEditor")]
[assembly: XmlnsDefinition("http://schemas.actiprosoftware.com/winfx/xaml/syntaxeditor", "ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives")]

namespace ActiproSoftware.Windows.Controls.SyntaxEditor
{
    /// <summary>
    /// SyntaxEditor declares each of its events but never raises any of them. ActiveView, Caret,
    /// IntelliPrompt and HitTest give null, so code that reaches a view, caret or session through
    /// them meets null here, where Actipro's control supplies live objects.
    /// </summary>
    public class SyntaxEditor : Control
    {
        public SyntaxEditor() { }
        public IEditorView ActiveView { get { return null; } }
        public IHitTestResult HitTest(Point location) { return null; }
        public bool IsIndicatorMarginVisible { get; set; }
        public IEditorDocument Document { get; set; }
        public Duration ZoomAnimationDuration { get; set; }
        public static readonly DependencyProperty ZoomLevelProperty = DependencyProperty.Register("ZoomLevel", typeof(double), typeof(SyntaxEditor));
        public double ZoomLevel
        {
            get { return (double)GetValue(ZoomLevelProperty); }
            set { SetValue(ZoomLevelProperty, value); }
        }
        /// <summary>
        /// A plain stored string in this stub that is unrelated to Document, unlike Actipro's
        /// SyntaxEditor.Text, which reads and replaces the document's text.
        /// </summary>
        public string Text { get; set; }
        public IIntelliPromptManager IntelliPrompt { get { return null; } }
        public ICaret Caret { get { return null; } }
        /// <summary>
        /// Shows nothing in this stub, unlike Actipro's method, which opens a print dialog.
        /// </summary>
        public void ShowPrintDialog() { }
        public event EventHandler<EditorViewSelectionEventArgs> ViewSelectionChanged;
        public event EventHandler<EditorSnapshotChangedEventArgs> DocumentTextChanged;
        public event EventHandler<EditorSnapshotChangingEventArgs> DocumentTextChanging;
        public event EventHandler<PasteDragDropEventArgs> PasteDragDrop;
        public event RoutedEventHandler UserInterfaceUpdate;
        public event RoutedEventHandler DocumentParseDataChanged;
    }

    public interface IEditorDocument : ITextDocument
    {
        bool IsModified { get; set; }
        bool IsReadOnly { get; set; }
        ActiproSoftware.Text.Parsing.IParseData ParseData { get; set; }
        void QueueParseRequest();
        Indicators.IIndicatorManager IndicatorManager { get; }
        Outlining.IOutliningManager OutliningManager { get; }
    }

    public interface IIntelliPromptManager
    {
        System.Collections.Generic.ICollection<object> Sessions { get; }
    }

    public interface ICaret
    {
        TextPosition Position { get; }
        int Offset { get; set; }
    }

    public interface IEditorView
    {
        SyntaxEditor SyntaxEditor { get; }
        ITextSnapshot CurrentSnapshot { get; }
        ITextViewSelection Selection { get; }
        IEditorViewScroller Scroller { get; }
        ITextViewLine CurrentViewLine { get; }
        IEditorViewIntelliPrompt IntelliPrompt { get; }
        string SelectedText { get; }
    }

    public interface ITextViewLine
    {
        TextPosition StartPosition { get; }
    }

    public interface IEditorViewIntelliPrompt
    {
        void RequestInsertSnippetSession();
    }

    public interface ITextViewSelection
    {
        int StartOffset { get; }
        int EndOffset { get; }
        TextSnapshotRange SnapshotRange { get; }
        TextPosition CaretPosition { get; set; }
        TextPosition StartPosition { get; set; }
        TextSnapshotOffset EndSnapshotOffset { get; }
    }

    public static class EditorCommands
    {
        public static readonly RoutedCommand Undo = new RoutedCommand();
        public static readonly RoutedCommand Redo = new RoutedCommand();
        public static readonly RoutedCommand CutToClipboard = new RoutedCommand();
        public static readonly RoutedCommand CopyToClipboard = new RoutedCommand();
        public static readonly RoutedCommand PasteFromClipboard = new RoutedCommand();
        public static readonly RoutedCommand Delete = new RoutedCommand();
        public static readonly RoutedCommand SelectAll = new RoutedCommand();
    }

    public class EditActionCommand : RoutedCommand
    {
        /// <summary>
        /// Null in this stub, unlike Actipro's EditActionCommand, which returns the edit action the
        /// command runs.
        /// </summary>
        public EditActions.IEditAction Action { get { return null; } }
    }

    public interface IEditorViewScroller
    {
        void ScrollLineToVisibleMiddle();
    }

    public interface IHitTestResult
    {
        HitTestResultType Type { get; }
        IEditorView View { get; }
        Margins.IEditorViewMargin ViewMargin { get; }
        int Offset { get; }
        TextPosition Position { get; }
    }

    public enum HitTestResultType
    {
        ViewMargin,
        ViewTextAreaOverCharacter
    }

    public interface IIndentProvider
    {
        IndentMode Mode { get; }
        int GetIndentAmount(TextSnapshotOffset snapshotOffset, int defaultAmount);
    }

    public enum IndentMode
    {
        Smart
    }

    public class EditorSnapshotChangedEventArgs : RoutedEventArgs
    {
        public string TypedText { get { return null; } }
    }

    public class EditorSnapshotChangingEventArgs : RoutedEventArgs
    {
        public bool Cancel { get; set; }
    }

    public enum PasteDragDropAction
    {
        Paste
    }

    public class PasteDragDropEventArgs : RoutedEventArgs
    {
        public PasteDragDropAction Action { get { return default(PasteDragDropAction); } }
        public IEditorView View { get { return null; } }
        public string Text { get; set; }
    }

    public class EditorViewSelectionEventArgs : RoutedEventArgs
    {
        public IEditorView View { get { return null; } }
    }

    public interface IEditorDocumentTextChangeEventSink
    {
        void NotifyDocumentTextChanged(SyntaxEditor editor, EditorSnapshotChangedEventArgs e);
        void NotifyDocumentTextChanging(SyntaxEditor editor, EditorSnapshotChangingEventArgs e);
    }

    public interface IEditorViewSelectionChangeEventSink
    {
        void NotifySelectionChanged(IEditorView view, EditorViewSelectionEventArgs e);
    }

    public interface IEditorViewMouseInputEventSink
    {
        void NotifyMouseDown(IEditorView view, MouseButtonEventArgs e);
        void NotifyMouseUp(IEditorView view, MouseButtonEventArgs e);
        void NotifyMouseEnter(IEditorView view, MouseEventArgs e);
        void NotifyMouseLeave(IEditorView view, MouseEventArgs e);
        void NotifyMouseMove(IEditorView view, MouseEventArgs e);
        void NotifyMouseHover(IEditorView view, RoutedEventArgs e);
        void NotifyMouseWheel(IEditorView view, MouseWheelEventArgs e);
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Indicators
{
    public interface IIndicatorManager
    {
        IBookmarkIndicatorManager Bookmarks { get; }
        IBreakpointIndicatorManager Breakpoints { get; }
    }

    public interface IBookmarkIndicatorManager
    {
        TagVersionRange<BookmarkIndicatorTag> Add(ITextSnapshotLine line);
        TagVersionRange<BookmarkIndicatorTag> Add(ITextSnapshotLine line, BookmarkIndicatorTag tag);
        TagVersionRange<BookmarkIndicatorTag> FindNext(ITextSnapshotLine line, ITagSearchOptions<BookmarkIndicatorTag> options);
        void Clear();
    }

    public interface IBreakpointIndicatorManager
    {
        TagVersionRange<BreakpointIndicatorTag> Add(TextSnapshotRange snapshotRange);
        void Clear();
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Margins
{
    public interface IEditorViewMargin : ActiproSoftware.Text.Utility.IKeyedObject
    {
    }

    public static class EditorViewMarginKeys
    {
        public const string Indicator = "Indicator";
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting
{
    public interface IHighlightingStyle
    {
    }

    public interface IHighlightingStyleRegistry
    {
        void Register(IClassificationType classificationType, IHighlightingStyle style);
    }

    public sealed class AmbientHighlightingStyleRegistry
    {
        /// <summary>
        /// Null in this stub, unlike Actipro's ambient registry singleton, so calling Register on
        /// it throws a NullReferenceException here.
        /// </summary>
        public static IHighlightingStyleRegistry Instance { get { return null; } }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Highlighting.Implementation
{
    public class HighlightingStyle : IHighlightingStyle
    {
        /// <summary>
        /// The foreground color is ignored in this stub, unlike Actipro's HighlightingStyle, which
        /// keeps it as the style's foreground.
        /// </summary>
        public HighlightingStyle(System.Windows.Media.Color? foreground) { }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.EditActions
{
    public interface IEditAction
    {
    }

    public class IncrementalSearchAction : IEditAction
    {
    }

    public class ReverseIncrementalSearchAction : IEditAction
    {
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Implementation
{
    public class EditorSearchOptions
    {
        public EditorSearchOptions() { }
        public string FindText { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Primitives
{
    public enum EditorSearchMode
    {
        Find,
        Replace,
        Search
    }

    public class NavigableSymbolSelector : Control
    {
        public static readonly DependencyProperty SyntaxEditorProperty = DependencyProperty.Register("SyntaxEditor", typeof(SyntaxEditor), typeof(NavigableSymbolSelector));
        public SyntaxEditor SyntaxEditor
        {
            get { return (SyntaxEditor)GetValue(SyntaxEditorProperty); }
            set { SetValue(SyntaxEditorProperty, value); }
        }
    }

    public class EditorSearchView : Control
    {
        public static readonly DependencyProperty SyntaxEditorProperty = DependencyProperty.Register("SyntaxEditor", typeof(SyntaxEditor), typeof(EditorSearchView));
        public static readonly DependencyProperty SearchOptionsProperty = DependencyProperty.Register("SearchOptions", typeof(Implementation.EditorSearchOptions), typeof(EditorSearchView));
        public SyntaxEditor SyntaxEditor
        {
            get { return (SyntaxEditor)GetValue(SyntaxEditorProperty); }
            set { SetValue(SyntaxEditorProperty, value); }
        }
        public bool IsReplaceVisible { get; set; }
        public Implementation.EditorSearchOptions SearchOptions
        {
            get { return (Implementation.EditorSearchOptions)GetValue(SearchOptionsProperty); }
            set { SetValue(SearchOptionsProperty, value); }
        }
    }
}

// Compile-level stand-in for Actipro's WPF SyntaxEditor control and its view/indicator types (ActiproSoftware.Windows.Controls.SyntaxEditor, .Indicators), which no registry serves; it draws and computes nothing: members return defaults.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Tagging;
using ActiproSoftware.Text.Tagging.Implementation;

namespace ActiproSoftware.Windows.Controls.SyntaxEditor
{
    public class SyntaxEditor : Control
    {
        public SyntaxEditor() { }
        public IEditorView ActiveView { get { return null; } }
        public IHitTestResult HitTest(Point location) { return null; }
    }

    public interface IEditorView
    {
        SyntaxEditor SyntaxEditor { get; }
        ITextSnapshot CurrentSnapshot { get; }
        ITextViewSelection Selection { get; }
        IEditorViewScroller Scroller { get; }
    }

    public interface ITextViewSelection
    {
        int StartOffset { get; }
        int EndOffset { get; }
        TextSnapshotRange SnapshotRange { get; }
        TextPosition CaretPosition { get; set; }
    }

    public interface IEditorViewScroller
    {
        void ScrollToCaret();
        void ScrollLineToVisibleMiddle();
    }

    public interface IHitTestResult
    {
        HitTestResultType Type { get; }
        int Offset { get; }
        TextPosition Position { get; }
    }

    public enum HitTestResultType
    {
        Unknown,
        ViewMargin,
        ViewTextArea,
        ViewTextAreaOverCharacter
    }

    public interface IIndentProvider
    {
        IndentMode Mode { get; }
        int GetIndentAmount(TextSnapshotOffset snapshotOffset, int defaultAmount);
    }

    public enum IndentMode
    {
        None,
        Block,
        Smart
    }

    public class EditorSnapshotChangedEventArgs : RoutedEventArgs
    {
        public ITextSnapshot NewSnapshot { get { return null; } }
        public string TypedText { get { return null; } }
    }

    public class EditorSnapshotChangingEventArgs : RoutedEventArgs
    {
        public ITextSnapshot OldSnapshot { get { return null; } }
    }

    public enum PasteDragDropAction
    {
        Paste,
        DragDrop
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

    // The code names the pre-v24 mouse sink; the stand-in follows the code.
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
        void Clear();
    }
}

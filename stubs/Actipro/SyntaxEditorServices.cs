// Compile-level stand-in for Actipro's SyntaxEditor IntelliPrompt (code snippets included) and outlining types (ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt, .Outlining and their .Implementation), which no registry serves; it shows, outlines and computes nothing: members return defaults.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using ActiproSoftware.Text;
using ActiproSoftware.Text.Utility;

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt
{
    /// <summary>
    /// The content providers drop their text and their GetContent returns null, and the sessions
    /// open nothing. CodeSnippetSerializer.LoadFromFile reads no file and returns null rather than
    /// the loaded snippets, so iterating its result throws a NullReferenceException.
    /// </summary>
    public interface IContentProvider
    {
        object GetContent();
    }

    public interface IParameterizedContentProvider : IContentProvider
    {
        int? ParameterIndex { get; set; }
    }

    public interface ISignatureItem
    {
        IContentProvider ContentProvider { get; }
    }

    public interface IParameterInfoProvider
    {
        bool RequestSession(IEditorView view);
    }

    public interface INavigableRequestContext
    {
    }

    public interface INavigableSymbol
    {
        IContentProvider ContentProvider { get; }
        TextSnapshotOffset? NavigationSnapshotOffset { get; }
        TextSnapshotRange SnapshotRange { get; }
    }

    public interface INavigableSymbolSet
    {
    }

    public interface INavigableSymbolProvider
    {
        INavigableSymbolSet GetSymbols(INavigableRequestContext context, TextSnapshotOffset snapshotOffset, INavigableSymbol parentSymbol);
    }

    public interface ICodeSnippetMetadata
    {
    }

    public interface ICodeSnippet : ICodeSnippetMetadata
    {
    }

    public interface ICodeSnippetFolder
    {
    }

    public interface ICodeSnippetProvider
    {
        ICodeSnippetFolder RootFolder { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt.Implementation
{
    public enum CommonImage
    {
        Keyword,
        ClassPublic,
        EnumerationItemPublic,
        EventPublic,
        FieldPublic,
        FieldPrivate,
        MethodPublic,
        MethodPrivate,
        PropertyPublic,
        StructurePublic
    }

    public class PlainTextContentProvider : IContentProvider
    {
        public PlainTextContentProvider(string text) { }
        public object GetContent() { return null; }
    }

    public class HtmlContentProvider : IContentProvider
    {
        public HtmlContentProvider(string htmlSnippet) { }
        public object GetContent() { return null; }
    }

    public class SignatureItem : ISignatureItem
    {
        public SignatureItem(IContentProvider contentProvider, object tag)
        {
            ContentProvider = contentProvider;
            Tag = tag;
        }
        public IContentProvider ContentProvider { get; }
        public object Tag { get; }
    }

    public class ParameterInfoSession
    {
        public ParameterInfoSession() { }
        public Collection<ISignatureItem> Signatures { get; } = new Collection<ISignatureItem>();
        public void Open(IEditorView view, TextRange snapshotRange) { }
        public void Close(bool cancelled) { }
    }

    public abstract class ParameterInfoProviderBase : IParameterInfoProvider
    {
        protected ParameterInfoProviderBase() { }
        public abstract bool RequestSession(IEditorView view);
    }

    public class QuickInfoSession
    {
        public QuickInfoSession() { }
        public object Context { get; set; }
        public object Content { get; set; }
        public void Open(IEditorView view, TextRange snapshotRange) { }
    }

    public abstract class QuickInfoProviderBase
    {
        protected QuickInfoProviderBase() { }
        protected abstract IEnumerable<System.Type> ContextTypes { get; }
        public virtual object GetContext(IHitTestResult hitTestResult) { return null; }
        public abstract object GetContext(IEditorView view, int offset);
        protected abstract bool RequestSession(IEditorView view, object context);
    }

    public class NavigableSymbol : INavigableSymbol
    {
        public NavigableSymbol() { }
        public IContentProvider ContentProvider { get; set; }
        public TextSnapshotOffset? NavigationSnapshotOffset { get; set; }
        public TextSnapshotRange SnapshotRange { get; set; }
    }

    public class NavigableSymbolSet : INavigableSymbolSet
    {
        /// <summary>
        /// The symbols passed in are discarded, unlike Actipro's set, which holds them.
        /// </summary>
        public NavigableSymbolSet(IEnumerable<INavigableSymbol> symbols) { }
    }

    public class CodeSnippetFolder : ICodeSnippetFolder
    {
        public CodeSnippetFolder(string name) { }
        /// <summary>
        /// Null in this stub, unlike Actipro's folder, which returns its item list, so adding
        /// snippets to it throws here.
        /// </summary>
        public IList<ICodeSnippetMetadata> Items { get { return null; } }
    }

    public class CodeSnippetSerializer
    {
        public CodeSnippetSerializer() { }
        public IEnumerable<ICodeSnippet> LoadFromFile(string path) { return null; }
    }

    public class CodeSnippetProvider : ICodeSnippetProvider
    {
        public CodeSnippetProvider() { }
        public ICodeSnippetFolder RootFolder { get; set; }
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining
{
    public interface IOutliningManager
    {
        void CollapseToDefinitions();
        void ExpandAllOutlining();
    }

    public interface IOutliner
    {
        AutomaticOutliningUpdateTrigger UpdateTrigger { get; }
        IOutliningSource GetOutliningSource(ITextSnapshot snapshot);
    }

    public enum AutomaticOutliningUpdateTrigger
    {
        ParseDataChanged
    }

    public interface IOutliningSource
    {
    }

    public interface IOutliningNodeDefinition : IKeyedObject
    {
    }
}

namespace ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.Implementation
{
    public class OutliningNodeDefinition : IOutliningNodeDefinition
    {
        public OutliningNodeDefinition(string key) { Key = key; }
        public string Key { get; }
        public bool IsImplementation { get; set; }
    }

    public abstract class RangeOutliningSourceBase : IOutliningSource
    {
        protected RangeOutliningSourceBase(ITextSnapshot snapshot) { }
        /// <summary>
        /// Records nothing in this stub, unlike Actipro's base, which adds an outlining node over
        /// the range.
        /// </summary>
        public virtual void AddNode(TextRange textRange, IOutliningNodeDefinition definition) { }
    }
}

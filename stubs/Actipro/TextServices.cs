// Compile-level stand-in for Actipro's language services (ActiproSoftware.Text.Parsing, .Lexing, .Analysis, .Tagging and their .Implementation), which no registry serves; it parses, lexes, matches and tags nothing: members return defaults.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using ActiproSoftware.Text.Utility;
using ActiproSoftware.Windows.Controls.SyntaxEditor.IntelliPrompt;

namespace ActiproSoftware.Text.Parsing
{
    /// <summary>
    /// ThreadedParseRequestDispatcher starts no worker threads, and nothing here calls a parser,
    /// lexer or tagger. Assigning it to AmbientParseRequestDispatcherProvider.Dispatcher therefore
    /// only stores the object.
    /// </summary>
    public interface IParseData
    {
    }

    public interface IParseError
    {
        ParseErrorLevel Level { get; }
        string Description { get; }
        TextRange TextRange { get; }
    }

    public enum ParseErrorLevel
    {
        Error
    }

    public interface IParseErrorProvider
    {
        IEnumerable<IParseError> Errors { get; }
    }

    public interface IParseRequest
    {
        ITextSnapshot Snapshot { get; }
    }

    public interface IParser : IKeyedObject
    {
        IParseData Parse(IParseRequest request);
    }

    public interface IParseRequestDispatcher
    {
    }

    public static class AmbientParseRequestDispatcherProvider
    {
        public static IParseRequestDispatcher Dispatcher { get; set; }
    }
}

namespace ActiproSoftware.Text.Parsing.Implementation
{
    public class ParseError : IParseError
    {
        public ParseError(ParseErrorLevel level, string description, TextRange textRange)
        {
            Level = level;
            Description = description;
            TextRange = textRange;
        }
        public ParseErrorLevel Level { get; }
        public string Description { get; }
        public TextRange TextRange { get; }
    }

    public class ThreadedParseRequestDispatcher : IParseRequestDispatcher
    {
    }

    public abstract class ParserBase : IParser
    {
        protected ParserBase(string key) { Key = key; }
        public string Key { get; }
        public abstract IParseData Parse(IParseRequest request);
    }
}

namespace ActiproSoftware.Text.Lexing
{
    public interface ILexer : IKeyedObject
    {
        ITokenIdProvider TokenIdProvider { get; }
        TextRange Parse(TextSnapshotRange snapshotRange, ILexerTarget parseTarget);
    }

    public interface ILexerTarget
    {
        ILexerContext OnPreParse(ref int startOffset);
        bool OnTokenParsed(IToken token, ILexicalScopeStateNode lexicalScopeStateNode);
        void OnPostParse(int endOffset);
    }

    public interface ILexerContext
    {
    }

    public interface IToken
    {
        int Id { get; }
        string Key { get; }
    }

    public interface ITokenIdProvider
    {
    }

    public interface ILexicalScope
    {
    }

    public interface ILexicalState
    {
        int Id { get; }
        string Key { get; }
    }

    public interface ILexicalScopeStateNode
    {
        ILexicalScope LexicalScope { get; }
        ILexicalState LexicalState { get; }
        ILexicalScopeStateNode Parent { get; }
    }
}

namespace ActiproSoftware.Text.Lexing.Implementation
{
    public abstract class LexicalStateIdProviderBase
    {
        protected LexicalStateIdProviderBase() { }
        public abstract int MinId { get; }
        public abstract int MaxId { get; }
        public abstract bool ContainsId(int id);
        public abstract string GetDescription(int id);
        public abstract string GetKey(int id);
    }

    public abstract class TokenBase : IToken
    {
        /// <summary>
        /// All four arguments are discarded, unlike Actipro's TokenBase, which keeps them as the
        /// token's offset, length and start and end positions.
        /// </summary>
        protected TokenBase(int startOffset, int length, TextPosition startPosition, TextPosition endPosition) { }
        public abstract int Id { get; }
        public abstract string Key { get; }
    }

    public abstract class LexicalStateBase : ILexicalState
    {
        protected LexicalStateBase(int id, string key)
        {
            Id = id;
            Key = key;
        }
        public int Id { get; }
        public string Key { get; }
    }
}

namespace ActiproSoftware.Text.Analysis
{
    public interface IStructureMatchResult
    {
        bool IsSource { get; }
        TextSnapshotRange SnapshotRange { get; }
    }

    public interface IStructureMatchResultCollection : IList<IStructureMatchResult>
    {
    }

    public interface IStructureMatchResultSet
    {
    }

    public interface IStructureMatchOptions
    {
    }

    public interface IStructureMatcher
    {
        IStructureMatchResultSet Match(TextSnapshotOffset snapshotOffset, IStructureMatchOptions options);
    }
}

namespace ActiproSoftware.Text.Analysis.Implementation
{
    public class StructureMatchResultCollection : Collection<IStructureMatchResult>, IStructureMatchResultCollection
    {
        public StructureMatchResultCollection() { }
    }

    public class StructureMatchResult : IStructureMatchResult
    {
        public StructureMatchResult(TextSnapshotRange snapshotRange) { SnapshotRange = snapshotRange; }
        public bool IsSource { get; set; }
        public TextSnapshotRange SnapshotRange { get; set; }
    }

    public class StructureMatchResultSet : IStructureMatchResultSet
    {
        /// <summary>
        /// The results are discarded, unlike Actipro's set, which holds them.
        /// </summary>
        public StructureMatchResultSet(IStructureMatchResultCollection results) { }
    }
}

namespace ActiproSoftware.Text.Tagging
{
    public interface ITag
    {
    }

    public interface ITagSearchOptions<T> where T : ITag
    {
    }

    public interface ICodeDocumentTaggerProvider
    {
    }

    public class TagVersionRange<T> where T : ITag
    {
        /// <summary>
        /// Tag is default(T) and VersionRange is null in this stub, unlike Actipro's range, which
        /// carries the tag and its tracked version range.
        /// </summary>
        public T Tag { get { return default(T); } }
        public ITextVersionRange VersionRange { get { return null; } }
    }
}

namespace ActiproSoftware.Text.Tagging.Implementation
{
    public class TokenTagger
    {
        public TokenTagger(ICodeDocument document) { }
        public virtual IClassificationType ClassifyToken(ActiproSoftware.Text.Lexing.IToken token) { return null; }
    }

    public class TokenTaggerProvider<TTagger> : ICodeDocumentTaggerProvider where TTagger : class
    {
        public TokenTaggerProvider() { }
    }

    public class TextViewTaggerProvider<TTagger> where TTagger : class
    {
        public TextViewTaggerProvider(object singletonKey) { }
    }

    public class DelimiterHighlightTagger
    {
        public DelimiterHighlightTagger(ActiproSoftware.Windows.Controls.SyntaxEditor.IEditorView view) { }
    }

    public class BreakpointIndicatorTag : ITag
    {
        public BreakpointIndicatorTag() { }
    }

    public class BookmarkIndicatorTag : ITag
    {
        public BookmarkIndicatorTag() { }
        public IContentProvider ContentProvider { get; set; }
    }

    public class TagSearchOptions<T> : ITagSearchOptions<T> where T : ITag
    {
        public TagSearchOptions() { }
        public bool CanWrap { get; set; }
        public bool SearchUp { get; set; }
    }
}

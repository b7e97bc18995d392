// Compile-level stand-in for Actipro's text model (ActiproSoftware.Text, .Utility, .Implementation), which no registry serves; it holds no text, draws and computes nothing: members return defaults.
using System;
using System.Collections.Generic;
using ActiproSoftware.Text.Parsing;
using ActiproSoftware.Windows.Controls.SyntaxEditor.Indicators;

namespace ActiproSoftware.Text.Utility
{
    /// <summary>
    /// EditorDocument holds no text: CurrentSnapshot, IndicatorManager and OutliningManager are
    /// null. IsModifiedChanged is never raised, even when IsModified is set, unlike Actipro's
    /// document.
    /// </summary>
    public interface IKeyedObject
    {
        string Key { get; }
    }
}

namespace ActiproSoftware.Text
{
    public interface ISyntaxLanguage : Utility.IKeyedObject
    {
        T GetService<T>();
    }

    public interface ITextDocument
    {
        ITextSnapshot CurrentSnapshot { get; }
    }

    public interface ICodeDocument : ITextDocument
    {
    }

    public interface IClassificationType : Utility.IKeyedObject
    {
    }

    public static class ClassificationTypes
    {
        public static IClassificationType Comment { get { return null; } }
        public static IClassificationType Identifier { get { return null; } }
        public static IClassificationType Keyword { get { return null; } }
        public static IClassificationType Number { get { return null; } }
        public static IClassificationType Operator { get { return null; } }
        public static IClassificationType String { get { return null; } }
    }

    public interface ITextSnapshot
    {
        ITextDocument Document { get; }
        int Length { get; }
        ITextSnapshotLineCollection Lines { get; }
        string GetText(LineTerminator lineTerminator);
        ITextSnapshotReader GetReader(int offset);
        ITextChange CreateTextChange(ITextChangeType type, ITextChangeOptions options);
        TextPosition OffsetToPosition(int offset);
        int PositionToOffset(TextPosition position);
        ITextVersion Version { get; }
    }

    public interface ITextVersion
    {
        int Number { get; }
    }

    public interface ITextVersionRange
    {
        TextSnapshotRange Translate(ITextSnapshot snapshot);
    }

    public interface ITextSnapshotLineCollection : IEnumerable<ITextSnapshotLine>
    {
        ITextSnapshotLine this[int index] { get; }
        int Count { get; }
    }

    public interface ITextSnapshotLine
    {
        int Index { get; }
        int StartOffset { get; }
        int EndOffset { get; }
        int FirstNonWhitespaceCharacterOffset { get; }
        TextSnapshotRange SnapshotRange { get; }
        string Text { get; }
    }

    public interface ITextSnapshotReader
    {
        ITextSnapshotLine SnapshotLine { get; }
        char Character { get; }
    }

    public interface ITextChange
    {
        bool Apply();
        bool InsertText(int offset, string text);
        bool DeleteText(int offset, int length);
        bool ReplaceText(int offset, int length, string text);
    }

    public interface ITextChangeType
    {
    }

    public static class TextChangeTypes
    {
        public static ITextChangeType Custom { get { return null; } }
    }

    public interface ITextChangeOptions
    {
        bool RetainSelection { get; set; }
        TextChangeOffsetDelta OffsetDelta { get; set; }
    }

    public enum TextChangeOffsetDelta
    {
        None,
        SequentialOnly
    }

    public enum LineTerminator
    {
        CarriageReturnNewline,
        Newline
    }

    public enum TextOffsetTrackingMode
    {
        Normal,
        Negative
    }

    public struct TextPosition
    {
        public TextPosition(int line, int character) { Line = line; Character = character; }
        public int Line { get; }
        public int Character { get; }
        /// <summary>
        /// Always 0 in this stub, unlike Actipro's TextPosition, whose DisplayLine is the one-based
        /// line, Line + 1.
        /// </summary>
        public int DisplayLine { get { return 0; } }
    }

    public struct TextRange
    {
        public TextRange(int startOffset, int endOffset) { StartOffset = startOffset; EndOffset = endOffset; }
        public int StartOffset { get; }
        public int EndOffset { get; }
    }

    public struct TextSnapshotOffset
    {
        public TextSnapshotOffset(ITextSnapshot snapshot, int offset) { Snapshot = snapshot; Offset = offset; }
        public ITextSnapshot Snapshot { get; }
        public int Offset { get; }
        /// <summary>
        /// Line is null here, and TranslateTo returns a default offset with a null snapshot and
        /// offset 0 instead of the offset mapped into the target snapshot.
        /// </summary>
        public ITextSnapshotLine Line { get { return null; } }
        public TextSnapshotOffset TranslateTo(ITextSnapshot snapshot, TextOffsetTrackingMode trackingMode) { return default(TextSnapshotOffset); }
    }

    public struct TextSnapshotRange
    {
        public TextSnapshotRange(ITextSnapshot snapshot, int startOffset, int endOffset) { Snapshot = snapshot; StartOffset = startOffset; EndOffset = endOffset; }
        public ITextSnapshot Snapshot { get; }
        public int StartOffset { get; }
        public int EndOffset { get; }
        /// <summary>
        /// Null in this stub, unlike Actipro's range, which gives the snapshot lines at its ends.
        /// </summary>
        public ITextSnapshotLine StartLine { get { return null; } }
        public ITextSnapshotLine EndLine { get { return null; } }
    }
}

namespace ActiproSoftware.Text.Implementation
{
    public class EditorDocument : ActiproSoftware.Windows.Controls.SyntaxEditor.IEditorDocument
    {
        public EditorDocument() { }
        public bool IsModified { get; set; }
        public bool IsReadOnly { get; set; }
        public void QueueParseRequest() { }
        public event EventHandler IsModifiedChanged;
        public ActiproSoftware.Windows.Controls.SyntaxEditor.Outlining.IOutliningManager OutliningManager { get { return null; } }
        public ISyntaxLanguage Language { get; set; }
        public int TabSize { get; set; }
        public bool AutoConvertTabsToSpaces { get; set; }
        public IParseData ParseData { get; set; }
        public ITextSnapshot CurrentSnapshot { get { return null; } }
        public IIndicatorManager IndicatorManager { get { return null; } }
    }

    public class TextChangeOptions : ITextChangeOptions
    {
        public TextChangeOptions() { }
        public bool RetainSelection { get; set; }
        public TextChangeOffsetDelta OffsetDelta { get; set; }
    }

    public class SyntaxLanguage : ISyntaxLanguage
    {
        public SyntaxLanguage(string key) { Key = key; }
        public string Key { get; }
        /// <summary>
        /// The service is discarded, so GetService always returns default(T), which is null for
        /// reference types, instead of what was registered.
        /// </summary>
        public void RegisterService<T>(T service) { }
        public T GetService<T>() { return default(T); }
    }
}

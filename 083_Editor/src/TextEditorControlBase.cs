// 083: the script editor that 082, 096, 099 and 100 place on their forms, written for this
// project from its callers. No WinForms text-editor package is served here, so the editing is
// WinForms' RichTextBox (plain text, no colouring); this control adds the document, undo stack,
// caret and selection, the Edit menu's commands, files and a line-number margin.
// The ruler and icon-bar settings (ShowVRuler, ShowHRuler, IsIconBarVisible, VerticalRulerRow)
// are kept for the callers; this plain editor draws neither rulers nor an icon bar.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Editor.Document;

namespace Editor
{
    public class TextEditorControlBase : UserControl
    {
        /// <summary>The program's folder; the language DLLs are named relative to it</summary>
        public static string sAppPath = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>The language DLLs the keywords are read from ("\Dlls\OTLanguage.dll")</summary>
        public static string[] sOTLanguagePath = new string[0];

        private const string INDENT = "    ";

        protected readonly RichTextBox moBox = new RichTextBox();
        private readonly Panel moLineNumbers = new Panel();
        private readonly TextDocument moDocument;
        private readonly TextAreaControl moTextArea;
        private readonly TextEditorProperties moProperties = new TextEditorProperties();
        private string msLastText = "";
        private int mnLastCaret;
        private bool mbRestoring;
        private Encoding moEncoding = Encoding.Default;

        public event DocumentEventHandler DocumentChanged;
        public event EventHandler Changed;

        public TextEditorControlBase()
        {
            moDocument = new TextDocument(moBox);
            moTextArea = new TextAreaControl(moBox);
            moBox.Dock = DockStyle.Fill;
            moBox.BorderStyle = BorderStyle.None;
            moBox.WordWrap = false;
            moBox.AcceptsTab = true;
            moBox.DetectUrls = false;
            moBox.HideSelection = false;
            moBox.ShortcutsEnabled = false;     // its own undo would bypass the undo stack
            moBox.Font = new Font(FontFamily.GenericMonospace, 10f);
            moBox.TextChanged += Box_TextChanged;
            moBox.KeyDown += Box_KeyDown;
            moBox.VScroll += (s, e) => moLineNumbers.Invalidate();
            moBox.SelectionChanged += (s, e) => moLineNumbers.Invalidate();
            moLineNumbers.Dock = DockStyle.Left;
            moLineNumbers.Width = 40;
            moLineNumbers.Paint += LineNumbers_Paint;
            Controls.Add(moBox);
            Controls.Add(moLineNumbers);
            Size = new Size(400, 300);
        }

        public TextDocument Document
        {
            get { return moDocument; }
        }

        public TextAreaControl ActiveTextAreaControl
        {
            get { return moTextArea; }
        }

        public TextEditorProperties TextEditorProperties
        {
            get { return moProperties; }
        }

        public override string Text
        {
            get { return moDocument == null ? base.Text : moDocument.TextContent; }
            set { if (moDocument == null) base.Text = value; else moDocument.TextContent = value; }
        }

        public bool ShowLineNumbers
        {
            get { return moLineNumbers.Visible; }
            set { moLineNumbers.Visible = value; }
        }

        public bool ShowVRuler { get; set; }
        public bool ShowHRuler { get; set; }
        public bool IsIconBarVisible { get; set; }

        public string GetCurrentText()
        {
            return moDocument.TextContent;
        }

        /// <summary>An empty document with nothing to undo</summary>
        public void NewFile()
        {
            Text = "";
            moDocument.UndoStack.ClearAll();
        }

        /// <summary>
        /// Reads the file in code page nCodePage (0: the system's), or as its byte-order mark
        /// says where bDetectEncoding, and returns the text as the editor holds it.
        /// </summary>
        public string LoadFile(string sFileName, int nCodePage, bool bDetectEncoding)
        {
            moEncoding = nCodePage == 0 ? Encoding.Default : Encoding.GetEncoding(nCodePage);
            using (StreamReader oReader = new StreamReader(sFileName, moEncoding, bDetectEncoding))
            {
                Text = oReader.ReadToEnd();
                moEncoding = oReader.CurrentEncoding;
            }
            moDocument.UndoStack.ClearAll();
            return GetCurrentText();
        }

        public void SaveFile(string sFileName)
        {
            File.WriteAllText(sFileName, GetCurrentText(), moEncoding);
        }

        public void InsertText(string sText)
        {
            moBox.SelectedText = (sText ?? "").Replace("\r\n", "\n");
        }

        public void Undo()
        {
            if (moDocument.UndoStack.CanUndo) Restore(moDocument.UndoStack.Undo(moBox.Text, moBox.SelectionStart));
        }

        public void Redo()
        {
            if (moDocument.UndoStack.CanRedo) Restore(moDocument.UndoStack.Redo(moBox.Text, moBox.SelectionStart));
        }

        public void CutText()
        {
            moBox.Cut();
        }

        public void CopyText()
        {
            moBox.Copy();
        }

        public void PasteText()
        {
            if (Clipboard.ContainsText()) InsertText(Clipboard.GetText());
        }

        public void Delete()
        {
            moBox.SelectedText = "";
        }

        public void SelectAll()
        {
            moBox.SelectAll();
        }

        /// <summary>Puts the comment mark ' before each line of the selection</summary>
        public void AddCommentBlock()
        {
            ChangeLines(s => "'" + s);
        }

        /// <summary>Takes the first comment mark ' off each line of the selection that has one</summary>
        public void RemoveCommentBlock()
        {
            ChangeLines(s => s.TrimStart().StartsWith("'") ? s.Remove(s.IndexOf('\''), 1) : s);
        }

        public void IncreaseLineIndent()
        {
            ChangeLines(s => INDENT + s);
        }

        /// <summary>Takes a tab, or up to four spaces, off the start of each line of the selection</summary>
        public void DecreaseLineIndent()
        {
            ChangeLines(s => s.StartsWith("\t") ? s.Substring(1) : s.Substring(Math.Min(4, s.Length - s.TrimStart(' ').Length)));
        }

        /// <summary>Rewrites each whole line that the selection (or the caret) touches, and selects them</summary>
        private void ChangeLines(Func<string, string> delChange)
        {
            int nFirst = moBox.GetLineFromCharIndex(moBox.SelectionStart);
            int nLast = moBox.GetLineFromCharIndex(moBox.SelectionStart + moBox.SelectionLength);
            if (nLast > nFirst && moBox.SelectionStart + moBox.SelectionLength == moBox.GetFirstCharIndexFromLine(nLast)) nLast--;
            string[] asLines = moBox.Lines;
            if (asLines.Length == 0) asLines = new[] { "" };
            int nStart = moBox.GetFirstCharIndexFromLine(nFirst);
            int nEnd = nStart;
            if (nStart < 0) nStart = nEnd = moBox.TextLength;
            else nEnd = moBox.GetFirstCharIndexFromLine(nLast) + asLines[nLast].Length;
            string sBlock = string.Join("\n", asLines.Skip(nFirst).Take(nLast - nFirst + 1).Select(delChange));
            moBox.Select(nStart, nEnd - nStart);
            moBox.SelectedText = sBlock;
            moBox.Select(nStart, sBlock.Length);
        }

        private void Restore(KeyValuePair<string, int> oState)
        {
            mbRestoring = true;
            moBox.Text = oState.Key;
            moBox.Select(Math.Min(oState.Value, moBox.TextLength), 0);
            mbRestoring = false;
            OnTextChanged();
        }

        private void Box_TextChanged(object sender, EventArgs e)
        {
            if (mbRestoring) return;
            if (moBox.Text != msLastText) moDocument.UndoStack.Push(msLastText, mnLastCaret);
            OnTextChanged();
        }

        private void OnTextChanged()
        {
            msLastText = moBox.Text;
            mnLastCaret = moBox.SelectionStart;
            moLineNumbers.Invalidate();
            if (Changed != null) Changed(this, EventArgs.Empty);
            if (DocumentChanged != null) DocumentChanged(this, new DocumentEventArgs(moDocument));
        }

        private void Box_KeyDown(object sender, KeyEventArgs e)
        {
            if (OnEditorKey(e.KeyData)) e.SuppressKeyPress = e.Handled = true;
            mnLastCaret = moBox.SelectionStart;
        }

        /// <summary>A key the editor handles itself (True), not the text box</summary>
        protected virtual bool OnEditorKey(Keys nKeyData)
        {
            if (nKeyData == (Keys.Control | Keys.Z)) Undo();
            else if (nKeyData == (Keys.Control | Keys.Y)) Redo();
            else if (nKeyData == (Keys.Control | Keys.X)) CutText();
            else if (nKeyData == (Keys.Control | Keys.C)) CopyText();
            else if (nKeyData == (Keys.Control | Keys.V)) PasteText();
            else if (nKeyData == (Keys.Control | Keys.A)) SelectAll();
            else return false;
            return true;
        }

        private void LineNumbers_Paint(object sender, PaintEventArgs e)
        {
            int nLines = moBox.Lines.Length;
            int nLine = moBox.GetLineFromCharIndex(moBox.GetCharIndexFromPosition(new Point(1, 1)));
            for (; nLine < nLines; nLine++)
            {
                int nY = moBox.GetPositionFromCharIndex(moBox.GetFirstCharIndexFromLine(nLine)).Y;
                if (nY > moLineNumbers.Height) break;
                TextRenderer.DrawText(e.Graphics, (nLine + 1).ToString(), moBox.Font, new Rectangle(0, nY, moLineNumbers.Width - 4, moBox.Font.Height),
                                      SystemColors.GrayText, TextFormatFlags.Right);
            }
        }
    }

    /// <summary>The editor's text area: its caret and selection</summary>
    public class TextAreaControl
    {
        private readonly RichTextBox moBox;
        private readonly Caret moCaret;
        private readonly SelectionManager moSelectionManager;

        internal TextAreaControl(RichTextBox oBox)
        {
            moBox = oBox;
            moCaret = new Caret(oBox);
            moSelectionManager = new SelectionManager(oBox);
        }

        public Caret Caret
        {
            get { return moCaret; }
        }

        public SelectionManager SelectionManager
        {
            get { return moSelectionManager; }
        }

        public void ScrollToCaret()
        {
            moBox.ScrollToCaret();
        }
    }

    public class Caret
    {
        private readonly RichTextBox moBox;

        internal Caret(RichTextBox oBox)
        {
            moBox = oBox;
        }

        /// <summary>The caret's line, from 0; set, it goes to the start of that line</summary>
        public int Line
        {
            get { return moBox.GetLineFromCharIndex(moBox.SelectionStart); }
            set
            {
                int nIndex = moBox.GetFirstCharIndexFromLine(value);
                moBox.Select(nIndex < 0 ? moBox.TextLength : nIndex, 0);
            }
        }
    }

    public class TextEditorProperties
    {
        /// <summary>The column of the vertical ruler</summary>
        public int VerticalRulerRow { get; set; } = 80;
    }
}

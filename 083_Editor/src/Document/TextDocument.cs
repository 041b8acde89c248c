// 083: the editor's document (its text, line count and undo stack), its selection and the
// argument of its DocumentChanged event, written for this project from their callers in 096
// and 099. The text lives in the editor's WinForms text box; the document hands it out with
// CR LF line ends, as the scripts are written.
using System;
using System.Windows.Forms;
using Editor.Undo;

namespace Editor.Document
{
    public class TextDocument
    {
        private readonly TextBoxBase moBox;
        private readonly UndoStack moUndoStack = new UndoStack();

        internal TextDocument(TextBoxBase oBox)
        {
            moBox = oBox;
        }

        public string TextContent
        {
            get { return moBox.Text.Replace("\r\n", "\n").Replace("\r", "\n").Replace("\n", "\r\n"); }
            set { moBox.Text = (value ?? "").Replace("\r\n", "\n"); }
        }

        public UndoStack UndoStack
        {
            get { return moUndoStack; }
        }

        /// <summary>An empty document has one line</summary>
        public int TotalNumberOfLines
        {
            get { return moBox.Text.Replace("\r\n", "\n").Split('\n').Length; }
        }
    }

    public class SelectionManager
    {
        private readonly TextBoxBase moBox;

        internal SelectionManager(TextBoxBase oBox)
        {
            moBox = oBox;
        }

        public bool HasSomethingSelected
        {
            get { return moBox.SelectionLength > 0; }
        }

        public string SelectedText
        {
            get { return moBox.SelectedText; }
        }

        /// <summary>Leaves the caret where the selection started</summary>
        public void ClearSelection()
        {
            moBox.SelectionLength = 0;
        }
    }

    public delegate void DocumentEventHandler(object sender, DocumentEventArgs e);

    public class DocumentEventArgs : EventArgs
    {
        private readonly TextDocument moDocument;

        public DocumentEventArgs(TextDocument oDocument)
        {
            moDocument = oDocument;
        }

        public TextDocument Document
        {
            get { return moDocument; }
        }
    }
}

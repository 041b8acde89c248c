/*
 * Holds the view state of an editor control: its vertical and horizontal text offsets, the caret
 * position, and optional undo stack and selection manager objects. Every constructor ends in the
 * five-argument one, and the properties read and write the fields with no checks.
 */
using System.Drawing;
using Editor.Undo;
using Editor.Document;

namespace Editor.Gui
{
    public class EditorControlSettings
    {
        int _textPositionTop = 0;
        int _textPositionLeft = 0;
        private Point _caretPosition = new Point(0, 0);
        UndoStack _undoStackObj = null;
        SelectionManager _selManager = null;

        /// <summary>
        /// Chains to the full constructor with zero offsets, caret (0, 0), and no undo stack or
        /// selection manager.
        /// </summary>
        public EditorControlSettings()
            : this(0, 0, null, null, new Point(0, 0))
        {
        }

        public EditorControlSettings(int textPositionTop, int textPositionLeft)
            : this(textPositionTop, textPositionLeft, null, null, new Point(0, 0))
        {
        }

        /// <summary>
        /// Values are stored exactly as passed, so negative offsets and null helpers are accepted
        /// and callers must handle the nulls.
        /// </summary>
        public EditorControlSettings(int textPositionTop, int textPositionLeft, UndoStack undoStackObj, SelectionManager selectionMgr, Point caretPosition)
        {
            _textPositionTop = textPositionTop;
            _textPositionLeft = textPositionLeft;
            _undoStackObj = undoStackObj;
            _selManager = selectionMgr;
            _caretPosition = caretPosition;
        }

        public int TextPositionTop
        {
            get { return _textPositionTop; }
            set { _textPositionTop = value; }
        }

        public int TextPositionLeft
        {
            get { return _textPositionLeft; }
            set { _textPositionLeft = value; }
        }

        public UndoStack UndoStackObj
        {
            get { return _undoStackObj; }
            set { _undoStackObj = value; }
        }

        public SelectionManager SelectionMgr
        {
            get { return _selManager; }
            set { _selManager = value; }
        }

        /// <summary>
        /// Point is a struct, so the getter returns a copy; changing X or Y on that copy leaves the
        /// stored caret unchanged, and a new Point must be assigned instead.
        /// </summary>
        public Point CaretPosition
        {
            get { return _caretPosition; }
            set { _caretPosition = value; }
        }
    }
}

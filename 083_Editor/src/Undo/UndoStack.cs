// 083: the editor's undo and redo, written for this project from its callers (099's Edit menu
// asks CanUndo and CanRedo). Each change of the text keeps the text and caret before it.
using System.Collections.Generic;

namespace Editor.Undo
{
    public class UndoStack
    {
        private readonly Stack<KeyValuePair<string, int>> moUndo = new Stack<KeyValuePair<string, int>>();
        private readonly Stack<KeyValuePair<string, int>> moRedo = new Stack<KeyValuePair<string, int>>();

        public bool CanUndo
        {
            get { return moUndo.Count > 0; }
        }

        public bool CanRedo
        {
            get { return moRedo.Count > 0; }
        }

        public void ClearAll()
        {
            moUndo.Clear();
            moRedo.Clear();
        }

        /// <summary>A change was made: the text and caret before it can be gone back to</summary>
        internal void Push(string sText, int nCaret)
        {
            moUndo.Push(new KeyValuePair<string, int>(sText, nCaret));
            moRedo.Clear();
        }

        /// <summary>The state to go back to; the current one becomes the redo</summary>
        internal KeyValuePair<string, int> Undo(string sText, int nCaret)
        {
            moRedo.Push(new KeyValuePair<string, int>(sText, nCaret));
            return moUndo.Pop();
        }

        internal KeyValuePair<string, int> Redo(string sText, int nCaret)
        {
            moUndo.Push(new KeyValuePair<string, int>(sText, nCaret));
            return moRedo.Pop();
        }
    }
}

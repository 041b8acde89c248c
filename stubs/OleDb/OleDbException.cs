// Stand-in for the Jet OLE DB provider behind System.Data.OleDb, written for this project: the error
// a command or connection raises, carrying one error record with the Jet error number (the DAO
// stand-in's mapping of SQLite's failures) as its native error and SQL state.
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace System.Data.OleDb
{
    public sealed class OleDbException : DbException
    {
        readonly OleDbErrorCollection errors;

        internal OleDbException(string message, int nativeError) : base(message, unchecked((int)0x80004005))
        {
            errors = new OleDbErrorCollection(new OleDbError(message, nativeError));
        }

        internal OleDbException(string message, int nativeError, Exception inner) : base(message, inner)
        {
            HResult = unchecked((int)0x80004005);
            errors = new OleDbErrorCollection(new OleDbError(message, nativeError));
        }

        public OleDbErrorCollection Errors { get { return errors; } }

        // A DAO stand-in error (COM error 0x800A0000 | Jet error number) as an OleDbException.
        internal static OleDbException From(COMException e) { return new OleDbException(e.Message, e.ErrorCode & 0xFFFF, e); }
    }

    public sealed class OleDbError
    {
        internal OleDbError(string message, int nativeError)
        {
            Message = message;
            NativeError = nativeError;
            SQLState = nativeError.ToString(Globalization.CultureInfo.InvariantCulture);
        }

        public string Message { get; private set; }
        public int NativeError { get; private set; }
        public string Source { get { return "JetOleDb"; } }
        public string SQLState { get; private set; }
        public override string ToString() { return Message; }
    }

    public sealed class OleDbErrorCollection : ICollection
    {
        readonly List<OleDbError> items = new List<OleDbError>();
        internal OleDbErrorCollection(OleDbError error) { items.Add(error); }

        public OleDbError this[int index] { get { return items[index]; } }
        public int Count { get { return items.Count; } }
        public object SyncRoot { get { return this; } }
        public bool IsSynchronized { get { return false; } }
        public void CopyTo(Array array, int index) { ((ICollection)items).CopyTo(array, index); }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }
}

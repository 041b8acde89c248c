using System;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace dao
{
	/// <summary>
	/// Declares a COM-imported interface, identified by its GUID and extending _DAO, that exposes a
	/// read-only TableDefs collection.
	/// </summary>
	[System.Runtime.InteropServices.Guid("00000071-0000-0010-8000-00AA006D2EA4")]
    [System.Runtime.InteropServices.TypeIdentifier]
    [System.Runtime.InteropServices.ComImport]
    [DefaultMember("TableDefs")]
    public interface Database : _DAO
    {
        /// <summary>
        /// Dispatch ID 0 makes TableDefs the default member reached through late binding.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0)]
        TableDefs TableDefs
        {
            [System.Runtime.InteropServices.DispId(0)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
}

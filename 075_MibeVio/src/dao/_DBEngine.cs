/*
 * Declares the COM-imported _DBEngine interface, extending _DAO, whose only shown member is a
 * read-only Workspaces collection.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
		
namespace dao
{
    /// OLE Automation type description for a _DBEngine object.
    [System.Runtime.InteropServices.Guid("00000021-0000-0010-8000-00AA006D2EA4")]
    [System.Runtime.InteropServices.TypeIdentifier]
    [System.Runtime.InteropServices.ComImport]
    [DefaultMember("Workspaces")]
    public interface _DBEngine : _DAO
    {
        /// <summary>
        /// Dispatch ID 0 matches DefaultMember, so a default-member call on the object returns
        /// Workspaces.
        /// </summary>
        [System.Runtime.InteropServices.DispId(0)]
        Workspaces Workspaces
        {
            [System.Runtime.InteropServices.DispId(0)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }

    }
}

// Stand-in for the TypeLib Information library (TLI: TLIApplication, TypeLibInfo, CoClassInfo,
// InterfaceInfo), written for this project. It holds only the members that 098 PelviLix
// (modTypeLibUtils.vb) calls. There are no COM type libraries and no registry of them here:
// TypeLibInfoFromFile reads a .NET assembly through System.Reflection (its Guid attribute and
// version, its COM-visible classes that have a Guid, and their interfaces) and fails for any other
// file, as TLI fails for a file without a type library; TypeLibInfoFromRegistry always answers
// "not registered".
using System;
using System.Collections;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace TLI
{
    [Guid("8B21775E-717D-11CE-AB5B-D41203C10000"), ProgId("TLI.TLIApplication"), ClassInterface(ClassInterfaceType.None)]
    public class TLIApplication
    {
        private const int TYPE_E_CANTLOADLIBRARY = unchecked((int)0x80029C4A);
        private const int TYPE_E_LIBNOTREGISTERED = unchecked((int)0x8002801D);

        public TypeLibInfo TypeLibInfoFromFile(string FileName)
        {
            Assembly asm;
            try
            {
                asm = Assembly.LoadFrom(FileName);
            }
            catch (Exception ex)
            {
                throw new COMException("Error loading type library: " + ex.Message, TYPE_E_CANTLOADLIBRARY);
            }
            GuidAttribute guid = asm.GetCustomAttribute<GuidAttribute>();
            if (guid == null)
                throw new COMException("No type library in " + FileName, TYPE_E_CANTLOADLIBRARY);
            return new TypeLibInfo(asm, new Guid(guid.Value));
        }

        /// <summary>Public, not generic, and not marked ComVisible(false) on itself or its assembly.
        /// (Mono has no Marshal.IsTypeVisibleFromCom.)</summary>
        internal static bool IsComVisible(Type t)
        {
            if (!(t.IsPublic || t.IsNestedPublic) || t.IsGenericType) return false;
            ComVisibleAttribute a = t.GetCustomAttribute<ComVisibleAttribute>(false) ?? t.Assembly.GetCustomAttribute<ComVisibleAttribute>();
            return a == null || a.Value;
        }

        public TypeLibInfo TypeLibInfoFromRegistry(string TypeLibGUID, short MajorVersion, short MinorVersion, int LCID)
        {
            throw new COMException("Library not registered: " + TypeLibGUID, TYPE_E_LIBNOTREGISTERED);
        }
    }

    public class TypeLibInfo
    {
        private readonly Assembly asm;

        internal TypeLibInfo(Assembly asm, Guid guid)
        {
            this.asm = asm;
            GUID = guid.ToString("B").ToUpperInvariant();
            Version v = asm.GetName().Version;
            MajorVersion = (short)v.Major;
            MinorVersion = (short)v.Minor;
        }

        public string GUID { get; }
        public short MajorVersion { get; }
        public short MinorVersion { get; }
        public int LCID => 0;
        public string ContainingFile => asm.Location;

        /// <summary>The assembly's public classes that COM could create: with a Guid, visible to COM and a
        /// constructor without arguments.</summary>
        public IEnumerable CoClasses =>
            asm.GetExportedTypes()
               .Where(t => t.IsClass && !t.IsAbstract && t.IsDefined(typeof(GuidAttribute), false)
                           && t.GetConstructor(Type.EmptyTypes) != null && TLIApplication.IsComVisible(t))
               .Select(t => new CoClassInfo(t))
               .ToList();
    }

    public class CoClassInfo
    {
        private readonly Type type;
        internal CoClassInfo(Type type) { this.type = type; }

        public string GUID => type.GUID.ToString("B").ToUpperInvariant();

        public IEnumerable Interfaces =>
            type.GetInterfaces().Where(TLIApplication.IsComVisible).Select(i => new InterfaceInfo(i)).ToList();
    }

    public class InterfaceInfo
    {
        private readonly Type type;
        internal InterfaceInfo(Type type) { this.type = type; }

        public string GUID => type.GUID.ToString("B").ToUpperInvariant();
    }
}

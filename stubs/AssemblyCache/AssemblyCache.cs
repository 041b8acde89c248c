// Stand-in for the AssemblyCache wrapper of the Windows assembly-cache (GAC) API, written for this
// project. It holds only the members that 098 PelviLix (modAppUtils.IsAssemblyInGAC) calls, and
// enumerates the GAC of the running Mono (<mono lib>/gac/<name>/<version>__<token>/<name>.dll),
// reading each entry's display name and version through System.Reflection.AssemblyName.
// Its name objects are plain .NET objects, not COM objects.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text;

namespace AssemblyCache
{
    [Flags]
    public enum CacheFlags : uint
    {
        ASM_CACHE_GAC = 0x2,
    }

    [Flags]
    public enum NameDisplayFlags : uint
    {
    }

    public interface IAssemblyEnum
    {
        /// <summary>Gives the next entry: 0 (S_OK), or 1 (S_FALSE) at the end.</summary>
        int GetNextAssembly(IntPtr pvReserved, out IAssemblyName ppName, uint dwFlags);
    }

    public interface IAssemblyName
    {
        /// <summary>The display name; lpcwBuffer is the buffer's size in characters, null included.</summary>
        int GetName(ref uint lpcwBuffer, StringBuilder pwzName);

        /// <summary>The version as major &lt;&lt; 16 | minor and build &lt;&lt; 16 | revision.</summary>
        int GetVersion(out uint pdwVersionHi, out uint pdwVersionLow);
    }

    public static class Controllers
    {
        private const int S_OK = 0;
        private const int S_FALSE = 1;
        private const int E_INVALIDARG = unchecked((int)0x80070057);
        private const int E_NOT_SUFFICIENT_BUFFER = unchecked((int)0x8007007A);

        public static int GetEnumerator(out IAssemblyEnum pEnum, IntPtr pUnkReserved, IntPtr pName, CacheFlags dwFlags, IntPtr pvReserved)
        {
            pEnum = null;
            if ((dwFlags & CacheFlags.ASM_CACHE_GAC) == 0) return E_INVALIDARG;
            string gac = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(object).Assembly.Location), "..", "gac"));
            if (!Directory.Exists(gac)) return S_FALSE;
            pEnum = new GacEnum(Directory.EnumerateFiles(gac, "*.dll", SearchOption.AllDirectories).GetEnumerator());
            return S_OK;
        }

        private class GacEnum : IAssemblyEnum
        {
            private readonly IEnumerator<string> files;
            internal GacEnum(IEnumerator<string> files) { this.files = files; }

            public int GetNextAssembly(IntPtr pvReserved, out IAssemblyName ppName, uint dwFlags)
            {
                ppName = null;
                while (files.MoveNext())
                {
                    try
                    {
                        ppName = new Name(AssemblyName.GetAssemblyName(files.Current));
                        return S_OK;
                    }
                    catch (BadImageFormatException)
                    {
                        // not an assembly: skipped
                    }
                }
                return S_FALSE;
            }
        }

        private class Name : IAssemblyName
        {
            private readonly AssemblyName name;
            internal Name(AssemblyName name) { this.name = name; }

            public int GetName(ref uint lpcwBuffer, StringBuilder pwzName)
            {
                string s = name.FullName;
                uint needed = (uint)s.Length + 1;
                if (pwzName == null || lpcwBuffer < needed)
                {
                    lpcwBuffer = needed;
                    return E_NOT_SUFFICIENT_BUFFER;
                }
                pwzName.Clear().Append(s);
                lpcwBuffer = needed;
                return S_OK;
            }

            public int GetVersion(out uint pdwVersionHi, out uint pdwVersionLow)
            {
                Version v = name.Version ?? new Version(0, 0, 0, 0);
                pdwVersionHi = (uint)(v.Major << 16 | (v.Minor & 0xFFFF));
                pdwVersionLow = (uint)(Math.Max(v.Build, 0) << 16 | (Math.Max(v.Revision, 0) & 0xFFFF));
                return S_OK;
            }
        }
    }
}

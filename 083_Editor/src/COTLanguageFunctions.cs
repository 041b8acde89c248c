// 083: marks a member of the language DLL (085) as part of the script language, written for
// this project from its uses there. The editor reads the marked members for its keywords,
// signatures and constants; those marked False (_Plot ..., which the parser's generated code
// calls) are left out of the completion list.
using System;

namespace Editor
{
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
    public class COTLanguageFunctions : Attribute
    {
        public readonly bool bVisible;

        public COTLanguageFunctions(bool bVisible = true)
        {
            this.bVisible = bVisible;
        }
    }
}

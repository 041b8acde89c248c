// 083: the script language's editor, written for this project from its callers in 082, 096,
// 099 and 100. It reads the language from the language DLLs (085, named relative to the app
// folder): each static member marked COTLanguageFunctions is a keyword of the language, with
// its signatures for the parser (048 through 099) and, where it carries a CProperty, its short
// name and the formula builder's entry. Intellisense() turns on a completion list of those
// keywords (Ctrl+Space, or by itself as a word is typed where the control was made so).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace Editor
{
    public class TextEditorControl : TextEditorControlBase
    {
        /// <summary>A keyword with a CProperty, as the formula builder lists it</summary>
        public class KeywordProperty
        {
            public string sShortName, sLongName, sQualifiedShortName, sQualifiedLongName;
            public string sClassName, sCategory, sParams, sDescription, sData;
            public CProperty.enuLongsShorts enuLongOrShort;
            public MemberTypes enuMemberType;
            public Enums.ExcludedUserType enuExcludedUserTypes;
        }

        /// <summary>The VB keywords (reserved words) that scripts are written in</summary>
        private static readonly HashSet<string> mcolDotNetKeywords = new HashSet<string>((
            "AddHandler AddressOf Alias And AndAlso As Boolean ByRef Byte ByVal Call Case Catch CBool CByte CChar CDate " +
            "CDbl CDec Char CInt Class CLng CObj Const Continue CSByte CShort CSng CStr CType CUInt CULng CUShort Date " +
            "Decimal Declare Default Delegate Dim DirectCast Do Double Each Else ElseIf End EndIf Enum Erase Error Event " +
            "Exit False Finally For Friend Function Get GetType GetXMLNamespace Global GoSub GoTo Handles If Implements " +
            "Imports In Inherits Integer Interface Is IsNot Let Lib Like Long Loop Me Mod Module MustInherit MustOverride " +
            "MyBase MyClass NameOf Namespace Narrowing New Next Not Nothing NotInheritable NotOverridable Object Of On " +
            "Operator Option Optional Or OrElse Out Overloads Overridable Overrides ParamArray Partial Private Property " +
            "Protected Public RaiseEvent ReadOnly ReDim REM RemoveHandler Resume Return SByte Select Set Shadows Shared " +
            "Short Single Static Step Stop String Structure Sub SyncLock Then Throw To True Try TryCast TypeOf UInteger " +
            "ULong UShort Using Variant Wend When While Widening With WithEvents WriteOnly Xor").Split(' '), StringComparer.OrdinalIgnoreCase);

        private static string msLoadedFrom;
        private static SortedList mcolAttributeList;
        private static Dictionary<string, string> mcolLongByShort, mcolShortByLong, mcolLongNames;
        private static Dictionary<string, List<CMethodSignature>> mcolSignatures;
        private static Dictionary<string, Type> mcolConstants;
        private static SortedSet<string> mcolVisibleLong, mcolVisibleShort;

        private readonly bool mbLongNames, mbInsertParams, mbAutoList;
        private readonly ListBox moList = new ListBox();
        private bool mbIntellisense;

        public TextEditorControl() : this(true, sAppPath, sOTLanguagePath)
        {
        }

        /// <summary>
        /// The keywords are read from asLanguageDll (each relative to sAppPath) when they were
        /// last read from other files. The completion list offers the long names where
        /// bLongNames, else the short ones; bInsertParams inserts a function with its default
        /// parameters; bAutoList opens the list by itself as a word is typed.
        /// </summary>
        public TextEditorControl(bool bLongNames, string sAppPath, string[] asLanguageDll, bool bInsertParams = false, bool bAutoList = false)
        {
            if (msLoadedFrom != LoadKey(sAppPath, asLanguageDll)) Load(sAppPath, asLanguageDll);
            mbLongNames = bLongNames;
            mbInsertParams = bInsertParams;
            mbAutoList = bAutoList;
            moList.Visible = false;
            moList.Height = 120;
            moList.Width = 220;
            moList.IntegralHeight = false;
            moList.DoubleClick += (s, e) => InsertSelectedKeyword();
            Controls.Add(moList);
            moList.BringToFront();
            moBox.TextChanged += (s, e) => { if (mbIntellisense && moBox.Focused && (moList.Visible || mbAutoList)) ShowCompletion(moList.Visible ? 1 : 2); };
        }

        /// <summary>Rereads the keywords from TextEditorControlBase.sAppPath and sOTLanguagePath</summary>
        public static void InitializeCollections()
        {
            Load(sAppPath, sOTLanguagePath);
        }

        /// <summary>The keywords that carry a CProperty (KeywordProperty), by qualified long name</summary>
        public static SortedList GetAttributeList()
        {
            if (mcolAttributeList == null) InitializeCollections();
            return mcolAttributeList;
        }

        /// <summary>
        /// The long name of a keyword (bLong) or its short name, as the language spells it, given
        /// either name; "" for a name that is no keyword or has no such name.
        /// </summary>
        public static string GetOtherName(string sName, bool bLong)
        {
            string sLong, sShort;
            if (mcolAttributeList == null) InitializeCollections();
            if (!mcolLongNames.TryGetValue(sName ?? "", out sLong) && !mcolLongByShort.TryGetValue(sName ?? "", out sLong)) return "";
            if (bLong) return sLong;
            return mcolShortByLong.TryGetValue(sLong, out sShort) ? sShort : "";
        }

        /// <summary>The signatures of the language's function (long or short name)</summary>
        public static bool GetSignatures(string sName, ref CMethodSignature[] aoSignatures)
        {
            List<CMethodSignature> colSignatures;
            string sLong = GetOtherName(sName, true);
            if (sLong.Length == 0 || !mcolSignatures.TryGetValue(sLong, out colSignatures)) return false;
            aoSignatures = colSignatures.ToArray();
            return true;
        }

        /// <summary>A named constant a script can use (vbCrLf, Red, LongSignal ...), with its type</summary>
        public static bool IsValidConstant(string sToken, ref Type oType)
        {
            if (mcolAttributeList == null) InitializeCollections();
            return mcolConstants.TryGetValue(sToken ?? "", out oType);
        }

        public static bool IsValidDotNetKeyWord(string sToken)
        {
            return mcolDotNetKeywords.Contains(sToken ?? "");
        }

        /// <summary>A VB keyword or a name of the script language</summary>
        public static bool IsValidKeyWord(string sToken)
        {
            return IsValidDotNetKeyWord(sToken) || GetOtherName(sToken, true).Length > 0;
        }

        /// <summary>Turns on the completion list of the language's keywords</summary>
        public void Intellisense()
        {
            mbIntellisense = true;
        }

        private static string LoadKey(string sAppPath, string[] asLanguageDll)
        {
            return sAppPath + "|" + string.Join("|", asLanguageDll ?? new string[0]);
        }

        private static void Load(string sAppPath, string[] asLanguageDll)
        {
            msLoadedFrom = LoadKey(sAppPath, asLanguageDll);
            mcolAttributeList = new SortedList(StringComparer.OrdinalIgnoreCase);
            mcolLongByShort = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            mcolShortByLong = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            mcolLongNames = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            mcolSignatures = new Dictionary<string, List<CMethodSignature>>(StringComparer.OrdinalIgnoreCase);
            mcolConstants = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
            mcolVisibleLong = new SortedSet<string>(StringComparer.OrdinalIgnoreCase);
            mcolVisibleShort = new SortedSet<string>(StringComparer.OrdinalIgnoreCase);
            // The scripts import Microsoft.VisualBasic and System.Drawing.Color
            mcolConstants["True"] = mcolConstants["False"] = typeof(bool);
            foreach (FieldInfo oField in typeof(Microsoft.VisualBasic.Constants).GetFields(BindingFlags.Public | BindingFlags.Static))
                mcolConstants[oField.Name] = oField.FieldType;
            foreach (PropertyInfo oColor in typeof(Color).GetProperties(BindingFlags.Public | BindingFlags.Static).Where(p => p.PropertyType == typeof(Color)))
                mcolConstants[oColor.Name] = mcolConstants["Color." + oColor.Name] = typeof(Color);

            foreach (string sDll in asLanguageDll ?? new string[0])
            {
                string sPath = ((sAppPath ?? "") + sDll).Replace('\\', Path.DirectorySeparatorChar);
                if (!File.Exists(sPath))
                {
                    Trace.WriteLine("Editor: no language DLL " + sPath);
                    continue;
                }
                Type[] aoTypes;
                try { aoTypes = Assembly.LoadFrom(sPath).GetTypes(); }
                catch (ReflectionTypeLoadException ex) { aoTypes = ex.Types.Where(t => t != null).ToArray(); }
                foreach (Type oType in aoTypes)
                    foreach (MemberInfo oMember in oType.GetMembers(BindingFlags.Public | BindingFlags.Static | BindingFlags.DeclaredOnly))
                        AddKeyword(oType, oMember);
            }
        }

        private static void AddKeyword(Type oType, MemberInfo oMember)
        {
            COTLanguageFunctions oLanguage = (COTLanguageFunctions)Attribute.GetCustomAttribute(oMember, typeof(COTLanguageFunctions), false);
            CProperty oProperty = (CProperty)Attribute.GetCustomAttribute(oMember, typeof(CProperty), false);
            if (oLanguage == null && oProperty == null) return;
            string sLong = oMember.Name;
            mcolLongNames[sLong] = sLong;
            if (oLanguage == null || oLanguage.bVisible) mcolVisibleLong.Add(sLong);

            FieldInfo oField = oMember as FieldInfo;
            MethodInfo oMethod = oMember as MethodInfo;
            PropertyInfo oProp = oMember as PropertyInfo;
            if (oField != null) mcolConstants[sLong] = oField.FieldType;
            else if (oMethod != null || oProp != null)
            {
                List<CMethodSignature> colSignatures;
                if (!mcolSignatures.TryGetValue(sLong, out colSignatures)) mcolSignatures[sLong] = colSignatures = new List<CMethodSignature>();
                colSignatures.Add(oMethod != null
                    ? new CMethodSignature(oMethod.GetParameters().Select(p => p.ParameterType).ToArray(), oMethod.ReturnType)
                    : new CMethodSignature(oProp.GetIndexParameters().Select(p => p.ParameterType).ToArray(), oProp.PropertyType));
            }
            if (oProperty == null) return;

            string sShort = oProperty.sShortName.Length > 0 ? oProperty.sShortName : sLong;
            if (!mcolLongByShort.ContainsKey(sShort)) mcolLongByShort[sShort] = sLong;
            if (!mcolShortByLong.ContainsKey(sLong)) mcolShortByLong[sLong] = sShort;
            if (oLanguage == null || oLanguage.bVisible) mcolVisibleShort.Add(sShort);
            // Members of a class (not a module) are written with the class's name: Signal.EntryRecord
            string sQualifier = oType.IsDefined(typeof(StandardModuleAttribute), false) ? "" : oType.Name + ".";
            if (mcolAttributeList.ContainsKey(sQualifier + sLong)) return;
            mcolAttributeList.Add(sQualifier + sLong, new KeywordProperty
            {
                sShortName = sShort, sLongName = sLong, sQualifiedShortName = sQualifier + sShort, sQualifiedLongName = sQualifier + sLong,
                sClassName = oProperty.sClassName, sCategory = oProperty.sCategory, sParams = oProperty.sParams,
                sDescription = oProperty.sDescription, sData = oProperty.sData, enuLongOrShort = oProperty.enuLongOrShort,
                enuMemberType = oMember.MemberType, enuExcludedUserTypes = oProperty.enuExcludedUserTypes,
            });
        }

        protected override bool OnEditorKey(Keys nKeyData)
        {
            if (mbIntellisense && nKeyData == (Keys.Control | Keys.Space)) ShowCompletion(0);
            else if (!moList.Visible) return base.OnEditorKey(nKeyData);
            else if (nKeyData == Keys.Escape) moList.Visible = false;
            else if (nKeyData == Keys.Enter || nKeyData == Keys.Tab) InsertSelectedKeyword();
            else if (nKeyData == Keys.Down || nKeyData == Keys.Up)
                moList.SelectedIndex = Math.Max(0, Math.Min(moList.Items.Count - 1, moList.SelectedIndex + (nKeyData == Keys.Down ? 1 : -1)));
            else return base.OnEditorKey(nKeyData);
            return true;
        }

        /// <summary>The word before the caret, and where it starts</summary>
        private string WordBeforeCaret(out int nStart)
        {
            nStart = moBox.SelectionStart;
            string sText = moBox.Text;
            while (nStart > 0 && (char.IsLetterOrDigit(sText[nStart - 1]) || sText[nStart - 1] == '_')) nStart--;
            return sText.Substring(nStart, moBox.SelectionStart - nStart);
        }

        /// <summary>Lists the keywords that start with the word before the caret (of nMinLength letters or more)</summary>
        private void ShowCompletion(int nMinLength)
        {
            int nStart;
            string sWord = WordBeforeCaret(out nStart);
            string[] asWords = (mbLongNames ? mcolVisibleLong : mcolVisibleShort)
                .Where(s => s.StartsWith(sWord, StringComparison.OrdinalIgnoreCase)).ToArray();
            if (sWord.Length < nMinLength || asWords.Length == 0)
            {
                moList.Visible = false;
                return;
            }
            moList.BeginUpdate();
            moList.Items.Clear();
            moList.Items.AddRange(asWords);
            moList.EndUpdate();
            moList.SelectedIndex = 0;
            Point oCaret = PointToClient(moBox.PointToScreen(moBox.GetPositionFromCharIndex(nStart)));
            moList.Location = new Point(Math.Max(0, Math.Min(oCaret.X, Width - moList.Width)), oCaret.Y + moBox.Font.Height + 2);
            moList.Visible = true;
        }

        /// <summary>Puts the chosen keyword in place of the word before the caret</summary>
        private void InsertSelectedKeyword()
        {
            int nStart;
            string sWord = WordBeforeCaret(out nStart), sParams = null;
            string sKeyword = moList.SelectedItem as string;
            moList.Visible = false;
            if (sKeyword == null) return;
            KeywordProperty oKeyword = mcolAttributeList.Values.Cast<KeywordProperty>().FirstOrDefault(k =>
                string.Equals(mbLongNames ? k.sLongName : k.sShortName, sKeyword, StringComparison.OrdinalIgnoreCase));
            if (mbInsertParams && oKeyword != null && oKeyword.enuMemberType == MemberTypes.Method) sParams = "(" + oKeyword.sParams + ")";
            moBox.Select(nStart, sWord.Length);
            InsertText(sKeyword + sParams);
            moBox.Focus();
        }
    }

    /// <summary>One signature of a language function: its parameters' types and its return type</summary>
    public class CMethodSignature
    {
        public readonly Type[] ParamTypes;
        public readonly Type ReturnType;

        public CMethodSignature(Type[] aoParamTypes, Type oReturnType)
        {
            ParamTypes = aoParamTypes;
            ReturnType = oReturnType;
        }
    }
}

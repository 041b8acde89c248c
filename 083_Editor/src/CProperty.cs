// 083: the attribute that each function, property and constant of the script language (085)
// carries: its short name, the plottable class it builds and how it is offered in the formula
// builder. Written for this project from its 1,500 uses in 085 and its readers in 099.
using System;

namespace Editor
{
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false, Inherited = false)]
    public class CProperty : Attribute
    {
        /// <summary>
        /// Which line or side of a plottable a keyword stands for. 085 names one meaning under
        /// several names (HSMA_Upper is enuUpper in one file and Long in the other), and writes
        /// some as numbers (VTYB_UPPER 0, VTYB_LOWER 1, AVG 3).
        /// </summary>
        public enum enuLongsShorts
        {
            Long = 0,
            Short = 1,
            Both = 2,
            Medium = 3,
            None = 4,
            Combined = 5,
            Indicator = 6,
            eSupportsLongAndShortStrategy = 7,

            Longs = Long, enuLong = Long, enuUpper = Long, sLong = Long,
            Shorts = Short, enuShort = Short, enuLower = Short, sShort = Short,
            sBoth = Both, DEFAULT = Both,
            NotApplicable = None, enuOther = None,
        }

        public readonly string sShortName;
        /// <summary>The plottable's "Namespace.Class" that the function creates, or ""</summary>
        public readonly string sClassName;
        /// <summary>The formula builder's category: Indicator, Math, Plugins, Signals ...</summary>
        public readonly string sCategory;
        /// <summary>Default parameters that the formula builder inserts ("9, 30")</summary>
        public readonly string sParams;
        public readonly string sDescription;
        /// <summary>The price data the function reads ("H,L,C")</summary>
        public readonly string sData;
        public readonly enuLongsShorts enuLongOrShort;
        public readonly string sRemarks;
        /// <summary>The user types (Enums.UserType bits) whose formula builder leaves it out</summary>
        public readonly Enums.ExcludedUserType enuExcludedUserTypes;

        public CProperty(string sShortName, string sClassName = "", string sCategory = "", string sParams = "",
                         string sDescription = "", string sData = "", enuLongsShorts enuLongOrShort = enuLongsShorts.Both,
                         string sRemarks = "", Enums.ExcludedUserType enuExcludedUserTypes = 0)
        {
            this.sShortName = sShortName ?? "";
            this.sClassName = sClassName ?? "";
            this.sCategory = sCategory ?? "";
            this.sParams = sParams ?? "";
            this.sDescription = sDescription ?? "";
            this.sData = sData ?? "";
            this.enuLongOrShort = enuLongOrShort;
            this.sRemarks = sRemarks ?? "";
            this.enuExcludedUserTypes = enuExcludedUserTypes;
        }
    }
}

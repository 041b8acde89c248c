// 083: the editor's user types, written for this project from their uses in 082, 085, 096, 099
// and 100. A user type is one bit; a keyword's ExcludedUserType mask names the user types whose
// formula builder leaves it out (099: "enuExcludedUserTypes And UserType"). 085 marks the
// signals and DebugMsg with the mask 246, which leaves them to OmniLanguage (the IDE) alone;
// 1 is no user type (099's designer writes it as CType(1, UserType)).
using System;

namespace Editor
{
    public static class Enums
    {
        [Flags]
        public enum UserType
        {
            Beginner = 2,
            Advanced = 4,
            OmniLanguage = 8,
            Standard = 16,
            TradingSystemAuthor = 32,
            Indicators = 64,
            TRADEPLAN = 128,
            DSS = 256,
            DSSMarketFilter = 512,
            OptionFinderFormula = 1024,
            tradeplan_source = 2048,
            utITSFilter = 4096,
            utITSRanker = 8192,
        }

        [Flags]
        public enum ExcludedUserType
        {
            Beginner = UserType.Beginner,
            Advanced = UserType.Advanced,
            OmniLanguage = UserType.OmniLanguage,
            Standard = UserType.Standard,
            TradingSystemAuthor = UserType.TradingSystemAuthor,
            Indicators = UserType.Indicators,
            TRADEPLAN = UserType.TRADEPLAN,
            DSS = UserType.DSS,
            DSSMarketFilter = UserType.DSSMarketFilter,
            OptionFinderFormula = UserType.OptionFinderFormula,
            tradeplan_source = UserType.tradeplan_source,
            utITSFilter = UserType.utITSFilter,
            utITSRanker = UserType.utITSRanker,
            /// <summary>Left out for every user type</summary>
            Global = Beginner | Advanced | OmniLanguage | Standard | TradingSystemAuthor | Indicators | TRADEPLAN | DSS
                     | DSSMarketFilter | OptionFinderFormula | tradeplan_source | utITSFilter | utITSRanker,
        }
    }
}

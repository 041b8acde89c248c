/*
 * Immutable record of a symbol id, its country and symbol type, all set once by the constructor.
 */
using CallaRo;

namespace MibeVio
{
    public class Symbol
    {
        public string SymbolId { get; }
        public string Country { get; }
        public enuSymbolType SymbolType { get; }

        public Symbol(string symbolId, string country, enuSymbolType symbolType)
        {
            SymbolId = symbolId;
            Country = country;
            SymbolType = symbolType;
        }
    }
}

/*
 * Converts bar timestamps in place to local time, using a fixed time zone that Initialize looks up
 * once, or UTC or the modUtility conversion depending on the data. Initialize must run first for
 * the product branch to convert anything.
 */
using System;

using CallaRo;
using PelviLix;

namespace MibeVio
{
    internal static class Utilities
    {
        private static TimeZoneInfo m_gmtPlus2TimeZone = null;

        public static void Initialize()
        {
            // Looked up by Windows time zone ID; ConvertDatesToLocal reads it.
            m_gmtPlus2TimeZone = TimeZoneInfo.FindSystemTimeZoneById("GTB Standard Time");
            if (m_gmtPlus2TimeZone == null)
            {
                modOTError.Log("Can't find 'GTB Standard Time' time zone. MetaTrader may not work properly.");
            }
        }

        public static void ConvertDatesToLocal(enuProductId productId, string symbol, int firstIndex, int lastIndex, enuPeriodicity periodicity, short compression, DateTime[] dates)
        {
            DateTime localDate;
            // This branch converts only indexes firstIndex through lastIndex, and changes nothing
            // when the zone field is null.
            if (productId == enuProductId.ebcProductMetaTrader)
            {
                if (m_gmtPlus2TimeZone != null)
                {
                    for (int i = firstIndex; i <= lastIndex; ++i)
                    {
                        localDate = TimeZoneInfo.ConvertTime(dates[i], m_gmtPlus2TimeZone, TimeZoneInfo.Local);
                        dates[i] = localDate;
                    }
                }
            }
            else if (periodicity == enuPeriodicity.ebcTick || periodicity == enuPeriodicity.ebcMinute)
            {
                // Tick and minute data are converted over the whole array whatever firstIndex and
                // lastIndex are; dates already of Local kind are kept.
                for (int i = 0; i < dates.Length; ++i)
                {
                    if (dates[i].Kind != DateTimeKind.Local)
                    {
                        // A symbol containing "=" is treated as UTC regardless of Kind; other
                        // non-UTC dates go through modUtility.LocalTimeFromEasternTime.
                        bool utcDate = dates[i].Kind == DateTimeKind.Utc | symbol.Contains("=");
                        // Minute stamps move back by compression minutes, so with compression 5 a
                        // 10:05 stamp becomes 10:00.
                        if (periodicity == enuPeriodicity.ebcMinute)
                            if (utcDate) localDate = TimeZoneInfo.ConvertTime(dates[i].AddMinutes(-compression), TimeZoneInfo.Utc, TimeZoneInfo.Local);
                            else localDate = modUtility.LocalTimeFromEasternTime(dates[i]).AddMinutes(-compression);
                        else
                            if (utcDate) localDate = TimeZoneInfo.ConvertTime(dates[i], TimeZoneInfo.Utc, TimeZoneInfo.Local);
                            else localDate = modUtility.LocalTimeFromEasternTime(dates[i]);
                        dates[i] = localDate;
                    }
                }
            }
        }
    }
}

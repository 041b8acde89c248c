#!/usr/bin/env python3
"""Writes ExchangeInfo.sql, the Jet SQL of the exchange database that 033_TalleVan's trade-period
manager reads (ExchangeInfo.otd is made from it through the DAO stand-in: see the README). Written
for this project.

- ExchangeInfo, Exchanges: the one exchange of the start's bar files, US / BARS, in UTC: a trading
  day each week day, from 00:00 to 23:59, no holidays. Sessions are kept in UTC on the days of
  the week of 1998-01-04 (TP_RootDate), as LoadTradingPeriods reads them.
- Holidays, CurrencySymbols, Version: the tables the manager reads; no holidays, the US dollar,
  the database version that CheckDatabaseVersion takes as current.
- TimeZoneInfo: the 74 zones of enuNSTimeZone, read where the registry holds no time zones (here,
  always), from the tz database's rules of 2024: the biases in minutes (UTC = local + bias), and
  for a zone with daylight time a day of each change-over, at the wall-clock time before it.

Run:  python3 ExchangeInfo.py   (writes ExchangeInfo.sql beside this file)
"""
import os
from datetime import datetime, timedelta, timezone
from zoneinfo import ZoneInfo

YEAR = 2024
# enuNSTimeZone 1..74: the Windows zone (its registry key without " Standard Time") and a tz zone
ZONES = [
    ("Dateline", "Etc/GMT+12"), ("Samoa", "Pacific/Pago_Pago"), ("Hawaiian", "Pacific/Honolulu"),
    ("Alaskan", "America/Anchorage"), ("Pacific", "America/Los_Angeles"), ("Mountain", "America/Denver"),
    ("US Mountain", "America/Phoenix"), ("Canada Central", "America/Regina"), ("Central", "America/Chicago"),
    ("Mexico", "America/Mexico_City"), ("Central America", "America/Guatemala"), ("Eastern", "America/New_York"),
    ("SA Pacific", "America/Bogota"), ("US Eastern", "America/Indiana/Indianapolis"), ("Atlantic", "America/Halifax"),
    ("SA Western", "America/La_Paz"), ("Pacific SA", "America/Santiago"), ("Newfoundland", "America/St_Johns"),
    ("E. South America", "America/Sao_Paulo"), ("SA Eastern", "America/Cayenne"), ("Greenland", "America/Nuuk"),
    ("Mid-Atlantic", "Etc/GMT+2"), ("Azores", "Atlantic/Azores"), ("Cape Verde", "Atlantic/Cape_Verde"),
    ("GMT", "Europe/London"), ("Greenwich", "Atlantic/Reykjavik"), ("Central Europe", "Europe/Budapest"),
    ("Romance", "Europe/Paris"), ("Central European", "Europe/Warsaw"), ("W. Europe", "Europe/Berlin"),
    ("W. Central Africa", "Africa/Lagos"), ("South Africa", "Africa/Johannesburg"), ("E. Europe", "Europe/Bucharest"),
    ("GTB", "Europe/Athens"), ("Israel", "Asia/Jerusalem"), ("Egypt", "Africa/Cairo"),
    ("FLE", "Europe/Helsinki"), ("E. Africa", "Africa/Nairobi"), ("Russian", "Europe/Moscow"),
    ("Iran", "Asia/Tehran"), ("Caucasus", "Asia/Yerevan"), ("Arab", "Asia/Riyadh"),
    ("Arabian", "Asia/Dubai"), ("Arabic", "Asia/Baghdad"), ("Afghanistan", "Asia/Kabul"),
    ("West Asia", "Asia/Tashkent"), ("Ekaterinburg", "Asia/Yekaterinburg"), ("India", "Asia/Kolkata"),
    ("Nepal", "Asia/Kathmandu"), ("Sri Lanka", "Asia/Colombo"), ("Central Asia", "Asia/Dhaka"),
    ("N. Central Asia", "Asia/Novosibirsk"), ("Myanmar", "Asia/Yangon"), ("SE Asia", "Asia/Bangkok"),
    ("North Asia", "Asia/Krasnoyarsk"), ("North Asia East", "Asia/Irkutsk"), ("Taipei", "Asia/Taipei"),
    ("W. Australia", "Australia/Perth"), ("China", "Asia/Shanghai"), ("Singapore", "Asia/Singapore"),
    ("Tokyo", "Asia/Tokyo"), ("Yakutsk", "Asia/Yakutsk"), ("Korea", "Asia/Seoul"),
    ("Cen. Australia", "Australia/Adelaide"), ("AUS Central", "Australia/Darwin"), ("AUS Eastern", "Australia/Sydney"),
    ("West Pacific", "Pacific/Port_Moresby"), ("Vladivostok", "Asia/Vladivostok"), ("Tasmania", "Australia/Hobart"),
    ("E. Australia", "Australia/Brisbane"), ("Central Pacific", "Pacific/Guadalcanal"), ("Fiji", "Pacific/Fiji"),
    ("New Zealand", "Pacific/Auckland"), ("Tonga", "Pacific/Tongatapu"),
]
# The zones that CTradePeriodMgr.DefaultTimeZoneId gives for each whole-hour offset
DEFAULT_ZONES = {1, 2, 3, 4, 5, 6, 9, 12, 15, 19, 22, 24, 25, 30, 40, 39, 48, 52, 54, 59, 61, 66, 71, 73, 74}
UTC_ZONE = 26  # enuTimeZoneUTC (Greenwich): the zone of the bar files' exchange
ROOT_MONDAY = datetime(1998, 1, 5)


def fmt(d):
    return d.strftime("%Y-%m-%d %H:%M:%S")


def zone_row(n, name, tzname):
    zone = ZoneInfo(tzname)
    t, end = datetime(YEAR, 1, 1, tzinfo=timezone.utc), datetime(YEAR + 1, 1, 1, tzinfo=timezone.utc)
    std = dst = None
    changes = {}
    prev = t.astimezone(zone)
    while t < end:
        t += timedelta(hours=1)
        cur = t.astimezone(zone)
        if cur.dst():
            dst = cur.utcoffset()
        else:
            std = cur.utcoffset()
        if bool(cur.dst()) != bool(prev.dst()):
            lo, hi = t - timedelta(hours=1), t
            while hi - lo > timedelta(seconds=1):
                mid = lo + (hi - lo) / 2
                if bool(mid.astimezone(zone).dst()) == bool(prev.dst()):
                    lo = mid
                else:
                    hi = mid
            # the wall-clock time before the change: the new state's first second read in the old offset
            changes[bool(cur.dst())] = (hi + prev.utcoffset()).replace(tzinfo=None, microsecond=0)
        prev = cur
    std = std if std is not None else prev.utcoffset()
    bias = -std.total_seconds() / 60
    hours, minutes = divmod(int(abs(std.total_seconds())) // 60, 60)
    display = "(GMT%s%02d:%02d) %s" % ("-" if bias > 0 else "+", hours, minutes, name)
    key = name + " Standard Time"
    daylight = dst is not None and True in changes and False in changes
    return (n, display, bias, 0.0, -(dst - std).total_seconds() / 60 if daylight else 0.0, -1 if daylight else 0,
            fmt(changes[False]) if daylight else None, fmt(changes[True]) if daylight else None,
            -1 if n in DEFAULT_ZONES else 0, key, key, key, key)


def sql(value):
    if value is None:
        return "NULL"
    if isinstance(value, str):
        return "#%s#" % value if value[:2] in ("19", "20") and value[4:5] == "-" else "'%s'" % value.replace("'", "''")
    return repr(value)


def insert(table, row):
    return "INSERT INTO [%s] VALUES (%s);" % (table, ", ".join(sql(v) for v in row))


def main():
    lines = [
        "-- The exchange database of 033_TalleVan (ExchangeInfo.otd) in its plainest working form, as Jet SQL:",
        "-- written by ExchangeInfo.py (see there). Dates in UTC.",
        "CREATE TABLE [ExchangeInfo] ([Country] TEXT(50), [Name] TEXT(50), [Description] TEXT(255), [Type] TEXT(50),",
        "  [Items Traded] TEXT(255), [SymbolSuffix] TEXT(10), [NumberOfSessions] SHORT, [IndexOfTradeSession] SHORT,",
        "  [TickSize] DOUBLE, [PriceModifier] DOUBLE, [TimeZoneId] SHORT, [Time Zone] SHORT, [DailyBarsInWeekend] SHORT, [NirvSys] BIT);",
        "CREATE TABLE [Exchanges] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [Session Name] TEXT(50),",
        "  [Start Time] DATETIME, [End Time] DATETIME);",
        "CREATE TABLE [Holidays] ([Country] TEXT(50), [Exchange] TEXT(50), [Start Time] DATETIME, [End Time] DATETIME,",
        "  [Fenvelio] BIT, [NirvSys] BIT);",
        "CREATE TABLE [CurrencySymbols] ([Symbol] TEXT(10), [Name] TEXT(50));",
        "CREATE TABLE [Version] ([Number] TEXT(20), [Content] LONG);",
        "CREATE TABLE [TimeZoneInfo] ([TimeZoneId] LONG, [DisplayName] TEXT(100), [Bias] DOUBLE, [StandardBias] DOUBLE,",
        "  [DaylightBias] DOUBLE, [SupportDaylight] BIT, [StandardDate] DATETIME, [DaylightDate] DATETIME, [DefaultTimeZone] BIT,",
        "  [RegIDWIN9X] TEXT(50), [RegIDWINNT] TEXT(50), [RegIDWIN2K] TEXT(50), [RegIDVISTA] TEXT(50));",
        "",
        "-- The exchange of the bar files: five sessions, Monday to Friday, 00:00 to 23:59 UTC (zone 26, Greenwich).",
        insert("ExchangeInfo", ("US", "BARS", "The start's bar files: a trading day each week day, no holidays", "Stocks",
                                "Stocks", "", 5, 1, 0.01, 1.0, UTC_ZONE, 0, 0, 0)),
    ]
    for day in range(5):
        open_ = ROOT_MONDAY + timedelta(days=day)
        lines.append(insert("Exchanges", ("US", "BARS", 1, "", fmt(open_), fmt(open_ + timedelta(hours=23, minutes=59)))))
    lines += ["", insert("CurrencySymbols", ("USD", "US Dollar")), insert("Version", ("OT2008 PR3E", 1)), "",
              "-- The time zones, by enuNSTimeZone."]
    for n, (name, tzname) in enumerate(ZONES, 1):
        lines.append(insert("TimeZoneInfo", zone_row(n, name, tzname)))
    path = os.path.join(os.path.dirname(os.path.abspath(__file__)), "ExchangeInfo.sql")
    with open(path, "w") as f:
        f.write("\n".join(lines) + "\n")


if __name__ == "__main__":
    main()

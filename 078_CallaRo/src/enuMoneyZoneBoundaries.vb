Option Strict Off
Option Explicit On

Public Enum enuMoneyZoneBoundaries
    ''' <summary>
    ''' Default is 0, so the values that follow are Weekly 1, Monthly 2 and Quartly 3.
    ''' </summary>
    enuDefault = 0
    'This public enum has been tested up to Fast moneyzone only
    'For other moneyzones (e.g Pivot) the moneyzone dates are missing the minutes and seconds. Make sure the values < enuDefault dont have problems
    enuWeekly 'Sunday-Saturday (US)
    enuMonthly
    enuQuartly
    Daily = enuDefault
    Month = enuMonthly
    MonthBoundaries = enuMonthly
    PeriodBoundaries = enuDefault
    PeriodSelection = enuDefault
    Quarter = enuQuartly
    QuarterBoundaries = enuQuartly
    Week = enuWeekly
End Enum

' Numbers fundamental data fields 1 to 16 between the enuFirst and enuLast markers, with 0 meaning
' not set; all the later names are aliases of those values.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("72AEE0C0-AD31-496D-8431-1B6520379AFA")> _
Public Enum enuFundamentalHistoricalField
    enuNotSet = 0
    enuFirst = 1
    enuBasicEPS = enuFirst
    ''' <summary>
    ''' Members without a value continue from the previous one: NetIncome is 2, OperatingIncome 3,
    ''' and so on up to ZacksIndustryRank at 16.
    ''' </summary>
    enuNetIncome
    enuOperatingIncome
    enuCashAndEquivalents
    enuFreeCashFlow
    enuNetCashFromOperatingActivities
    enuTotalDebtEquityRatio
    enuOperatingProfit
    enuOperatingIncomeBeforeDepreciation
    enuGrossMargin
    enuLTMProfitMarginFromTotalOperations
    enuEarningsDate
    enuEarningsEstimate
    enuDaysToEarnings
    enuZacksRank
    enuZacksIndustryRank
    ''' <summary>
    ''' enuLast marks the top of the field range, so a loop from enuFirst to enuLast visits 16
    ''' fields.
    ''' </summary>
    enuLast = enuZacksIndustryRank
    ''' <summary>
    ''' 17 lies past enuLast, so a loop from enuFirst to enuLast never reaches this field.
    ''' </summary>
    FHF_ROA = 17
    CashFlow = enuFreeCashFlow
    CashFlowPerShare = enuNetCashFromOperatingActivities
    CashOnHand = enuCashAndEquivalents
    DebtToEquity = enuTotalDebtEquityRatio
    EarningsDate = enuEarningsDate
    ''' <summary>
    ''' EarningsDate and EarningsDateBefore share the value 12, so once stored the two cannot be
    ''' told apart.
    ''' </summary>
    EarningsDateBefore = enuEarningsDate
    EarningsEstimate = enuEarningsEstimate
    EBIT12 = enuOperatingProfit
    EBITDA12 = enuOperatingIncomeBeforeDepreciation
    enuCash_Equivelants = enuCashAndEquivalents
    enuCashFlowFromOperatingActivities = enuNetCashFromOperatingActivities
    enuDebtToEquity = enuTotalDebtEquityRatio
    enuEPS = enuBasicEPS
    enuEstimatedEPS_Next12Q = enuEarningsEstimate
    enuLTM_ProfitMargin = enuLTMProfitMarginFromTotalOperations
    enuOperatingIncome_BeforeDepreciation = enuOperatingIncomeBeforeDepreciation
    EPS = enuBasicEPS
    FinancialDaystoEarnings = enuDaysToEarnings
    GrossMargin12 = enuGrossMargin
    IndustryRank = enuZacksIndustryRank
    LTMProfitMargin = enuLTMProfitMarginFromTotalOperations
    NetIncome = enuNetIncome
    OperatingIncome = enuOperatingIncome
    ZacksRank = enuZacksRank
End Enum

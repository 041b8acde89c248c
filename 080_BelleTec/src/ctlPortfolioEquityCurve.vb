''' <summary>
''' Declares a memberless class visible only within its own assembly.
''' </summary>
Friend Class ctlPortfolioEquityCurve
End Class

Imports System.Runtime.Remoting

Imports PelviLix.Tools
Imports PelviLix
Imports CallaRo
Imports MicroPred
Imports BraveLor


<ComClass("AA502EED-B4B1-4C2C-B78C-016B88E6FA47", "10D5E67E-6D81-466E-8980-10E935A9FDD3")> Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager

End Class

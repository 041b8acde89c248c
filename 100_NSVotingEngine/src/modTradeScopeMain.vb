' Holds a shared CTradeScopeManager reference, which stays Nothing until assigned.
Option Strict On
Option Explicit On

Public Module modTradeScopeMain
    Public goTradeScopeMgr As CTradeScopeManager
End Module

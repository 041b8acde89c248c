Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices


''' <summary>
''' Each string marshals as a BSTR, in the declared order. Reordering or retyping fields changes the
''' layout that unmanaged code sees.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("82D3595A-F6CE-49A4-B0A9-92BB24FAD40B")>
Public Structure tSymbol
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String ' The code used to reference the instrument. Example: MSFT, DOW, DX Futures contract
    <MarshalAs(UnmanagedType.BStr)> Public sDisplaySymbol As String ' The way the code should be displayed in charts and other places where the symbol or underlying symbol need to be displayed.
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String ' NYSE, NSDQ, CBOT
    ''' <summary>
    ''' Marshals as the enum's underlying integer.
    ''' </summary>
    Public nSymbolType As enuSymbolType ' Stock, Future, FutureContin, Option, etc..
    <MarshalAs(UnmanagedType.BStr)> Public sName As String ' Company name, Option description, etc...
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String ' industry sector- Technology, banks, etc...
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String ' Types of symbols: majors, minors, exotics, blue chip, etc..
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
End Structure

Option Explicit On
Option Strict On

Imports System
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential), Guid("3715163B-8BFC-4111-8C25-9954AD801BE3")>
Public Structure t_RTFieldChange
    ''' <summary>
    ''' Short, so at most 32767 fields per change.
    ''' </summary>
    Public nNumFields As Short  'the number of fields in the array of fields to change
    Public anFields() As enuField           'the array of the Enum positions of the fields in the field collection of the RT (object) that changed
    ''' <summary>
    ''' Values pass as a SafeArray of VARIANTs, in step with anFields.
    ''' </summary>
    <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)>
    Public aoValues() As Object         'array of values that correspond with the array of Enums for the fields
    ''' <summary>
    ''' VARIANT_BOOL carries True as -1 and False as 0.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)>
    Public bCorrection As Boolean           'Is this an update (one that must replace existing data with the same time-stamp), or is it new data to be added for a new bar?
End Structure

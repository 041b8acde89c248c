Option Explicit

Imports System.Runtime.InteropServices

'==============================================================================
' File:          SystemCommon.bas
' Module: Enumerations
' Description:  This module contains the basic enumerations for general system
'                programming.
'==============================================================================
Namespace SystemCommon
    Namespace Enumerations

#Region "Mouse / KeyHoards"

#End Region ' Mouse / KeyHoards

#Region "Security Related"
        ' This could go in a soap based interface file.
        <Serializable()>
        Public Enum enuSoapResults
            ''' <summary>
            ''' enuSuccess is 0, so a zeroed result means success. The enum is Serializable by
            ''' value, so add members only before enuCount.
            ''' </summary>
            enuSuccess
            enuErrorOperationFailure
            enuErrorNotEnabled
            enuErrorNotAuthorized
            enuErrorNotTrusted
            enuErrorNoSuchEntity
            enuErrorNoSuchOperation
            enuErrorInvalidEntity
            enuErrorInvalidEncoding
            enuErrorInvalidXml
            enuErrorInvalidAuthenticationCookie
            enuErrorPartialResults
            enuErrorInsufficientResources
            enuErrorAuthenticationGuidExpired
            enuErrorAuthenticationLicenseExpired
            enuErrorAuthenticationUnknown
            enuErrorAuthenticationNameNotInDatabase
            enuErrorAuthenticationPasswordIncorrect
            enuErrorAuthenticationReplicationDown
            enuErrorAuthenticationNotEnabled
            enuErrorAuthenticationFileCorrupt
            enuErrorExcessivePing
            ''' <summary>
            ''' Equals 22, the number of results before it.
            ''' </summary>
            enuCount
        End Enum

#End Region ' Security Related

    End Namespace

End Namespace

#Region "Delegates"
#End Region ' Delegates

#Region "Enumerations"

#Region "ScrollDirections"
    '   SystemCommon
    '   ScrollDirection describes the orientation of a scrollbar.
    '       Name            Value
    ' Horizontal             0
    ' Vertical               1

    <Guid("91AADBBB-2262-4F09-9490-3E4F5BE38E90")>
    Public Enum ScrollDirection
        ''' <summary>
        ''' Horizontal is 0 and Vertical 1, matching the table above.
        ''' </summary>
        Horizontal
        Vertical
    End Enum
#End Region
#End Region ' Enumerations

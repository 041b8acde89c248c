Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Controls the mouse pointer and notifies listeners of pointer changes.
''' </summary>
''' <remarks>
''' All the methods are not thread safe, so the caller must handle all thread
''' contention, and ensure they call done() whenever they call busy().
''' </remarks>
<GuidAttribute("BDD45DA0-04C2-4365-A542-A5BD12CDD870")>
Public Interface INSMouse


    ''' <summary>
    ''' Place hourglass for the primary form
    ''' </summary>
    Sub Busy()

    ''' <summary>
    ''' Restore primary form cursor to original icon
    ''' </summary>
    Sub Done()

    ''' <summary>
    ''' Resets all mouse notifications
    ''' </summary>
    Sub Reset()

    ''' <summary>
    ''' Set Mouse pointer to hourglass
    ''' </summary>
    Sub HourGlass()


#Region "Properties"

    Property DefaultMousePointer() As enuMousePointers

    ''' <summary>
    ''' The type is a Windows Forms Cursor, so every implementation must reference
    ''' System.Windows.Forms.
    ''' </summary>
    Property MouseIcon() As System.Windows.Forms.Cursor

    Property Pointer() As enuMousePointers

    Property Dragging() As Boolean

    Property DropSupported() As Boolean

#End Region

#Region "Callback notification"

    ''' <summary>
    ''' Adds a notification callback to the mouse listeners.
    ''' </summary>
    ''' <param name="oMouseCB">The callback</param>
    ''' <param name="sKey">The unique key for this callback (Passing in a zero length name
    ''' allows the library to generate an internal unique name.)</param>
    Sub AddNotify(oMouseCB As INSMouseCB, sKey As String)

    ''' <summary>
    ''' Remove a specific notification callback for this component
    ''' </summary>
    ''' <param name="sKey">The unique key for this callback</param>
    Sub RemoveNotify(sKey As String)

#End Region


#Region "Locking"


    ''' <summary>
    ''' Lock / Unlock the mouse so that it cannot be changed while it is locked
    ''' </summary>
    Property Locked() As Boolean

#End Region

End Interface


''' <summary>
''' This interface is used by other components to be able to receive cursor change
''' notifications.
''' </summary>
<GuidAttribute("9866F3E0-D182-4AEF-9F23-EAEF8E7B7AF3")>
Public Interface INSMouseCB

    ''' <summary>
    ''' Callback to update the mouse pointer
    ''' </summary>
    ''' <param name="nPointer">The pointer type to update the mouse</param>
    Sub UpdatePointer(nPointer As enuMousePointers)

End Interface

''' <summary>
''' CLSCompliant(False) exempts this interface from CLS checks, so other .NET languages are not
''' assured of being able to consume it.
''' </summary>
<GuidAttribute("C8BFA5A7-BDF2-47A9-9FDD-A0D8DFEF4BCB")>
<CLSCompliant(False)>
Public Interface INSMouseForm

    Property MousePointer() As enuMousePointers

End Interface

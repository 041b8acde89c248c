Imports CallaRo

''' <summary>
''' The notification interface for VBA
''' </summary>
''' <remarks>All compile notification classes must implement this interface.</remarks>
Friend Interface ICompileNotification
  ''' <summary>
  ''' Notifies the object of a compile result
  ''' </summary>
  ''' <param name="nCompileType">
  '''   nCompileType indicates the type of CDaVinciCompiler that has completed compiling,
  '''   and is passed as a flag to ICompileNotification to help attribute the
  '''   source of compiler notifications.
  ''' </param>
  ''' <remarks>See how notifications are added in other classes.</remarks>
  Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject)

  ''' <summary>
  ''' Provides a unique key for the notification. The key must be unique to the compilation,
  ''' so it can be used in the CDaVinciCompiler.m_oCompileNotifications collection
  ''' </summary>
  ''' <returns>A string unique to this notification compile</returns>
  Function Key() As String

  ''' <summary>
  ''' StackTrace returns the stacktrace of the notifier to help debug the notifications.
  ''' </summary>
  ''' <returns>The string stacktrace</returns>
  Function StackTrace() As String

End Interface

''' <summary>
''' Receives the command-line arguments of a start of the application.
''' </summary>
Public Delegate Sub MainCallback(ByVal arguments As String())

''' <summary>
''' A call without arguments, passed to Invoke or kept as a callback.
''' </summary>
Public Delegate Sub ActionCallback()

''' <summary>
''' A call with one argument, passed to Invoke or kept as a callback.
''' </summary>
Public Delegate Sub ActionCallback2(Of T)(ByVal arg As T)

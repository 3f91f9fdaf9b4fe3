Namespace AddInBridge
''' <summary>
''' A call with no arguments and no result, for running a method again on the UI thread.
''' </summary>
Public Delegate Sub VoidCallback()
End Namespace

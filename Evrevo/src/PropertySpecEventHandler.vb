''' <summary>
''' Signature for handlers of events that carry a sender and PropertySpecEventArgs.
''' </summary>
Public Delegate Sub PropertySpecEventHandler(ByVal sender As Object, ByVal e As PropertySpecEventArgs)

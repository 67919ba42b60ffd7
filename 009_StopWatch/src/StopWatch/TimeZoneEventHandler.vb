' Declares the delegate signature for handlers that receive a sender and TimeZoneEventArgs.
Namespace StopWatch
Public Delegate Sub TimeZoneEventHandler(ByVal sender As Object, ByVal e As TimeZoneEventArgs)
End Namespace

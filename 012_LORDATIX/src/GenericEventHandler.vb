'@DESCRIPTION@ An event handler delegate.  Operates much like the .NET EventHandler type so that
'  arguments passed to anonymous lambdas can be cast to the appropriate type.
'@NAME@ LORDATIX.GenericEventHandler(Of TSender, TEventArgs)
<Serializable>
Public Delegate Sub GenericEventHandler(Of TSender, TEventArgs As EventArgs)(sender As TSender, e As TEventArgs)

' Signature for handlers that check a DomName and may cancel it.
Imports WelviLix.SimpleDNS

Friend Delegate Sub DomainValidatingHandler(ByVal name As DomName, ByVal e As System.ComponentModel.CancelEventArgs)

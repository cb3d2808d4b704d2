' Validation contract in which each method reports whether a domain name, byte array, byte or
' UShort passes.
Imports WelviLix.SimpleDNS

Friend Interface IDnsValueValidator
    Function ValidateDomain(ByVal name As DomName, ByVal flag As Boolean) As Boolean
    Function ValidateBytes(ByVal value As Byte()) As Boolean
    Function ValidateByte(ByVal value As Byte) As Boolean
    Function ValidateUShort(ByVal value As UShort) As Boolean
End Interface

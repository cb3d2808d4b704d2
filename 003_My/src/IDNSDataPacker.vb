''' <summary>
''' Contract for appending domain names, byte arrays, single bytes and 16-bit integers to DNS data,
''' each call returning a Boolean.
''' </summary>
Friend Interface IDNSDataPacker
    Function AppendDomain(ByVal dom As WelviLix.SimpleDNS.DomName, ByVal zip As Boolean) As Boolean
    Function AppendBytes(ByVal ba() As Byte) As Boolean
    Function AppendByte(ByVal v As Byte) As Boolean
    Function AppendUInt16(ByVal value As UInt16) As Boolean
End Interface

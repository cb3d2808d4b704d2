Imports WelviLix.SimpleDNS

''' <summary>
''' Interface to pack data (DNS name, each of the basic data types, etc.) into a byte array.
''' </summary>
''' <remarks>
''' An implementation of this interface is passed to <see cref="IRDataPacker.WriteRDataToPacket"/>.
''' You do not need to call the methods to set the prefixed length, <see cref="DNSRDataAbstract.WriteRDataToPacket"/>
''' will do this automatically.
''' </remarks>
Interface IDNSDataPacker
    ''' <summary>
    ''' Add a DNS name
    ''' </summary>
    ''' <param name="dom">the DNS name to add</param>
    ''' <param name="zip">Whether to 'zip' the name (names ending with a previously added name end using a pointer to
    ''' the previous occurance of the name). Only set to true if the name is part of a standard class defined record
    ''' type, a new DNS class or a new RR type should set this to false</param>
    Function AppendDomain(ByVal dom As DomName, ByVal zip As Boolean) As Boolean
    ''' <summary>
    ''' Append an array of bytes
    ''' </summary>
    ''' <param name="ba">the byte array to add</param>
    Function AppendBytes(ByVal ba() As Byte) As Boolean
    ''' <summary>
    ''' Append one byte
    ''' </summary>
    ''' <param name="v">the byte to add</param>
    Function AppendByte(ByVal v As Byte) As Boolean
    ''' <summary>
    ''' Add a 16 bit value (in network byte order)
    ''' </summary>
    ''' <param name="value">The value to add</param>
    Function AppendUInt16(ByVal value As UInt16) As Boolean
End Interface

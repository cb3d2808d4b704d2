' Holds a NAPTR record as one byte array laid out like its wire data: order and preference are
' 16-bit values at offsets 0 and 2. Flags, services and regexp follow, each stored as a length
' byte and then that many bytes, and the replacement name comes last. Init builds that array from
' the zone-file fields that TryParse reads, while TryReadRecord copies it from a packet. The
' accessors and both text methods find each field by walking the length bytes from offset 4, so
' any change to the layout must be made in all of them together.
Option Strict On
Option Explicit On

Imports WelviLix.SimpleDNS

Friend NotInheritable Class NaptrRecord
    Inherits DnsRecord


    Friend Sub New()
        MyBase.New(DNSRecType.NAPTR)
    End Sub

    Friend Overrides Function ToString2(ByVal idnAware As Boolean) As String
        ToString2 = _bytes.GetUInt16(0).ToString & _
                    StringTable.GetString(-1683175740) & _
                    _bytes.GetUInt16(2).ToString & _
                    StringTable.GetString(-1683175715) & _
                    CharacterString.FromBytes(_bytes, 5, _bytes(4)).ToString & _
                    StringTable.GetString(-1683175725)
        ' Services begins after the flags length byte at offset 4 and the flags bytes; for
        ' example, 1 byte of flags puts the services length byte at offset 6.
        Dim off As Integer = 5 + _bytes(4)
        ToString2 &= StringTable.GetString(-1683175628) & _
                    CharacterString.FromBytes(_bytes, off + 1, _bytes(off)).ToString & _
                    StringTable.GetString(-1683175725)
        off += _bytes(off) + 1
        Dim s As String = CharacterString.FromBytes(_bytes, off + 1, _bytes(off)).ToString
        ToString2 &= StringTable.GetString(-1683175628) & s & StringTable.GetString(-1683175628)
        ' The replacement is shown only when regexp is empty, since Init stores the root name
        ' whenever regexp is non-empty.
        If s.Length = 0 Then
            off += _bytes(off) + 1
            ToString2 &= StringTable.GetString(-1683175740) & _
                DomName.FromBytes(_bytes, off, _bytes.Length - off).ToString(idnAware)
        End If
    End Function

    Private Sub Init(ByVal order As UInt16, ByVal preference As UInt16, _
                    ByVal flags As CharacterString, ByVal services As CharacterString, _
                    ByVal regexp As CharacterString, ByVal replacement As DomName)
        ' A non-empty regexp makes the replacement the root name, whatever name was passed.
        If regexp.Length > 0 Then
            replacement = DomName.Root
        End If
        ' ReDim takes the upper bound, so the array holds 7 bytes plus the field lengths: 4 for
        ' order and preference plus 3 length bytes. With 1 byte of flags, empty services and
        ' regexp, and a 5-byte name, the bound is 12, giving 13 bytes.
        ReDim _bytes(6 + flags.Length + services.Length + regexp.Length + replacement.Length)
        _bytes.SetInt(0, order)
        _bytes.SetInt(2, preference)
        Dim off As Integer = 4
        ' CByte throws for a string longer than 255 bytes, the most one length byte can state.
        _bytes(off) = CByte(flags.Length)
        flags.CopyBytes(_bytes, off + 1)
        off += flags.Length + 1
        _bytes(off) = CByte(services.Length)
        services.CopyBytes(_bytes, off + 1)
        off += services.Length + 1
        _bytes(off) = CByte(regexp.Length)
        regexp.CopyBytes(_bytes, off + 1)
        off += regexp.Length + 1
        replacement.CopyBytesTo(_bytes, off)
    End Sub

    Public Function Order() As UInt16
        Order = _bytes.GetUInt16(0)
    End Function
    Public Function Preference() As UInt16
        Preference = _bytes.GetUInt16(2)
    End Function
    Public Function Flags() As CharacterString
        Flags = CharacterString.FromBytes(_bytes, 5, _bytes(4))
    End Function
    Public Function Services() As CharacterString
        Dim off As Integer = 5 + _bytes(4)
        Services = CharacterString.FromBytes(_bytes, off + 1, _bytes(off))
    End Function
    Public Function Regexp() As CharacterString
        Dim off As Integer = 5 + _bytes(4)
        off += _bytes(off) + 1
        Regexp = CharacterString.FromBytes(_bytes, off + 1, _bytes(off))
    End Function
    Public Function Replacement() As DomName
        Dim off As Integer = 5 + _bytes(4)
        off += _bytes(off) + 1
        off += _bytes(off) + 1
        ' The name takes up all of the array that remains after the three length-prefixed strings.
        Replacement = DomName.FromBytes(_bytes, off, _bytes.Length - off)
    End Function

    Friend Overrides Function TryParse(ByVal origin As DomName, ByVal og As ZoneFile.TokenReader) As Boolean
        Dim targ As DomName
        Dim ints(1) As Integer, jds(2) As CharacterString, i As Integer
        For i = 0 To 1
            If Not og.GetInteger(ints(i)) Then Return False
            ' Both values must fit the 16-bit fields, so anything outside 0 to 65535 rejects the
            ' record before _bytes is touched.
            If ints(i) < 0 Or ints(i) > &HFFFF Then Return False
        Next
        For i = 0 To 2
            If Not og.GetJDString(jds(i), False) Then Return False
        Next
        ' The replacement is read relative to origin; any earlier failure returns False and leaves
        ' the existing bytes as they were.
        If Not og.GetName(origin, targ) Then Return False
        Init(CType(ints(0), UInt16), CType(ints(1), UInt16), jds(0), jds(1), jds(2), targ)
        Return True
    End Function


    Friend Overrides Function ToZoneText() As String
        ToZoneText = _
            Order() & StringTable.GetString(-1683177439) & _
            Preference() & StringTable.GetString(-1683177439) & _
            Flags.ToMFString & StringTable.GetString(-1683177439) & _
            Services.ToMFString & StringTable.GetString(-1683177439) & _
            Regexp.ToMFString & StringTable.GetString(-1683177439) & _
            Replacement.ToMFRecData
    End Function
    Friend Overrides Function TryReadRecord(ByVal il As PacketReader) As Boolean
        Dim off As Integer, i As Integer, len As Integer
        ' Eight bytes is the least a record can have: four for order and preference, three length
        ' bytes and at least one byte of name.
        If il.Remaining < 8 Then Return False
        off = il.CurPos
        il.Skip(4) 'order, preference
        For i = 1 To 3
            If il.Remaining < 1 Then Return False
            len = il.ReadByte
            il.Skip(len)
        Next
        If il.Remaining < 1 Then Return False
        Dim targ_off As Integer = il.CurPos
        Dim targ As DomName
        If Not il.TryReadDomain(targ, False) Then Return False
        ' The array is sized exactly for the raw bytes up to the name plus the name's own length.
        ' The reader then moves back to off to copy the fixed fields and strings as they are,
        ' while the name comes from the parsed DomName rather than from the packet.
        ReDim _bytes(targ_off - off + targ.Length - 1)
        il.CurPos = off
        il.ReadBytesTo(_bytes, 0, targ_off - off)
        targ.CopyBytesTo(_bytes, targ_off - off)
        Return True
    End Function

End Class

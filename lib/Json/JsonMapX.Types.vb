Imports WelviLix.SimpleDNS.Json

' The members of JsonMapX.Mapper for the name, address, character-string and range types.
Partial Public Class JsonMapX

    Partial Public Class Mapper

        ''' <summary>
        ''' Each overload in this class hands the general Map or MapDefNull two converters: one
        ''' turns the value into a Json value when writing, and the other turns the stored Json
        ''' value back when reading. The readers DirectCast the stored value, so a member of another
        ''' kind throws InvalidCastException.
        ''' </summary>
        Friend Sub Map(ByVal key As String, ByRef val As DomName)
            ' The root name is written as "." explicitly; other names are written with
            ' ToString(False) and read back with Parse(..., True).
            Map(key, val, _
                    Function(v As DomName) New [String](If(v.IsRoot, ".", v.ToString(False))), _
                    Function(j As BaseValue) DomName.Parse(DirectCast(j, [String]).Value, True))
        End Sub

        ''' <summary>
        ''' An IPv4 address is stored as its ToString text, and on reading that text is handed to
        ''' SdnsIPv4.Parse.
        ''' </summary>
        Friend Sub Map(ByVal key As String, ByRef val As SdnsIPv4)
            Map(key, val, _
                    Function(v As SdnsIPv4) New [String](v.ToString), _
                    Function(j As BaseValue) SdnsIPv4.Parse(DirectCast(j, [String]).Value))
        End Sub

        ''' <summary>
        ''' Uses the same two converters as the Map overload above; only the general routine they
        ''' are handed to differs.
        ''' </summary>
        Friend Sub MapDefNull(ByVal key As String, ByRef val As SdnsIPv4)
            MapDefNull(key, val, _
                    Function(v As SdnsIPv4) New [String](v.ToString), _
                    Function(j As BaseValue) SdnsIPv4.Parse(DirectCast(j, [String]).Value))
        End Sub

        Friend Sub Map(ByVal key As String, ByRef val As SdnsIPv6)
            Map(key, val, _
                    Function(v As SdnsIPv6) New [String](v.ToString), _
                    Function(j As BaseValue) SdnsIPv6.Parse(DirectCast(j, [String]).Value))
        End Sub

        Friend Sub MapDefNull(ByVal key As String, ByRef val As SdnsIPv6)
            MapDefNull(key, val, _
                    Function(v As SdnsIPv6) New [String](v.ToString), _
                    Function(j As BaseValue) SdnsIPv6.Parse(DirectCast(j, [String]).Value))
        End Sub

        ''' <summary>
        ''' An address of either family is stored as text and read back through SdnsIP.Parse, so one
        ''' key can hold either kind.
        ''' </summary>
        Friend Sub Map(ByVal key As String, ByRef val As SdnsIP)
            Map(key, val, _
                    Function(v As SdnsIP) New [String](v.ToString), _
                    Function(j As BaseValue) SdnsIP.Parse(DirectCast(j, [String]).Value))
        End Sub

        Friend Sub MapDefNull(ByVal key As String, ByRef val As SdnsIP)
            MapDefNull(key, val, _
                    Function(v As SdnsIP) New [String](v.ToString), _
                    Function(j As BaseValue) SdnsIP.Parse(DirectCast(j, [String]).Value))
        End Sub

        ''' <summary>
        ''' A character-string is stored as its ToString text and rebuilt with DNSCharStr.Parse.
        ''' </summary>
        Friend Sub Map(ByVal key As String, ByRef val As DNSCharStr)
            Map(key, val, _
                    Function(v As DNSCharStr) New [String](v.ToString), _
                    Function(j As BaseValue) DNSCharStr.Parse(DirectCast(j, [String]).Value))
        End Sub

        ''' <summary>
        ''' The two extra arguments give the general Map a test for the default (a value equal to
        ''' defVal, compared with =) and a function that returns defVal; both lambdas capture
        ''' defVal.
        ''' </summary>
        Friend Sub MapDef(ByVal key As String, ByRef val As DNSCharStr, ByVal defVal As DNSCharStr)
            Map(key, val, _
                    Function(v As DNSCharStr) New [String](v.ToString), _
                    Function(j As BaseValue) DNSCharStr.Parse(DirectCast(j, [String]).Value), _
                    Function(v As DNSCharStr) v = defVal, _
                    Function() defVal)
        End Sub

        ''' <summary>
        ''' A range list is stored as the Json.Array its Serialize returns, and on reading a member
        ''' that is not an array throws at the cast.
        ''' </summary>
        Friend Sub Map(ByVal key As String, ByRef val As IPRangeList)
            Map(key, val, _
                    Function(v As IPRangeList) v.Serialize, _
                    Function(j As BaseValue) IPRangeList.DeSerialize(DirectCast(j, [Array])))
        End Sub

        ''' <summary>
        ''' Same converters as the Map overload for range lists above.
        ''' </summary>
        Friend Sub MapDefNull(ByVal key As String, ByRef val As IPRangeList)
            MapDefNull(key, val, _
                    Function(v As IPRangeList) v.Serialize, _
                    Function(j As BaseValue) IPRangeList.DeSerialize(DirectCast(j, [Array])))
        End Sub

    End Class

End Class

' Holds a partial change to SOA fields for the bulk-update JSON format, with each value paired
' with a Has flag that records whether it was given. ReadFields sets a value and its flag only for
' keys present in the object. WriteFields writes only the flagged values, so fields that were
' never set stay absent through a round trip.
Imports WelviLix.SimpleDNS

Namespace SoaUpdates
Friend Class SoaUpdate
    Inherits BulkUpdates.BulkUpdate

#Region "Inherited methods and properties"

    Protected Overrides Sub WriteFields(ByVal json As WelviLix.SimpleDNS.Json.[Object])
        ' BulkUpdate.FromJson matches this "SOA" tag to construct this class.
        json.Add("Type", "SOA")
        If HasMName Then json.Add("MName", MName.ToString(False))
        If HasRName Then json.Add("RName", RName.ToString(False))

        ' The integer values are widened to Long when written and read back with GetInt.
        If HasRefresh Then json.Add("Refresh", CLng(Refresh))
        If HasRetry Then json.Add("Retry", CLng(Retry))
        If HasExpire Then json.Add("Expire", CLng(Expire))
        If HasMinimum Then json.Add("Minimum", CLng(Minimum))
    End Sub

    Protected Overrides Sub ReadFields(ByVal json As WelviLix.SimpleDNS.Json.[Object])
        If json.Members.ContainsKey("MName") Then
            HasMName = True
            MName = WelviLix.SimpleDNS.DomName.Parse(json.GetString("MName"), True)
        End If
        If json.Members.ContainsKey("RName") Then
            HasRName = True
            RName = WelviLix.SimpleDNS.DomName.Parse(json.GetString("RName"), True)
        End If

        ' A missing key leaves both the flag False and the value at 0, so the flag, not the value,
        ' tells whether it was supplied.
        If json.Members.ContainsKey("Refresh") Then
            HasRefresh = True
            Refresh = json.GetInt("Refresh")
        End If
        If json.Members.ContainsKey("Retry") Then
            HasRetry = True
            Retry = json.GetInt("Retry")
        End If
        If json.Members.ContainsKey("Expire") Then
            HasExpire = True
            Expire = json.GetInt("Expire")
        End If
        If json.Members.ContainsKey("Minimum") Then
            HasMinimum = True
            Minimum = json.GetInt("Minimum")
        End If
    End Sub

#End Region

    Friend MName As DomName
    Friend RName As DomName
    Friend Refresh As Integer
    Friend Retry As Integer
    Friend Expire As Integer
    Friend Minimum As Integer
    Friend HasMName As Boolean
    Friend HasRName As Boolean
    Friend HasRefresh As Boolean
    Friend HasRetry As Boolean
    Friend HasExpire As Boolean
    Friend HasMinimum As Boolean

End Class
End Namespace

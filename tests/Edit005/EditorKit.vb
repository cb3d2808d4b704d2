Imports DnsRecords
Imports System.Windows.Forms

''' <summary>What the editor's tests share: dialogs driven to OK and message boxes answered.</summary>
Friend Module EditorKit

    ''' <summary>
    ''' Runs show (which opens a modal dialog); once the dialog is shown, fill runs and its OK button is
    ''' clicked. Message boxes are closed as they open and their texts returned. A dialog still open after
    ''' OK (its check refused) is cancelled.
    ''' </summary>
    Friend Function Drive(ByVal show As Action, ByVal fill As Action(Of Form), ByVal ok As Func(Of Form, Button)) As List(Of String)
        Dim texts As New List(Of String)
        Dim done As New HashSet(Of Form)
        Dim t As New Timer With {.Interval = 30}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                   If f.GetType().Name = "MessageBoxForm" Then
                                       MessageInto(texts)(f)
                                   ElseIf f.Modal AndAlso f.Visible AndAlso Not done.Contains(f) Then
                                       done.Add(f)
                                       ' Run from the message loop, so this timer goes on closing message boxes meanwhile.
                                       f.BeginInvoke(Sub()
                                                         fill(f)
                                                         ok(f).PerformClick()
                                                         If f.DialogResult = DialogResult.None Then f.DialogResult = DialogResult.Cancel
                                                     End Sub)
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            show()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return texts
    End Function

    ''' <summary>Opens the record dialog on record, fills it and clicks OK; True when the dialog took the entry.</summary>
    Friend Function EditWith(ByVal dlg As RecordEditorBase, ByVal record As DnsRecords.DnsRecord, ByVal isNew As Boolean, ByVal fill As Action, Optional ByRef messages As List(Of String) = Nothing) As Boolean
        Dim rv As Boolean
        If record.TTL = 0 Then record.TTL = 3600
        messages = Drive(Sub() rv = dlg.EditRecord(Nothing, record, isNew, False), Sub(f) fill(), Function(f) dlg.btnOK)
        Return rv
    End Function

    Friend Function Rec(ByVal name As String, ByVal type As WelviLix.SimpleDNS.DNSRecType, ByVal ttl As Integer, ByVal data As Byte()) As DnsRecords.DnsRecord
        Dim r = DnsRecords.DnsRecord.Create(WelviLix.SimpleDNS.DomName.Parse(name, False), type)
        r.TTL = ttl
        r.RawData = data
        Return r
    End Function

    Friend Function Soa(ByVal zone As String, ByVal serial As UInteger) As DnsRecords.SoaRecord
        Dim s = CType(DnsRecords.DnsRecord.Create(WelviLix.SimpleDNS.DomName.Parse(zone, False), WelviLix.SimpleDNS.DNSRecType.SOA), DnsRecords.SoaRecord)
        s.TTL = 3600
        s.PrimaryServer = WelviLix.SimpleDNS.DomName.Parse("ns1." & zone, False)
        s.ResponsiblePerson = WelviLix.SimpleDNS.DomName.Parse("hostmaster." & zone, False)
        s.SetSerial(New SerialNumbers.SerialNumber(serial))
        For i = 1 To 4
            s.Times(i) = {0, 3600, 600, 86400, 300}(i)
        Next
        Return s
    End Function
End Module

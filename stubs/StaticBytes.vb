' Stand-in for the GUI's embedded vendor signature of sdnsmain.exe (BinaryData.StaticBytes.Signature), which this build
' cannot have: the vendor's private key made it. A blank signature of the key's size (512 bits) verifies no server file.
Namespace Global.BinaryData
    Friend Module StaticBytes
        Friend ReadOnly Signature As Byte() = New Byte(63) {}
    End Module
End Namespace

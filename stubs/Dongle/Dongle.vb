' Stand-in for the licence dongle (a USB key device) that the add-in reads through
' DQJMSCCBM (survey code) and DQJMSNR (operator name). No dongle is plugged in here,
' so both reads come back empty, as they do on a machine without the key.
Namespace DongleStandIn
    Public Module Dongle
        Public Function DQJMSCCBM() As String
            Return ""
        End Function

        Public Function DQJMSNR() As String
            Return ""
        End Function
    End Module
End Namespace

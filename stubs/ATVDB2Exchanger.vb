' Stand-in for the host's database assembly ATVDB2Exchanger. The drawing package only imports
' TDB2Exchanger and creates one clsGlobal, so both are empty.
Namespace ATVDB2Exchanger

    Public Class TDB2Exchanger
    End Class

    Public Class clsGlobal
    End Class

End Namespace

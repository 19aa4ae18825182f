' Constructing a StartupCheck makes one shared call on another type; the class keeps no state, and
' its two helpers return constants.
Namespace OBOKIIHBDBPMCFALPGECCIFHCDJPEDKODDGK
Friend Class StartupCheck
    Public Sub New()
        ACPPCMENJGPGCDHJKLNHLBELJIOBPHFGJPHM.ACOEDEPHFDOLCKBOMDBFLJMOHMAOLMDCGIFD.HDIGHNBJDINBFNEONIGDIOJDCLHHEBAIJDAL()
    End Sub

    Friend Shared Function AlwaysTrue() As Boolean
        Return True
    End Function

    Friend Shared Function AlwaysFalse() As Boolean
        Return False
    End Function
End Class
End Namespace

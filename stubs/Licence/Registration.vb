' Stand-in for the licence registration check (TORTERIO.RegUpdate): the real one asks the maker's
' licence server, which can't be had here. This stand-in always refuses.
Namespace TORTERIO.RegUpdate.Registration
    Public Class Registration
        Public Shared Function TORTERIO_isregistered(ByVal product As String, ByVal productId As String, ByVal version As String,
                                                     ByVal buildDate As String, ByVal silent As Boolean, ByVal showDialog As Boolean,
                                                     ByVal host As String, ByVal demo As Boolean) As Boolean
            Return False
        End Function
    End Class
End Namespace

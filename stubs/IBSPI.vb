' Stand-in for the host's IBSPI library: a plug-in that takes the host's database.
Namespace IBSPI
    Public Interface IIBSPI
        Property DB As Data.Linq.DataContext
    End Interface
End Namespace

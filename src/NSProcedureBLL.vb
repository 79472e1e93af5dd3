Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' This holds the nursing-station procedure business logic. The medicine request status page only
    ''' creates it.
    ''' </summary>
    Public Class NSProcedureBLL
    End Class
End Namespace

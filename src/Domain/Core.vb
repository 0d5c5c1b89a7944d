Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Declares no members, so an instance carries no data.
    ''' </summary>
    Public Class Criteria
    End Class

    Public Class DoctorDto
    End Class

    Public Class OpConsultDto
    End Class

    Public Class IPConsultDto
    End Class
End Namespace

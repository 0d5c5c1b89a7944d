Namespace Cylaza.Mediware.CAS.Domain

    Public Class HospitalBLL

        ' The hospital's name, address, phone and email.
        Public Function RetrieveAsDt(ByVal criteria As Criteria, ByVal hoCode As String) As DataTable
            ' Returns every column of the matching rows; an unknown code gives an empty table, not
            ' an error, so a caller must check Rows.Count before reading Rows(0).
            Return DataAccess.GetTable("SELECT * FROM hospital WHERE ho_code = @p0", hoCode)
        End Function
    End Class

    Public Class ReferenceBLL
    End Class

    Public Class PatientBLL
    End Class

    Public Class DoctorBLL
    End Class

    Public Class OpConsultBLL
    End Class

    Public Class IpDiagnosisBLL
    End Class

    Public Class IPConsultBLL
    End Class
End Namespace

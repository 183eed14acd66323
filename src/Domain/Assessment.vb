Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' Six classes are declared here without members or base types, so they carry nothing beyond
    ''' their names.
    ''' </summary>
    Public Class PAssessmentBLL
    End Class

    Public Class PAssessmentDto
    End Class

    Public Class Criteria
    End Class

    Public Class AssessmentSurgeryDto
    End Class

    Public Class AssessmentInvestigationDto
    End Class

    Public Class AssessmentRoomsDto
    End Class

End Namespace

Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' The opn_key of a consultation, which er_medication rows are keyed on.
    ''' </summary>
    Public Class OpConsultDto
        Public Property OpnKey As Long
    End Class

    ''' <summary>
    ''' One er_medication row to update: SlNo with OpnKey selects the row, and a GivenTime left at
    ''' default Date is stored as NULL.
    ''' </summary>
    Public Class ERMedicationDto
        Public Property PatientNo As String
        Public Property OpnKey As Long
        Public Property USCode As String
        Public Property SlNo As Long
        Public Property GivenTime As Date
        Public Property GivenBY As String
        Public Property CheckedBy As String
    End Class

End Namespace

Namespace Cylaza.Sysatro.CAS.Domain

    Public Class OpConsultDto
        ''' <summary>
        ''' This stays 0 until a row is read or saved.
        ''' </summary>
        Public Property OpnKey As Integer
        Public Property DoctorCode As String
        Public Property VisitSlNo As String
        Public Property PatientNo As String
        Public Property UserCode As String
        Public Property VisitDate As Date
        ''' <summary>
        ''' It starts empty rather than Nothing, like a NULL comment read from the database.
        ''' </summary>
        Public Property SpecialComments As String = ""
    End Class

End Namespace

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>An OP consultation: one doctor's visit of a patient.</summary>
    Public Class OpConsultDto
        Public Property OpnKey As Integer
        Public Property VisitSlNo As String
        Public Property PatientNo As String
        Public Property DoctorCode As String
        Public Property VisitDate As DateTime
        Public Property UserCode As String
    End Class

    ''' <summary>An IP consultation: a doctor's care of an admitted patient.</summary>
    Public Class IPConsultDto
        Public Property OpnKey As Integer
        ''' <summary>The IP number.</summary>
        Public Property VisitSlNo As String
        Public Property PatientNo As String
        Public Property DoctorCode As String
        ''' <summary>The admit date.</summary>
        Public Property VisitDate As DateTime
        Public Property CVSlno As String
        Public Property TRSlno As String
        Public Property UserCode As String
    End Class
End Namespace

Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' A spectacle prescription as the page posts it. Sphere and cylinder values carry their sign
    ''' ("+1.25"); an empty text means no value.
    ''' </summary>
    Public Class SpectacleDto
        ''' <summary>
        ''' The record's key: SpectacleBLL.Create fills it from the inserted row, and
        ''' SpectacleBLL.Save updates the row it names.
        ''' </summary>
        Public Property eye_code As Integer
        ''' <summary>
        ''' Create takes the IP path only for "I", storing IPNo and the IP consultation's key; any
        ''' other value stores vsc_slno and opn_key instead.
        ''' </summary>
        Public Property Pat_type As String
        Public Property ptno As String
        Public Property docode As String
        Public Property us_code As String
        Public Property HospitalCode As String
        Public Property opn_key As Integer
        Public Property VisitSlNo As String
        Public Property vsc_slno As String
        Public Property IPNo As String

        ''' <summary>
        ''' Each of these sixteen becomes one eec_ or een_ column, with NULL for an empty text; for
        ''' type "Old", each eye's distance sphere, cylinder and axis and its near sphere also fill
        ''' the legacy columns.
        ''' </summary>
        Public Property sphdvR_value As String
        Public Property cyldvR_value As String
        Public Property AxisDVR As String
        Public Property visionDVR As String
        Public Property sphnvR_value As String
        Public Property cylnvR_value As String
        Public Property AxisNVR As String
        Public Property visionNVR As String
        Public Property sphdvL_value As String
        Public Property cyldvL_value As String
        Public Property AxisDVL As String
        Public Property visionDVL As String
        Public Property sphnvL_value As String
        Public Property cylnvL_value As String
        Public Property AxisNVL As String
        Public Property visionNVL As String

        Public Property IncrFactor As String
        Public Property Bifical As String
        Public Property IPD As String
        Public Property Tint As String
        Public Property Advice As String
    End Class
End Namespace

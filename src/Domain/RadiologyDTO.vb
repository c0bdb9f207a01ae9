Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Property names must match RadiologyBooking column names, because CssdBLL fills each property
    ''' by name and reads Cancelled, Remarks, UserCode and BK_SlNo by name.
    ''' </summary>
    Public Class RadiologyDTO
        Public Property BK_SlNo As String
        Public Property PatientNo As String
        Public Property Salutation As String
        Public Property PatientName As String
        Public Property Address1 As String
        Public Property Mobile As String
        Public Property ProName As String
        Public Property EquipmentName As String
        ''' <summary>
        ''' The date columns must not be NULL, since only strings absorb NULL when loaded.
        ''' </summary>
        Public Property BookDate As Date
        Public Property FromTime As Date
        Public Property ToTime As Date
        Public Property Cancelled As Boolean
        Public Property Remarks As String
        Public Property UserCode As String
    End Class
End Namespace

Imports System.Configuration
Imports Npgsql
Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    Public Class CssdBLL
        ''' <summary>
        ''' Opens a new connection from the "Radiology" connection string; the caller owns it and
        ''' must dispose it, as both methods do with Using.
        ''' </summary>
        Private Function OpenConnection() As NpgsqlConnection
            OpenConnection = New NpgsqlConnection(ConfigurationManager.ConnectionStrings("Radiology").ConnectionString)
            OpenConnection.Open()
        End Function

        Public Function GetAppoinmentDTO(ByVal sSerial As String) As RadiologyDTO
            Dim oRadiologyDTO As New RadiologyDTO
            ' Fetches the booking row whose BK_SlNo equals the given serial and copies each column
            ' into the DTO property of the same name.
            Using oConnection = OpenConnection(), oCommand As New NpgsqlCommand("SELECT * FROM RadiologyBooking WHERE BK_SlNo = @BK_SlNo", oConnection)
                oCommand.Parameters.AddWithValue("BK_SlNo", sSerial)
                Using oReader = oCommand.ExecuteReader()
                    ' The result of Read is ignored, so when no row matches, the column lookup
                    ' below throws instead of returning an empty DTO.
                    oReader.Read()
                    ' Every public RadiologyDTO property needs a column with the same name, or the
                    ' lookup throws.
                    For Each oProperty In GetType(RadiologyDTO).GetProperties()
                        Dim oValue = oReader(oProperty.Name)
                        ' String properties take ToString, so a NULL column becomes an empty
                        ' string; other types receive the raw value unchanged.
                        oProperty.SetValue(oRadiologyDTO, If(oProperty.PropertyType Is GetType(String), oValue.ToString, oValue))
                    Next
                End Using
            End Using
            Return oRadiologyDTO
        End Function

        Public Function CancelAppoinment(ByVal oRadiologyDTO As RadiologyDTO) As Boolean
            Using oConnection = OpenConnection(), oCommand As New NpgsqlCommand("UPDATE RadiologyBooking SET Cancelled = @Cancelled, Remarks = @Remarks, UserCode = @UserCode WHERE BK_SlNo = @BK_SlNo", oConnection)
                ' Each name serves as the SQL parameter and, through CallByName, as the DTO
                ' property read, so both must match.
                For Each sName In {"Cancelled", "Remarks", "UserCode", "BK_SlNo"}
                    oCommand.Parameters.AddWithValue(sName, CallByName(oRadiologyDTO, sName, CallType.Get))
                Next
                ' True when at least one row had the serial, false when none did.
                Return oCommand.ExecuteNonQuery() > 0
            End Using
        End Function
    End Class
End Namespace

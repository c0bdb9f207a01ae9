Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Xunit

Public Class CancelAppointmentTests
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test uses a fresh serial and avoids rows left
    ''' by earlier runs.
    ''' </summary>
    Private ReadOnly Serial As String = Guid.NewGuid().ToString("N")
    Private ReadOnly Client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    Private Shared Function Query(sSql As String, ParamArray values() As String) As String
        Using oDataSource = NpgsqlDataSource.Create("Host=127.0.0.1;Database=radiology;Username=radiology;Password=radiology")
            Dim oCommand = oDataSource.CreateCommand(sSql)
            For Each sValue In values
                ' Values bind to $1, $2… in order, and Nothing is sent as SQL NULL.
                oCommand.Parameters.AddWithValue(If(sValue, DBNull.Value))
            Next
            Return oCommand.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub AddBooking(sSerial As String, sPatientNo As String, sDay As String)
        ' Values follow the table's column order; a NULL patient number also makes the address
        ' NULL, since NULL || ' St' is NULL.
        Query("INSERT INTO RadiologyBooking VALUES ($1, $2, 'Mr', 'Ann', $2 || ' St', '07', 'MRI', $3, $3::date, $3::date + time '09:00', $3::date + time '09:20')", sSerial, sPatientNo, sDay)
    End Sub

    Private Async Function OpenPage(sSerial As String) As Task(Of String)
        ' The login stub stores UserCode U7 in the session, and the client's cookies carry it to
        ' the next request.
        Await Client.GetAsync("login.aspx?UserCode=U7")
        Return Await Client.GetStringAsync("cancelappointment.aspx?AppSerial=" & sSerial & "&Time=09:05-25")
    End Function

    Private Async Function Details(sSerial As String) As Task(Of String)
        ' Joins the text of every span, in page order, with "|".
        Return String.Join("|", Regex.Matches(Await OpenPage(sSerial), "<span id=""\w+"">([^<]*)<").Select(Function(m) m.Groups(1).Value))
    End Function

    Private Async Function Cancel(sReason As String) As Task(Of String)
        ' Replays all named inputs that carry values, such as the hidden state fields, so the post
        ' is accepted as a postback.
        Dim oForm = Regex.Matches(Await OpenPage(Serial), "name=""(\w+)""[^>]*value=""([^""]*)""").ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
        ' Makes the postback look as if the save button raised it.
        oForm("__EVENTTARGET") = "btnSaveAppointment"
        oForm("txtCancelRemarks") = sReason
        Return Await (Await Client.PostAsync("cancelappointment.aspx", New FormUrlEncodedContent(oForm))).Content.ReadAsStringAsync()
    End Function

    <Fact>
    Public Async Function WithoutSessionShowsSessionExpired() As Task
        Assert.Equal("Session Expired.", (Await Client.GetStringAsync("cancelappointment.aspx")).Trim())
    End Function

    <Fact>
    Public Async Function EachBookingShowsItsOwnDetails() As Task
        AddBooking(Serial, "P1", "2026-12-20")
        ' With no patient number, the expected line lacks the "P1 - " prefix and the address.
        AddBooking(Serial & "b", Nothing, "2027-01-05")
        Assert.Equal("P1 - Mr.Ann|P1 St|07||20/12/2026|09:05|09:20|25 Minutes|2026-12-20|MRI", Await Details(Serial))
        Assert.Equal("Mr.Ann||07||05/01/2027|09:05|09:20|25 Minutes|2027-01-05|MRI", Await Details(Serial & "b"))
    End Function

    <Fact>
    Public Async Function CancelNeedsReasonThenStoresItWithUser() As Task
        AddBooking(Serial, "P1", "2026-12-20")
        Dim sSql = "SELECT concat_ws(',', Cancelled, Remarks, UserCode) FROM RadiologyBooking WHERE BK_SlNo = $1"
        ' A blank reason must be rejected, and row 132 proves nothing was written.
        Assert.Contains("$('#divMessage').html('Enter Reason for Cancellation');", Await Cancel(" "))
        ' concat_ws skips NULLs, so an untouched row gives just "f".
        Assert.Equal("f", Query(sSql, Serial))
        Assert.Contains("window.parent.$('#AppointmentDiv').dialog('close');", Await Cancel("Patient ill"))
        Assert.Equal("t,Patient ill,U7", Query(sSql, Serial))
    End Function

    <Fact>
    Public Async Function UnknownSerialFailsAndIsLogged() As Task
        Assert.StartsWith("Failed to Fill Details.", Await OpenPage(Serial))
        ' Four levels up from the test output folder reaches the site's src folder.
        Assert.Contains("AppSerial=" & Serial, IO.File.ReadAllText(AppContext.BaseDirectory & "../../../../src/App_Data/Error.log"))
    End Function
End Class

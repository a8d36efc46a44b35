''' <summary>
''' Drives the page served by `bash run.sh test` as a browser does, keeping the session cookie
''' </summary>
Public Class PendingERMedicinesTests

    ''' <summary>
    ''' xUnit builds a fresh instance per test, so each test gets its own client and session cookie.
    ''' </summary>
    Private ReadOnly client As New HttpClient
    ''' <summary>
    ''' Set by Open and reused by Save, so Save must follow an Open of the same visit.
    ''' </summary>
    Private url As String

    ''' <summary>GET of seeded visit V{visit} of patient P{visit}</summary>
    Private Function Open(ByVal visit As String) As String
        ' Patient number mirrors the visit, e.g. "1002" gives VisitNo=V1002&pt_no=P1002.
        url = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") &
              "/PendingERMedicines.aspx?VisitNo=V" & visit & "&pt_no=P" & visit & "&DoCode=D01"
        Return client.GetStringAsync(url).Result
    End Function

    ''' <summary>Posts the form back with btSave, each change "ctlNN$field=value" set in rptItemSelection</summary>
    Private Function Save(ByVal html As String, ByVal ParamArray changes() As String) As String
        ' Including btSave makes the postback run the save button's handler.
        Dim fields As New Dictionary(Of String, String) From {{"btSave", "Save"}}
        ' Checkboxes and submit buttons are skipped, so a row counts as ticked only when a change
        ' sets it to "on".
        For Each input As Match In Regex.Matches(html, "<input [^>]*name=""([^""]+)""[^>]*>")
            If Not Regex.IsMatch(input.Value, "type=""(checkbox|submit)""") Then
                ' An input with no value attribute is sent as an empty string.
                fields(input.Groups(1).Value) = Net.WebUtility.HtmlDecode(Regex.Match(input.Value, "value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        For Each change As String In changes
            ' E.g. "ctl01$txtGivenTime=05/12/2025 08:15 PM" sets field
            ' rptItemSelection$ctl01$txtGivenTime.
            fields("rptItemSelection$" & change.Split("="c)(0)) = change.Split("="c)(1)
        Next
        Return client.PostAsync(url, New FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>
    ''' The page text before the first "Given ER medicines" is the pending list (parts(0)), and the
    ''' text after it is the given list (parts(1)).
    ''' </summary>
    Private Shared Function Sections(ByVal html As String) As String()
        Return html.Split({"Given ER medicines"}, StringSplitOptions.None)
    End Function

    <Fact>
    Public Sub Load_ListsPendingWithTickAndTimeAndGivenWithShortName()
        Dim parts As String() = Sections(Open("1002"))
        For Each medicine As String In {"Diclofenac 75 mg IM", "Pantoprazole 40 mg IV", "Salbutamol nebulisation"}
            Assert.Contains(medicine, parts(0))
        Next
        ' Each pending medicine must carry one tick box and one time box.
        Assert.Equal(3, Regex.Matches(parts(0), "type=""checkbox""").Count)
        Assert.Equal(3, Regex.Matches(parts(0), "type=""text""").Count)
        Assert.Matches("Tetanus toxoid 0.5 ml IM</td>\s*<td>10/01/2026 09:30 AM</td>\s*<td><span[^>]*>Nurse Binu<", parts(1))
    End Sub

    <Fact>
    Public Sub Save_TickedRowsWithNoTimeAndPastTime_AreGivenBySignedInUser()
        ' Ticks rows 0 and 1; only row 1 gets an explicit past time.
        Dim html As String = Save(Open("1001"), "ctl00$chkchecked=on", "ctl01$chkchecked=on", "ctl01$txtGivenTime=05/12/2025 08:15 PM")
        Dim parts As String() = Sections(html)
        Assert.Contains("ShowSuccess().delay(8000);", html)
        Assert.DoesNotContain("Paracetamol", parts(0))
        Assert.Contains("Normal saline 500 ml", parts(0))
        ' The row ticked with no time must still show some given time.
        Assert.Matches("Paracetamol 1 g IV</td>\s*<td>[^<]+</td>\s*<td><span[^>]*>Nurse Asha<", parts(1))
        Assert.Matches("Ondansetron 4 mg IV</td>\s*<td>05/12/2025 08:15 PM</td>\s*<td><span[^>]*>Nurse Asha<", parts(1))
    End Sub

    <Fact>
    Public Sub Load_UnknownVisit_ShowsError()
        ' Visit 9999 has no seeded consultation.
        Assert.Contains("ShowError('Error','Failed to load ER given medication.');", Open("9999"))
    End Sub

    ''' <summary>
    ''' Cases: time without tick, future time, unparsable time, nothing ticked, and visit 1003 with
    ''' nothing pending.
    ''' </summary>
    <Theory>
    <InlineData("1002", "ShowError('Error','Should be checked before enter given time');", "ctl01$txtGivenTime=05/12/2025 08:15 AM")>
    <InlineData("1002", "ShowError('Error','You cannot enter future date');", "ctl00$chkchecked=on", "ctl00$txtGivenTime=01/01/2099 10:00 AM")>
    <InlineData("1002", "ShowError('Error','Failed to save ER given medication.');", "ctl00$chkchecked=on", "ctl00$txtGivenTime=5/12/2025 20:15")>
    <InlineData("1002", "ShowError('Warning','Select atleast one data to save');")>
    <InlineData("1003", "ShowError('Warning','There is no data to save');")>
    Public Sub Save_RefusedRows_ShowErrorAndSaveNothing(ByVal visit As String, ByVal expected As String, ByVal ParamArray changes() As String)
        Dim html As String = Open(visit)
        Assert.Contains(expected, Save(html, changes))
        ' Reopening the page and finding the same number of tick boxes shows that no row moved to
        ' given.
        Assert.Equal(Regex.Matches(html, "type=""checkbox""").Count, Regex.Matches(Open(visit), "type=""checkbox""").Count)
    End Sub

End Class

Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Xunit

''' <summary>
''' Drives the running page over HTTP against the local theatre database, rebuilding the parameter
''' table before each case so that no test depends on rows left by another.
''' </summary>
Public Class TheatreSurgeryRequestTests
    Private Const Url As String = "http://127.0.0.1:8080/TheatreSurgeryRequest.aspx"
    ''' <summary>
    ''' The exact startup script the page emits to make the surgery date mandatory.
    ''' </summary>
    Private Const SurDateMandatory As String = "$( '#txtSurDate' ).addClass( 'Mandatory' );"
    Private Shared ReadOnly Client As New HttpClient

    Private Shared Sub Exec(sql As String, Optional value As String = Nothing)
        Using con As New NpgsqlConnection("Host=127.0.0.1;Database=theatre;Username=theatre;Password=theatre")
            con.Open()
            Dim cmd As New NpgsqlCommand(sql, con)
            ' @v is always bound, as an empty string when value is Nothing, even for statements
            ' that never use it.
            cmd.Parameters.AddWithValue("v", If(value, ""))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' Sets H001's parameter row with every switch at value; Nothing leaves no row.
    Private Shared Sub SetSwitches(value As String)
        ' Clearing every row first leaves at most one parameter row.
        Exec("DELETE FROM MHC_HOSPITALPARAM")
        If value IsNot Nothing Then Exec("INSERT INTO MHC_HOSPITALPARAM VALUES ('H001', @v, @v, @v, @v, @v, @v, @v)", value)
    End Sub

    Private Shared Function GetPage(Optional query As String = "") As String
        Return Client.GetStringAsync(Url + query).Result
    End Function

    ''' <summary>
    ''' A missing row must give the same layout as "N", so absent parameters act as switched off.
    ''' </summary>
    <Theory>
    <InlineData("Y", True)>
    <InlineData("N", False)>
    <InlineData(Nothing, False)>
    Public Sub SwitchesDecideNonConfirmedNewPatientAndMandatoryFields(value As String, switchedOn As Boolean)
        SetSwitches(value)
        Dim html = GetPage()
        Assert.Equal(switchedOn, html.Contains("id=""chkNonConfirmed"""))
        Assert.Equal(switchedOn, html.Contains("id=""divNewPatient"""))
        For Each id In {"TxtAnaesthesiaType", "TxtAnaesthesiologist"}
            ' The match needs Mandatory inside a class attribute that comes after the id in the
            ' same tag.
            Assert.Equal(switchedOn, Regex.IsMatch(html, "id=""" + id + """[^>]*class=""[^""]*Mandatory"))
        Next
        ' The date rule runs opposite to the others: it appears only when the switches are off.
        Assert.Equal(Not switchedOn, html.Contains(SurDateMandatory))
    End Sub

    <Fact>
    Public Sub GivenPatientIsShownAndConfirmedOnlyOnFirstLoad()
        SetSwitches("Y")
        Dim html = GetPage("?Pt_no=P1'x")
        Assert.Contains(">P1&#39;x</span>", html)
        Assert.DoesNotContain("id=""txtpatientId""", html)
        Assert.DoesNotContain("id=""imgsearch""", html)
        Assert.Contains("value=""#cmbAccomodationType""", html)
        Assert.Contains("ConfirmSurgeryRequest('P1\u0027x');", html)
        Dim form As New Dictionary(Of String, String) From {{"Anticoagulant", "optNoHead"}}
        ' The POST is only handled as a postback of this page when it carries the view state and
        ' validation fields copied from the first response.
        For Each field In {"__VIEWSTATE", "__EVENTVALIDATION"}
            form(field) = Regex.Match(html, "id=""" + field + """ value=""([^""]*)""").Groups(1).Value
        Next
        html = Client.PostAsync(Url + "?Pt_no=P1'x", New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
        ' On postback the page hides the close button and new-patient panel, omits the confirm
        ' call and reruns the list setup scripts.
        Assert.Contains("$('#DivRightCloseButton').hide();$('#divNewPatient').hide();", html)
        Assert.DoesNotContain("ConfirmSurgeryRequest('", html)
        Assert.Contains("SurSort();Anessortable();SetScroll();DrawPicker();", html)
    End Sub

    <Fact>
    Public Sub PBHidesCloseButton()
        SetSwitches("Y")
        ' PB removes the close button element from the markup rather than hiding it.
        Assert.DoesNotContain("id=""CloseButton""", GetPage("?PB=1"))
        Assert.Contains("id=""CloseButton""", GetPage())
    End Sub

    <Fact>
    Public Sub UnreadableParametersShowError()
        SetSwitches("Y")
        ' Renaming the table makes the parameter query fail, which sends the page down its error
        ' path.
        Exec("ALTER TABLE MHC_HOSPITALPARAM RENAME TO MHC_HOSPITALPARAM_OFF")
        Try
            Assert.Contains("ShowError('Error','Something went wrong');", GetPage())
        Finally
            ' Finally restores the table name even when the assertion fails, so later tests still
            ' find the table.
            Exec("ALTER TABLE MHC_HOSPITALPARAM_OFF RENAME TO MHC_HOSPITALPARAM")
        End Try
    End Sub
End Class

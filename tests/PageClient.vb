Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

' Drives CentralLinePatientList.aspx on the running site (./start.sh) as a browser's full postbacks do.
Public Class PageClient
    ''' <summary>
    ''' One HttpClient is shared by every instance and reused for all requests.
    ''' </summary>
    Private Shared ReadOnly Http As New HttpClient()
    Private ReadOnly _url As String
    Public Html As String

    Public Sub New(ByVal ptNo As String)
        ' Only Pt_No varies, while IpNo and Form are fixed. The GET here fills Html with the
        ' rendered form that PostBack reads.
        _url = "http://127.0.0.1:8080/NS/CentralLinePatientList.aspx?Pt_No=" & ptNo & "&IpNo=IP1&Form=NS"
        Html = Http.GetStringAsync(_url).Result
    End Sub

    Public Function Names(ByVal id As String) As List(Of String)
        ' Finds full control names ending in "$" plus id, in page order, so index n is the control
        ' in grid row n.
        Return (From m As Match In Regex.Matches(Html, " name=""([^""]*\$" & id & ")""") Select m.Groups(1).Value).ToList()
    End Function

    Public Function RowCount() As Integer
        ' Counts elements with class "TableData"; the tests treat each one as a grid row.
        Return Regex.Matches(Html, "class=""TableData""").Count
    End Function

    Public Sub PostBack(ByVal eventTarget As String, Optional ByVal fields As Dictionary(Of String, String) = Nothing)
        Dim form As New Dictionary(Of String, String)
        ' Rebuilds the form from every named input, carrying hidden state fields too. Image and
        ' button inputs are skipped because a browser posts those only when clicked. Values are
        ' HTML-decoded ("&amp;" becomes "&"), and an input with no value attribute posts "".
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim name As Match = Regex.Match(tag.Value, " name=""([^""]*)""")
            If name.Success AndAlso Not tag.Value.Contains("type=""image""") AndAlso Not tag.Value.Contains("type=""button""") Then
                form(name.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(tag.Value, " value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        ' Image buttons pass "" here; the page finds their click through the name.x and name.y
        ' fields instead.
        form("__EVENTTARGET") = eventTarget
        If fields IsNot Nothing Then
            For Each field In fields
                form(field.Key) = field.Value
            Next
        End If
        Dim response As HttpResponseMessage = Http.PostAsync(_url, New FormUrlEncodedContent(form)).Result
        ' Html is replaced before the status check, so a failing test can still read the error
        ' page.
        Html = response.Content.ReadAsStringAsync().Result
        response.EnsureSuccessStatusCode()
    End Sub

    ' Types the dates into the footer and presses its OK image button.
    Public Sub AddItem(ByVal insertDate As String, Optional ByVal removalDate As String = "")
        ' An image-button click is posted as its name plus ".x" and ".y" coordinates, with the
        ' footer dates filled in.
        Dim imgAdd As String = Names("imgAdd")(0)
        PostBack("", New Dictionary(Of String, String) From {
            {Names("txtInsertDate")(0), insertDate}, {Names("txtRemovalDate")(0), removalDate},
            {imgAdd & ".x", "1"}, {imgAdd & ".y", "1"}})
    End Sub

    Public Sub ClickEdit(ByVal row As Integer)
        ' The row index picks that row's edit image button in page order.
        Dim btnEdit As String = Names("BtnEdit")(row)
        PostBack("", New Dictionary(Of String, String) From {{btnEdit & ".x", "1"}, {btnEdit & ".y", "1"}})
    End Sub
End Class

' The tests share one site and read the newest entry from its list, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives PendingOrBulkStock.aspx as a browser without scripts: full postbacks carrying the fields
''' of the last page, read from its HTML. Fields are named by the end of their name.
''' </summary>
Public Class StockPage
    Private Shared ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/") & "PendingOrBulkStock.aspx"
    Private ReadOnly client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Public Property Html As String

    Public Sub New()
        Html = client.GetStringAsync(Url).Result
    End Sub

    ''' <summary>A bag number no other test uses.</summary>
    Public Shared Function NewBagNo() As String
        Return "T" & Guid.NewGuid().ToString("N").Substring(0, 10)
    End Function

    ''' <summary>The form's named inputs, selects and text areas, in page order, as a browser would send them.</summary>
    Private Function Fields() As List(Of KeyValuePair(Of String, String))
        Dim list As New List(Of KeyValuePair(Of String, String))
        For Each m As Match In Regex.Matches(Html, "<(select|textarea)\b([^>]*)>(.*?)</\1>|<input\b([^>]*)>", RegexOptions.Singleline)
            Dim attributes As String = m.Groups(2).Value & m.Groups(4).Value
            Dim name As String = Attribute(attributes, "name"), type As String = Attribute(attributes, "type")
            If name = "" OrElse attributes.Contains("disabled=") OrElse {"submit", "image", "button"}.Contains(type) Then Continue For
            If type = "checkbox" AndAlso Not attributes.Contains("checked") Then Continue For
            Dim value As String = Attribute(attributes, "value")
            If m.Groups(1).Value = "textarea" Then value = WebUtility.HtmlDecode(m.Groups(3).Value)
            If m.Groups(1).Value = "select" Then
                Dim selected As Match = Regex.Match(m.Groups(3).Value, "<option[^>]*selected[^>]*>")
                value = Attribute(If(selected.Success, selected.Value, Regex.Match(m.Groups(3).Value, "<option[^>]*>").Value), "value")
            End If
            If type = "checkbox" Then value = "on"
            list.Add(New KeyValuePair(Of String, String)(name, value))
        Next
        Return list
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\b" & name & "=[""']([^""']*)[""']").Groups(1).Value)
    End Function

    ''' <summary>The full names of the fields whose names end with the given name, in page order.</summary>
    Public Function Names(ByVal ending As String) As List(Of String)
        Return Regex.Matches(Html, "name=""([^""]*\b" & Regex.Escape(ending) & ")""").Select(Function(m) m.Groups(1).Value).ToList()
    End Function

    ''' <summary>The values of the fields whose names end with the given name, in page order.</summary>
    Public Function Values(ByVal ending As String) As List(Of String)
        Dim all As List(Of KeyValuePair(Of String, String)) = Fields()
        Return Names(ending).Select(Function(n) all.FirstOrDefault(Function(f) f.Key = n).Value).ToList()
    End Function

    Public Function Value(ByVal ending As String) As String
        Return Values(ending).FirstOrDefault()
    End Function

    ''' <summary>
    ''' Clicks the control whose name ends with button (a full name picks one of several), after
    ''' setting the fields named in pairs: name, value, name, value...
    ''' </summary>
    Public Function Click(ByVal button As String, ParamArray settings() As String) As StockPage
        Dim form As List(Of KeyValuePair(Of String, String)) = Fields()
        For i As Integer = 0 To settings.Length - 1 Step 2
            Dim name As String = Names(settings(i)).First()
            form.RemoveAll(Function(f) f.Key = name)
            If settings(i + 1) IsNot Nothing Then form.Add(New KeyValuePair(Of String, String)(name, settings(i + 1)))
        Next
        Dim target As String = Names(button).First()
        Dim tag As String = Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(target) & """[^>]*>").Value
        Select Case Attribute(tag, "type")
            Case "image"
                form.Add(New KeyValuePair(Of String, String)(target & ".x", "1"))
                form.Add(New KeyValuePair(Of String, String)(target & ".y", "1"))
            Case "submit"
                form.Add(New KeyValuePair(Of String, String)(target, Attribute(tag, "value")))
            Case Else
                Return PostBack(form, target, "")
        End Select
        Return PostBack(form, "", "")
    End Function

    ''' <summary>A postback raised by script, such as the grid's pager: __EVENTTARGET and __EVENTARGUMENT.</summary>
    Public Function Raise(ByVal target As String, ByVal argument As String) As StockPage
        Return PostBack(Fields(), target, argument)
    End Function

    Private Function PostBack(ByVal form As List(Of KeyValuePair(Of String, String)), ByVal target As String, ByVal argument As String) As StockPage
        form.RemoveAll(Function(f) f.Key = "__EVENTTARGET" OrElse f.Key = "__EVENTARGUMENT")
        form.Add(New KeyValuePair(Of String, String)("__EVENTTARGET", target))
        form.Add(New KeyValuePair(Of String, String)("__EVENTARGUMENT", argument))
        Dim response As HttpResponseMessage = client.PostAsync(Url, New FormUrlEncodedContent(form)).Result
        Html = response.Content.ReadAsStringAsync().Result
        Assert.True(response.IsSuccessStatusCode, Html)
        Return Me
    End Function

    ''' <summary>The messages of the scripts registered for this response: ShowError's text, or "Success".</summary>
    Public Function Messages() As List(Of String)
        Dim list As List(Of String) = Regex.Matches(Html, "ShowError\('\w+','([^']*)'\)").Select(Function(m) m.Groups(1).Value.Trim()).ToList()
        If Html.Contains("ShowSuccess();") Then list.Add("Success")
        Return list
    End Function

    ''' <summary>The list grid's rows, but its pager, as their cells' text.</summary>
    Public Function GridRows() As List(Of String())
        Dim grid As String = Regex.Match(Html, "<table[^>]*id=""grdSearchDetails"".*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(grid, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Skip(1).Where(Function(r) Not r.Value.Contains("<table")).
            Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline).Select(Function(c) WebUtility.HtmlDecode(Regex.Replace(c.Groups(1).Value, "<[^>]*>", "")).Trim()).ToArray()).ToList()
    End Function

    ''' <summary>Fills the footer with a valid bag, changed by the pairs given, and clicks Add.</summary>
    Public Function AddBag(ByVal bagNo As String, ParamArray changes() As String) As StockPage
        Dim bag As New List(Of String) From {"txtBloodGroupName", "A+", "hidHIDEBloodGroupCode", "1", "hidACTIVEBloodGroupName", "A+",
            "txtComponentName", "FFP", "txtComponentNamehideList", "2", "txtComponentNameactiveList", "FFP", "hidExpiryDayVal", "365",
            "txtComponentBagNo", bagNo, "txtSegmentNo", "S" & bagNo, "txtLotNo", "L1", "txtComponentBloodVolume", "350",
            "txtComponentExpiryDate", Date.Today.AddDays(30).ToString("dd'/'MM'/'yyyy"), "txtComponentRack", "Rack A", "hidComponentRack", "1",
            "txtBleededDate", "01/12/2026 09:30:00 AM"}
        For i As Integer = 0 To changes.Length - 1 Step 2
            Dim at As Integer = bag.IndexOf(changes(i))
            If at >= 0 AndAlso at Mod 2 = 0 Then bag(at + 1) = changes(i + 1) Else bag.AddRange({changes(i), changes(i + 1)})
        Next
        Return Click("imgAdd", bag.ToArray())
    End Function

    ''' <summary>Adds the bags to an opening stock entry, saves it and returns its stock ID.</summary>
    Public Function SaveOpeningStock(ParamArray bagNos() As String) As String
        For Each bagNo As String In bagNos
            AddBag(bagNo, "DRPcategory", "O")
        Next
        Click("btnRegistration", "DRPcategory", "O", "txtLabTech", "Anita Rao", "hidLabTech", "T1", "hidHeight", "100000")
        Assert.Equal({"Success"}, Messages())
        Return GridRows().Select(Function(r) CInt(r(1))).Max().ToString()
    End Function
End Class

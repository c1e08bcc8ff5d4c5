' Drives the running site as a browser does, and reads and sets the database
Public Class Response
    ''' <summary>
    ''' Status, Location and Html come from the HTTP answer. Location is "" when there is no
    ''' redirect.
    ''' </summary>
    Public Status As Integer
    Public Location As String = ""
    Public Html As String = ""
    ''' <summary>
    ''' The address that was requested; PostBack sends the form back to it, which keeps the query
    ''' ids.
    ''' </summary>
    Public Url As String = ""

    ' The text of the element with this id
    Public Function Text(ByVal id As String) As String
        ' The backreference \1 closes the same tag that opened. Singleline lets the text span
        ' lines, and the lazy match stops at the first closing tag. The text comes back
        ' HTML-decoded and trimmed, or Nothing when no such element exists.
        Dim m = Regex.Match(Html, "<(span|textarea)[^>]*id=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        Return If(m.Success, Net.WebUtility.HtmlDecode(m.Groups(2).Value).Trim(), Nothing)
    End Function

    ' The value of the input with this id, or the selected value of the list
    Public Function Value(ByVal id As String) As String
        ' An input found by id returns its value attribute decoded, or "" when it has none.
        Dim m = Regex.Match(Html, "<input[^>]*id=""" & id & """[^>]*>")
        If m.Success Then
            Dim v = Regex.Match(m.Value, "value=""([^""]*)""")
            Return If(v.Success, Net.WebUtility.HtmlDecode(v.Groups(1).Value), "")
        End If
        ' a list posts its selected option, else its first
        Dim list = Regex.Match(Html, "<select[^>]*id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        ' Matches only when selected="selected" comes before value, the order ASP.NET writes
        ' options in. When the id matches no list either, the result is "".
        Dim s = Regex.Match(list, "<option selected=""selected"" value=""([^""]*)""")
        Return If(s.Success, s, Regex.Match(list, "value=""([^""]*)""")).Groups(1).Value
    End Function

    ' The form's fields as a browser posts them: disabled ones and check boxes left out
    Public Function Fields() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        ' An input is left out if any part of its tag contains "disabled". An input without an id
        ' posts an empty value, and a later input with the same name replaces an earlier one.
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim name = Regex.Match(m.Value, "name=""([^""]*)""")
            If name.Success AndAlso Not m.Value.Contains("disabled") AndAlso Not m.Value.Contains("type=""checkbox""") Then
                Dim id = Regex.Match(m.Value, "id=""([^""]*)""").Groups(1).Value
                result(name.Groups(1).Value) = If(id = "", "", Value(id))
            End If
        Next
        ' Lists and text areas are looked up by id using their name, so this assumes the two are
        ' equal.
        For Each m As Match In Regex.Matches(Html, "<(select|textarea)[^>]*name=""([^""]*)""[^>]*>")
            If Not m.Value.Contains("disabled") Then
                result(m.Groups(2).Value) = If(m.Groups(1).Value = "select", Value(m.Groups(2).Value), Text(m.Groups(2).Value))
            End If
        Next
        Return result
    End Function
End Class

Public Class Site
    Public Const Root As String = "http://127.0.0.1:8080/"
    Public Const Page As String = Root & "Inventory/ReceiveFromTransferWithCostDocument.aspx?LangID=1&StaffID=1&StaffRoleID=1&DocumentTypeID=47&TranferDocumentTypeID=46&InvenID=1"
    Public Const ConnectionString As String = "Server=127.0.0.1;Database=inventory;Uid=inventory;Pwd=inventory;SslMode=None"
    ''' <summary>
    ''' Shared by every request of this instance, so the sign-in cookie from SignedIn goes with each
    ''' later request; a fresh Site is anonymous.
    ''' </summary>
    Private cookies As New Net.CookieContainer

    Public Function [Get](ByVal url As String) As Response
        Return Send(url, Nothing)
    End Function

    Public Function Send(ByVal url As String, ByVal form As Dictionary(Of String, String), ParamArray ticked() As String) As Response
        Dim request = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
        request.CookieContainer = cookies
        ' Redirects are not followed, so tests see the 302 and its Location.
        request.AllowAutoRedirect = False
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            ' Values are escaped but names are not. Each ticked id adds its own chk pair, as
            ' several checked boxes would. With no form, ticked is ignored.
            Dim body = String.Join("&", form.Select(Function(f) f.Key & "=" & Uri.EscapeDataString(f.Value)).Concat(ticked.Select(Function(t) "chk=" & t)))
            Using writer As New IO.StreamWriter(request.GetRequestStream())
                writer.Write(body)
            End Using
        End If
        Dim answer As Net.HttpWebResponse
        Try
            answer = CType(request.GetResponse(), Net.HttpWebResponse)
        Catch ex As Net.WebException When ex.Response IsNot Nothing
            answer = CType(ex.Response, Net.HttpWebResponse)
        End Try
        Using reader As New IO.StreamReader(answer.GetResponseStream())
            Return New Response With {.Status = answer.StatusCode, .Location = If(answer.Headers("Location"), ""), .Html = reader.ReadToEnd(), .Url = url}
        End Using
    End Function

    ' Posts the page back as the control named target does, with the fields changed as given
    Public Function PostBack(ByVal page As Response, ByVal target As String, ByVal changes As Dictionary(Of String, String), ParamArray ticked() As String) As Response
        ' Starts from every posted field of the page, view state included. Setting __EVENTTARGET
        ' tells ASP.NET which control raised the postback.
        Dim form = page.Fields()
        form("__EVENTTARGET") = target
        form("__EVENTARGUMENT") = ""
        If changes IsNot Nothing Then
            For Each change In changes
                form(change.Key) = change.Value
            Next
        End If
        Return Send(page.Url, form, ticked)
    End Function

    Public Function PostBack(ByVal url As String, ByVal target As String, Optional ByVal changes As Dictionary(Of String, String) = Nothing) As Response
        ' Makes two requests: a GET for a fresh form, then the postback. No ticked boxes are sent
        ' this way.
        Return PostBack([Get](url), target, changes)
    End Function

    Public Shared Function SignedIn() As Site
        Dim site As New Site
        ' The sign-in page is read first so its view state goes back with the credentials.
        Dim form = site.Get(Root & "logout.aspx").Fields()
        form("txtUser") = "staff"
        form("txtPassword") = "staff123"
        ' The button's name in the form makes ASP.NET raise its click. The answer sets the
        ' authentication cookie in this site's container.
        form("btnSignIn") = "Sign in"
        site.Send(Root & "logout.aspx", form)
        Return site
    End Function

    Public Shared Function Execute(ByVal sql As String, ParamArray values() As Object) As Object
        Using cnn As New MySql.Data.MySqlClient.MySqlConnection(ConnectionString)
            cnn.Open()
            Using cmd As New MySql.Data.MySqlClient.MySqlCommand(sql, cnn)
                For i = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' The seed as it was: no receive documents, the transfers approved, the compare form as given
    Public Shared Sub Reset(ByVal useCompareForm As Boolean)
        ' Details must go first: they are found through their header's type, so deleting the
        ' headers first would leave them unreachable by this join.
        Execute("DELETE dd FROM docdetail dd JOIN document d ON d.DocumentID = dd.DocumentID AND d.ShopID = dd.ShopID WHERE d.DocumentTypeID = 47")
        Execute("DELETE FROM document WHERE DocumentTypeID = 47")
        ' Every transfer (type 46) goes back to status 2, so receipts and cancellations in one
        ' test do not carry into the next.
        Execute("UPDATE document SET DocumentStatus = 2 WHERE DocumentTypeID = 46")
        Execute("UPDATE documenttype SET IsUseCompareForm = @p0 WHERE DocumentTypeID = 47", If(useCompareForm, 1, 0))
    End Sub

    ' A receive document of transfer 1 in the given status and date, with its lines; returns the page's address for it
    Public Shared Function InsertDocument(ByVal status As Integer, ByVal documentDate As Date, ByVal withLines As Boolean) As String
        ' Uses fixed id 5 in shop 1, pointing to transfer 1 of shop 2; a test that inserts twice
        ' resets in between.
        Execute("INSERT INTO document (DocumentID, ShopID, DocumentTypeID, DocumentNumber, DocumentDate, DocumentStatus, FromInventoryID, ToInventoryID, RefDocumentID, RefShopID, DocumentRefNumber, DocumentNote, InsertStaffID, InsertDate, UpdateStaffID) " &
            "VALUES (5, 1, 47, 'RO000005', @p0, @p1, 2, 1, 1, 2, 'TR000001', 'first note', 1, NOW(), 2)", documentDate, status)
        If withLines Then
            ' Copies each line of transfer 1 with a discount of 10 off the amount,
            ' ReferenceNetPrice set to Amount × PricePerUnit (2 × 110 = 220 for sugar), and
            ' RefDocDetailID linking it to its transfer line.
            Execute("INSERT INTO docdetail (DocumentID, ShopID, MaterialID, UnitID, Amount, PricePerUnit, DiscountAmount, VATType, ReferenceNetPrice, ReferenceProductTax, RequestSmallAmount, RefDocDetailID) " &
                "SELECT 5, 1, MaterialID, UnitID, Amount, PricePerUnit, 10, VATType, Amount * PricePerUnit, 0, RequestSmallAmount, DocDetailID FROM docdetail WHERE DocumentID = 1 AND ShopID = 2")
        End If
        Return Page & "&DocumentID=5&DocumentShopID=1"
    End Function

    Public Shared Function Changes(ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            ' Takes the arguments as name, value pairs; an odd count fails on the last name, and a
            ' repeated name keeps its last value.
            result(pairs(i)) = pairs(i + 1)
        Next
        Return result
    End Function
End Class

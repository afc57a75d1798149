''' <summary>The jobs of mobileAdd.aspx, through the site that start.sh serves.</summary>
Public Class SiteTests
    Const Url As String = "http://127.0.0.1:8080/mobileAdd.aspx"

    Private Shared Function Open() As String
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            Return client.DownloadString(Url)
        End Using
    End Function

    ''' <summary>Posts the fields back with the view state and event validation of the page given.</summary>
    Private Shared Function Post(ByVal page As String, ByVal fields As NameValueCollection) As String
        For Each name As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' Takes each hidden field's value from the given page's markup; if the field is
            ' absent, the failed match yields an empty string, which is then posted as is.
            fields(name) = Regex.Match(page, "id=""" & name & """ value=""([^""]*)""").Groups(1).Value
        Next
        Using client As New WebClient
            ' UploadValues sends the fields as a form post and returns raw bytes, which are
            ' decoded here as UTF-8 so the Japanese text in the reply compares correctly.
            Return Encoding.UTF8.GetString(client.UploadValues(Url, fields))
        End Using
    End Function

    Private Shared Function Save(ByVal title As String, ByVal category As String) As String
        Dim fields As New NameValueCollection From {{"txtTitle", title}, {"txtDescription", "本文"}, {"cmdSave", "保存"}}
        ' Leaving the list out of the post means no category is selected, which the second
        ' InlineData case relies on.
        If category IsNot Nothing Then fields("slstCategories") = category
        Return Post(Open(), fields)
    End Function

    Private Shared Function Sql(ByVal query As String) As String
        Dim db = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/blog.db")
        ' Runs the sqlite3 shell on the database; the query sits inside double quotes on the
        ' command line, so it must contain none of its own.
        Dim info As New ProcessStartInfo("sqlite3", db & " """ & query & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Encoding.UTF8}
        Using sqlite = Process.Start(info)
            ' The shell prints columns joined by | and rows on separate lines, and Trim drops the
            ' final newline, so a single row of Title, Description and CategoryID reads as one
            ' string such as 題名…|本文|2.
            Return sqlite.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    Private Shared Function Categories(ByVal page As String) As String
        Return String.Join(",", From m As Match In Regex.Matches(page, "<option value=""(\d+)""") Select m.Groups(1).Value)
    End Function

    <Fact> Public Sub OpenShowsForm1WithTheCategoriesInIdOrder()
        Dim page = Open()
        Assert.Contains("id=""Form1""", page)
        ' group_concat over an ordered subquery gives the ids in ascending order, such as 1,2,3,
        ' to compare with the option values in the order the page lists them.
        Assert.Equal(Sql("SELECT group_concat(CategoryID) FROM (SELECT CategoryID FROM tblCategories ORDER BY CategoryID)"), Categories(page))
    End Sub

    <Fact> Public Sub SaveStoresThePostAndItsCategoryLinkAndShowsForm2()
        ' Ticks make the title different on each run, so the lookup checks this save rather than
        ' an earlier one.
        Dim title = "題名" & Date.Now.Ticks
        Assert.Contains("保存しました!", Save(title, "2"))
        Assert.Equal(title & "|本文|2", Sql("SELECT Title, Description, CategoryID FROM tblBlog NATURAL JOIN tblBlogCatLinks WHERE BlogID = (SELECT MAX(BlogID) FROM tblBlog)"))
    End Sub

    <Fact> Public Sub BackShowsForm1EmptyWithTheCategories()
        Dim page = Post(Save("題名", "1"), New NameValueCollection From {{"cmdBack2", "戻る"}})
        Assert.Contains("<input type=""text"" name=""txtTitle"" id=""txtTitle"" />", page)
        Assert.Contains("<input type=""text"" name=""txtDescription"" id=""txtDescription"" />", page)
        Assert.Equal("1,2,3", Categories(page))
    End Sub

    <Theory, InlineData("", "2", "タイトルを入力してください"), InlineData("題名", Nothing, "カテゴリを選んでください")>
    Public Sub AMissingFieldKeepsForm1WithItsMessageAndSavesNothing(ByVal title As String, ByVal category As String, ByVal message As String)
        ' Counting the rows before and after the post shows that the rejected save inserted
        ' nothing.
        Dim count = Sql("SELECT COUNT(*) FROM tblBlog")
        Dim page = Save(title, category)
        Assert.Contains(message, page)
        Assert.Contains("id=""Form1""", page)
        Assert.Equal(count, Sql("SELECT COUNT(*) FROM tblBlog"))
    End Sub
End Class

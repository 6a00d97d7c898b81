Imports Xunit
Imports SydaRa.Web
Imports SydaRa.Web.CustomControls

''' <summary>
''' The site's user type, as a site names it: WebFormsUser keeps it under the element FormsUser.
''' </summary>
Public Class FormsUser
    Inherits WebFormsUser
End Class

''' <summary>
''' The group tests compare these names with a user's SecurityKeys.
''' </summary>
Public Enum Groups
    Editors
    SuperAdmin
End Enum

''' <summary>
''' SydaRa.Web's controls as a page renders them, and the example site that tests/run.sh serves
''' at http://127.0.0.1:8080/ (stubs/serve.sh).
''' </summary>
Public Class WebTests

    ''' <summary>
    ''' Tests that use Site need the example site already running there, because nothing in this
    ''' class starts it.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:8080/"

    ''' <summary>
    ''' Reflection finds a non-public instance method by name and invokes it, which lets the tests
    ''' drive a control's lifecycle without a page. If the name does not match, GetMethod returns
    ''' Nothing and the Invoke call throws.
    ''' </summary>
    Private Shared Sub CallProtected(ByVal Target As Object, ByVal Name As String, ParamArray Args() As Object)
        Target.GetType.GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, Args)
    End Sub

    ''' <summary>
    ''' Without a container each call gets a new one, so no cookies carry over. Passing the same
    ''' container keeps a session across requests, and GetResponse throws on error statuses, so a
    ''' failing page fails the test instead of returning text.
    ''' </summary>
    Private Shared Function GetPage(ByVal Url As String, Optional ByVal Cookies As Net.CookieContainer = Nothing) As String
        Dim Request As Net.HttpWebRequest = CType(Net.WebRequest.Create(Url), Net.HttpWebRequest)
        Request.CookieContainer = If(Cookies, New Net.CookieContainer)
        Using Response As Net.WebResponse = Request.GetResponse(), Reader As New IO.StreamReader(Response.GetResponseStream)
            Return Reader.ReadToEnd
        End Using
    End Function

    <Fact>
    Public Sub BorderTableRendersItsCellsInsideTheBorderImages()
        ' Each cell receives its text as a literal child and is then added to the table as a
        ' parsed sub-object, the way a page parser would build it.
        Dim Table As New BorderTable With {.ImgRoot = "img/", .BGColor = "White"}
        For Each CellText As String In New String() {"First", "Second"}
            Dim Cell As New BorderCell
            CallProtected(Cell, "AddParsedSubObject", New System.Web.UI.LiteralControl(CellText))
            CallProtected(Table, "AddParsedSubObject", Cell)
        Next
        ' EnsureChildControls and OnPreRender run before RenderControl, in the order a page runs
        ' them.
        CallProtected(Table, "EnsureChildControls")
        CallProtected(Table, "OnPreRender", EventArgs.Empty)
        Dim Html As New IO.StringWriter
        Table.RenderControl(New System.Web.UI.HtmlTextWriter(Html))
        Dim Text As String = Html.ToString
        Assert.Contains("<img src=""img/topleft.gif"" width = ""25"" height = ""25"">", Text)
        Assert.Contains("background-image:url(img/left.gif)", Text)
        Assert.True(Text.IndexOf(">First<") < Text.IndexOf(">Second<"))
        Assert.True(Text.IndexOf(">Second<") < Text.IndexOf("img/bottomright.gif"))
        ' Splitting on "<tr>" yields one more piece than there are occurrences, hence the minus
        ' one, so exactly four rows are expected.
        Assert.Equal(4, Text.Split(New String() {"<tr>"}, StringSplitOptions.None).Length - 1)

        ' Without BGColor the table renders with no back colour.
        Dim Plain As New BorderTable With {.ImgRoot = "img/"}
        CallProtected(Plain, "EnsureChildControls")
        CallProtected(Plain, "OnPreRender", EventArgs.Empty)
        Html = New IO.StringWriter
        Plain.RenderControl(New System.Web.UI.HtmlTextWriter(Html))
        Assert.DoesNotContain("background-color", Html.ToString)
    End Sub

    <Fact>
    Public Sub MainMenuMarksTheSelectedItemAndLinksFromTheApplicationRoot()
        ' The selected item gets class menuon and no hover handlers. Other items get menuoff with
        ' hover class swaps, links start from the application root, and the external item is
        ' followed directly by the buffer cell.
        Dim Page As String = GetPage(Site & "Default.aspx")
        Assert.Contains("<td class=""menuon"" onclick=""javascript:parent.location=&#39;/Default.aspx&#39;"">Controls</td>", Page)
        Assert.Contains("<td class=""menuoff"" onclick=""javascript:parent.location=&#39;/Admin.aspx&#39;"" onmouseover=""javascript:this.className=&#39;menuhover&#39;"" onmouseout=""javascript:this.className=&#39;menuoff&#39;"">Admin</td>", Page)
        Assert.Contains("onmouseout=""javascript:this.className=&#39;external&#39;"">Vendor</td><td class=""menubuffercell""", Page)
    End Sub

    <Fact>
    Public Sub GalleryAndImageMakeTheirThumbnailsOnceAndReuseThem()
        ' The image folder is found relative to the test assembly. Deleting the generated files
        ' first forces this page request to create them, and File.Delete does not fail when a file
        ' is already absent.
        Dim Img As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WebTests).Assembly.Location), "../../../examples/SydaRaWeb/img")
        For Each Made As String In New String() {"tn_wide.png", "wide_200px.png"}
            IO.File.Delete(IO.Path.Combine(Img, Made))
        Next
        Dim Page As String = GetPage(Site & "Default.aspx")
        Assert.Contains("id=""ctl03_ctl02__imggallerygroup0""", Page)
        Assert.Contains("style=""border-collapse:collapse;display:none;""", Page)
        Assert.Contains("src=""img/tn_wide.png"" alt=""A wide picture""", Page)
        Assert.Contains("function ViewImg(imgpreviewid, url){", Page)
        Assert.Contains("<img src=""img/wide_200px.png"" style=""width:200px;"" />", Page)
        Assert.Contains("<img src=""img/narrow.png"" style=""width:120px;"" />", Page)
        ' Using disposes the bitmap, so the generated file is not left locked for later requests.
        Using Thumb As New Bitmap(IO.Path.Combine(Img, "tn_wide.png"))
            Assert.Equal(New Size(100, 150), Thumb.Size)
        End Using
        ' A second request must leave the resized file's write time unchanged, which shows that it
        ' is reused and not made again.
        Dim Made1 As Date = IO.File.GetLastWriteTime(IO.Path.Combine(Img, "wide_200px.png"))
        GetPage(Site & "Default.aspx")
        Assert.Equal(Made1, IO.File.GetLastWriteTime(IO.Path.Combine(Img, "wide_200px.png")))
    End Sub

    <Fact>
    Public Sub AdminHelpersWriteTheirScriptsLogMailAndFetchAPageWithTheSession()
        ' One container is shared by the Session and Admin requests so that Admin sees the visitor
        ' stored in the session. The GUID keeps the value unique per run.
        Dim Cookies As New Net.CookieContainer
        Dim Visitor As String = "v" & Guid.NewGuid.ToString("N")
        Assert.Equal("Visitor: " & Visitor, GetPage(Site & "Session.aspx?visitor=" & Visitor, Cookies))
        Dim Page As String = GetPage(Site & "Admin.aspx", Cookies)
        Assert.StartsWith("<script language=javascript>alert('Saved \'draft\'');window.location = 'Default.aspx';</script>", Page)
        Assert.Contains("<script language=javascript>document.getElementById('TxtName').focus()</script>", Page)
        Assert.Contains("document.getElementById(&#39;BtnGo&#39;).click();return false;", Page)
        Assert.Contains("<option selected=""selected"" value=""2"">Medium</option>", Page)
        Assert.Contains("<pre>Visitor: " & Visitor & "</pre>", Page)
        Assert.DoesNotContain("Debug:", Page)
        ' Each kill request is sent separately and without cookies. The page must stop with the
        ' message and render no form.
        Assert.Contains("Stopped by Kill", GetPage(Site & "Admin.aspx?kill=1"))
        Assert.DoesNotContain("<form", GetPage(Site & "Admin.aspx?kill=1"))
        ' The log and the mail capture are read only after the requests above, at paths relative
        ' to the test assembly.
        Dim Log As String = IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WebTests).Assembly.Location), "../../../examples/SydaRaWeb/App_Data/log.txt"))
        Assert.Contains("Logged from Admin.aspx", Log)
        Assert.Contains("Subject: From the site", IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WebTests).Assembly.Location), "smtp.log")))
    End Sub

    <Fact>
    Public Sub FormsLoginIsReadBackWithItsGroupsAndSignedOut()
        ' The login cookie lands in the shared container. User.aspx reads back the user and
        ' groups, and after Logout the same container must show nobody.
        Dim Cookies As New Net.CookieContainer
        Assert.Equal("Signed in: ann@example.test", GetPage(Site & "Login.aspx?email=ann@example.test&keys=editors", Cookies))
        Assert.Equal("User: ann@example.test<br>Editors: True<br>Authors: False<br>SuperAdmin: False", GetPage(Site & "User.aspx", Cookies))
        GetPage(Site & "Logout.aspx", Cookies)
        Assert.Equal("Nobody is signed in", GetPage(Site & "User.aspx", Cookies))

        ' A corrupted cookie, one that no longer decrypts, signs nobody in.
        Cookies = New Net.CookieContainer
        ' The cookie carries the auth name but a value the login never issued, and the site must
        ' treat it as signed out rather than fail.
        Cookies.Add(New Net.Cookie("SydaRaAuth", "QUJDREVGMDEyMzQ1Njc4OQ==", "/", "127.0.0.1"))
        Assert.Equal("Nobody is signed in", GetPage(Site & "User.aspx", Cookies))
    End Sub

    <Fact>
    Public Sub GroupRulesLetSuperadminAndAdminThroughAndMatchOwnKeysInAnyCase()
        ' The asserts fix these rules: a SuperAdmin key in any case passes every group, and Admin
        ' passes Editors but not SuperAdmin. Semicolon-separated keys match a group name in any
        ' case.
        Assert.True(New FormsUser With {.SecurityKeys = "SuperAdmin"}.IsInGroup(Groups.SuperAdmin))
        Assert.True(New FormsUser With {.SecurityKeys = "superadmin"}.IsInGroup(Groups.Editors))
        Assert.True(New FormsUser With {.SecurityKeys = "Admin"}.IsInGroup(Groups.Editors))
        Assert.False(New FormsUser With {.SecurityKeys = "admin"}.IsInGroup(Groups.SuperAdmin))
        Assert.True(New FormsUser With {.SecurityKeys = "readers;EDITORS"}.IsInGroup(Groups.Editors))
        Assert.False(New FormsUser With {.SecurityKeys = "readers"}.IsInGroup(Groups.Editors))
    End Sub

    <Fact>
    Public Sub AUserSurvivesSerialization()
        ' Deserializing with the concrete type must give back that derived type with the email,
        ' keys and persistence flag intact.
        Dim Back As WebFormsUser = WebFormsUser.Deserialize(New FormsUser With {.Email = "ann@example.test", .SecurityKeys = "editors", .IsPersistent = True}.Serialize, GetType(FormsUser))
        Assert.IsType(Of FormsUser)(Back)
        Assert.Equal("ann@example.test", Back.Email)
        Assert.Equal("editors", Back.SecurityKeys)
        Assert.True(Back.IsPersistent)
    End Sub

    <Fact>
    Public Sub TheServiceProxyCallsTheVendorStandIn()
        Dim Service As New SydaRa.Web.com.sydarasoftware.www.FENSAREXWebService
        Assert.Contains("<item text=""Home""", Service.GetMenu)
        Assert.Equal("demo", Service.Login("demo", "demo"))
        Assert.Equal("", Service.Login("demo", "wrong"))
        Dim Trace As String = "trace " & Guid.NewGuid.ToString
        Service.UploadTrace(Trace)
        Assert.Contains(Trace, IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WebTests).Assembly.Location), "../../../stubs/VendorService/App_Data/traces.txt")))
        Assert.Contains("Uploaded trace at the service: Trace from the site at ", GetPage(Site & "Service.aspx"))
        ' This is a second request to the Service page, so each assertion is checked against its
        ' own response.
        Assert.EndsWith(" True</p>", GetPage(Site & "Service.aspx"))
    End Sub

End Class

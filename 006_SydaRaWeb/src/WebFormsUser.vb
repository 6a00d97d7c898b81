' Represents the signed-in user of an ASP.NET forms-authentication site and carries that user
' inside the authentication cookie. SaveToFormsAuthentication serializes the object to XML, puts
' it in an encrypted ticket's user data and writes the cookie. Current reads that cookie back,
' decrypts the ticket and rebuilds the object through Deserialize. IsInGroup checks the delimited
' SecurityKeys field, where superadmin and admin keys grant wider access.
Option Strict On


Imports System.Web
Imports System.Web.Security

Public Class WebFormsUser

    Public ReadOnly Property IsAuthenticated As Boolean
        Get
            Return System.Web.HttpContext.Current.User.Identity.IsAuthenticated
        End Get
    End Property

    ''' <summary>
    ''' Superadmin matches every key, and admin matches every key except superadmin itself; for
    ''' example, with SecurityKeys "admin;editor" a key named Reports is granted but a key named
    ''' SuperAdmin is not.
    ''' </summary>
    Public Overloads Function IsInGroup(ByVal Key As System.Enum, Optional ByVal KeySplit As String = ";") As Boolean

        If IsInGroup("superadmin", KeySplit) Then Return True

        If Not Key.ToString.ToLower = "superadmin" And _
            IsInGroup("admin", KeySplit) Then Return True

        Return IsInGroup(Key.ToString, KeySplit)
    End Function

    ''' <summary>
    ''' The comparison ignores case and splits on the first character of KeySplit only. With no
    ''' match the loop ends and the function returns the Boolean default, False. An empty
    ''' SecurityKeys gives one empty piece, which matches only an empty key.
    ''' </summary>
    Private Overloads Function IsInGroup(ByVal Key As String, Optional ByVal KeySplit As String = ";") As Boolean
        Dim S As String = Me.SecurityKeys

        Dim Pieces As String() = S.Split(CChar(KeySplit))


        For Each Piece As String In Pieces
            If Piece.ToLower = Key.ToLower Then Return True
        Next
    End Function

    Public Email As String = "temp"
    Public SecurityKeys As String = ""
    ''' <summary>
    ''' Decides whether SaveToFormsAuthentication gives the cookie a far-future expiry.
    ''' </summary>
    Public IsPersistent As Boolean = False

    ''' <summary>
    ''' The serialized object is wrapped in a data root element, the shape Deserialize expects when
    ''' it selects data/FormsUser.
    ''' </summary>
    Public Function Serialize() As String
        Dim XmlDocument As New Xml.XmlDocument()
        Dim EncapsulatingNode As Xml.XmlElement = XmlDocument.CreateElement("data")
        XmlDocument.AppendChild(EncapsulatingNode)

        Dim SerializedObject As Xml.XmlElement = SydaRa.Objects.Serialization.Serialize(Me, "")

        EncapsulatingNode.AppendChild(XmlDocument.ImportNode(SerializedObject, True))
        Return XmlDocument.OuterXml
    End Function

    Public Shared Function Deserialize(ByVal S As String, ByVal T As Type) As WebFormsUser
        Dim XmlDocument As New Xml.XmlDocument()
        ' With no resolver, external resources referenced by the XML are not fetched while
        ' loading.
        XmlDocument.XmlResolver = Nothing
        XmlDocument.LoadXml(S)
        Dim XmlNode As Xml.XmlElement = CType(XmlDocument.SelectSingleNode("data/FormsUser"), Xml.XmlElement)

        Try
            Return CType(SydaRa.Objects.Serialization.Deserialize(XmlNode, T), WebFormsUser)
        Catch Ex As Exception
            Throw New Exception("Could not deserialize '" & XmlNode.OuterXml & "'")
        End Try
    End Function

    Public Shared Function Current(ByVal ExpectedType As System.Type) As WebFormsUser
        Dim CookieName As String = System.Web.Security.FormsAuthentication.FormsCookieName
        Dim AuthCookie As HttpCookie = Nothing
        Try
            AuthCookie = HttpContext.Current.Request.Cookies(CookieName)
        Catch ex As Exception
            Throw New Exception("Could not load cookie (" & CookieName & "): " & ex.ToString)
        End Try

        ' With no cookie, an empty cookie, a cookie that cannot be decrypted, an expired ticket
        ' or empty UserData, the result is Nothing rather than an exception.
        If AuthCookie Is Nothing Then Return Nothing
        If AuthCookie.Value = "" Then Return Nothing

        Dim authTicket As System.Web.Security.FormsAuthenticationTicket

        If Not AuthCookie Is Nothing Then
            If AuthCookie.Value <> "" Then
                authTicket = System.Web.Security.FormsAuthentication.Decrypt(AuthCookie.Value)
                ' The ticket has its own one-hour expiry, so even a persistent cookie yields
                ' Nothing an hour after it was written.
                If authTicket IsNot Nothing AndAlso Not authTicket.Expired AndAlso authTicket.UserData <> "" Then

                    Return Deserialize(authTicket.UserData, ExpectedType)
                End If
            End If
        End If

        Return Nothing
    End Function

    Public Sub SaveToFormsAuthentication()
        Dim cookieName As String = FormsAuthentication.FormsCookieName
        'Creating the ticket that holds the user's information
        Dim tkt As FormsAuthenticationTicket
        Dim cookiestr As String
        Dim ck As HttpCookie
        ' The ticket is version 1, is named by Email, is valid from now for one hour and holds the
        ' whole serialized user as user data.
        tkt = New FormsAuthenticationTicket(1, Email, Now, Now.AddHours(1), Me.IsPersistent, Serialize())

        'Encrypt the ticket using the machine key
        cookiestr = FormsAuthentication.Encrypt(tkt)

        'Create the cookie
        ck = New HttpCookie(cookieName, cookiestr)

        ' A persistent cookie gets a fixed far-future date; otherwise no expiry is set and the
        ' browser keeps the cookie only for its session.
        If Me.IsPersistent Then ck.Expires = New Date(3000, 1, 1)
        HttpContext.Current.Response.Cookies.Add(ck)
    End Sub
    Public Sub SignOutOfFormsAuthentication()
        Dim cookie As System.Web.HttpCookie = System.Web.HttpContext.Current.Response.Cookies(System.Web.Security.FormsAuthentication.FormsCookieName)
        If Not cookie Is Nothing Then
            ' Drops any authentication cookie already queued on this response, such as one added
            ' by SaveToFormsAuthentication, before FormsAuthentication.SignOut clears the cookie.
            System.Web.HttpContext.Current.Response.Cookies.Remove(System.Web.Security.FormsAuthentication.FormsCookieName)
        End If
        System.Web.Security.FormsAuthentication.SignOut()

    End Sub

End Class

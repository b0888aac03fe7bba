' Stands in for the image search web service (an OData v2 Atom feed over HTTP with Basic
' authentication by account key) that the program's web image search queries. It lists the images
' of a local folder whose file names contain the keywords, serves them and scaled thumbnails, and
' charges each search to the key's balance. Listens on 127.0.0.1 only.
Imports System.Drawing
Imports System.IO
Imports System.Net
Imports System.Text
Imports <xmlns="http://www.w3.org/2005/Atom">
Imports <xmlns:d="http://schemas.microsoft.com/ado/2007/08/dataservices">
Imports <xmlns:m="http://schemas.microsoft.com/ado/2007/08/dataservices/metadata">

Public Class SearchServer
    Private Const KTHUMBSIZE As Integer = 160
    Private Const KINSUFFICIENT As String = "Insufficient balance for the subscribed offer in user's account"
    Private mListener As New HttpListener
    Private mFolder As String
    Private mBalance As Dictionary(Of String, Integer)  ' account key -> searches left
    Private mRoot As String

    ' Serves http://127.0.0.1:port/Bing/Search/ (the root the program's settings name).
    Public Sub Start(ByVal port As Integer, ByVal folder As String, ByVal balance As Dictionary(Of String, Integer))
        mFolder = folder
        mBalance = balance
        mRoot = String.Format("http://127.0.0.1:{0}/Bing/Search/", port)
        ' Only requests to the local machine reach this listener, unlike the public service, which
        ' is reached over the network.
        mListener.Prefixes.Add(mRoot)
        mListener.Start()
        Dim t As New Threading.Thread(AddressOf Listen)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub [Stop]()
        mListener.Close()
    End Sub

    Private Sub Listen()
        While True
            Dim ctx As HttpListenerContext
            Try
                ctx = mListener.GetContext()
            Catch ex As Exception
                Return  ' stopped
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub(o) Answer(ctx))
        End While
    End Sub

    ' {root}Image?Query=... (or Image()?...): the feed; {root}Media/<file> and {root}Thumbnail/<file>: the images.
    Private Sub Answer(ByVal ctx As HttpListenerContext)
        Dim res As HttpListenerResponse = ctx.Response
        Try
            Dim parts() As String = ctx.Request.Url.AbsolutePath.Substring(New Uri(mRoot).AbsolutePath.Length).Split("/"c)
            If parts(0) = "Image" Or parts(0) = "Image()" Then
                Search(ctx.Request, res)
            ElseIf parts.Length = 2 AndAlso (parts(0) = "Media" Or parts(0) = "Thumbnail") Then
                Dim f As String = Path.Combine(mFolder, Path.GetFileName(Uri.UnescapeDataString(parts(1))))
                If parts(0) = "Media" Then
                    Send(res, "image/" + Path.GetExtension(f).TrimStart("."c).ToLower.Replace("jpg", "jpeg"), File.ReadAllBytes(f))
                Else
                    Send(res, "image/jpeg", Thumb(f))
                End If
            Else
                res.StatusCode = 404
            End If
        Catch ex As Exception
            res.StatusCode = 404
        Finally
            res.Close()
        End Try
    End Sub

    Private Sub Search(ByVal req As HttpListenerRequest, ByVal res As HttpListenerResponse)
        Dim key As String = Nothing
        Dim auth As String = req.Headers("Authorization")
        If auth IsNot Nothing AndAlso auth.StartsWith("Basic ") Then
            key = Encoding.UTF8.GetString(Convert.FromBase64String(auth.Substring(6))).Split(":"c)(0)
        End If
        If key Is Nothing OrElse Not mBalance.ContainsKey(key) Then
            res.StatusCode = 401
            res.AddHeader("WWW-Authenticate", "Basic realm=""Search""")
            Return
        End If
        SyncLock mBalance
            If mBalance(key) <= 0 Then
                res.StatusCode = 503
                Send(res, "text/plain", Encoding.UTF8.GetBytes(KINSUFFICIENT))
                Return
            End If
            mBalance(key) -= 1
        End SyncLock

        ' Text parameters come quoted: Query='red apple', ImageFilters='Size:Medium'.
        Dim words() As String = Arg(req, "Query").ToLower.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        ' Only a missing filter or a lone Size filter ever matches here; any other filter value,
        ' which the real service would apply, leaves the feed empty.
        Dim filter As String = Arg(req, "ImageFilters")
        Dim skip As Integer = CInt(If(req.QueryString("$skip"), "0"))
        Dim top As Integer = CInt(If(req.QueryString("$top"), "50"))
        ' Keywords are matched only against the names of files in the local folder, unlike a web
        ' image search; every word must appear in the name.
        Dim found = From f In Directory.GetFiles(mFolder) Order By f
                    Where words.All(Function(w) Path.GetFileNameWithoutExtension(f).ToLower.Contains(w))
                    Let size = SizeName(f)
                    Where size IsNot Nothing AndAlso (filter = "" OrElse filter = "Size:" + size)
                    Select Path.GetFileName(f)
        Dim now As String = DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ssZ")
        Dim feed As XElement =
            <feed xml:base=<%= mRoot %>>
                <title type="text">Image</title>
                <id><%= req.Url.AbsoluteUri %></id>
                <updated><%= now %></updated>
                <%= From name In found.Skip(skip).Take(top) Select Entry(name, now) %>
            </feed>
        res.AddHeader("DataServiceVersion", "1.0;")
        Send(res, "application/atom+xml;type=feed;charset=utf-8", Encoding.UTF8.GetBytes(feed.ToString()))
    End Sub

    ' One ImageResult: ID (key), MediaUrl and the complex Thumbnail with its MediaUrl.
    Private Function Entry(ByVal name As String, ByVal now As String) As XElement
        Dim id As New Guid(System.Security.Cryptography.MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(name)))
        Dim file As String = Uri.EscapeDataString(name)
        Return <entry>
                   <id><%= mRoot + "Image(guid'" + id.ToString() + "')" %></id>
                   <title type="text">ImageResult</title>
                   <updated><%= now %></updated>
                   <author><name/></author>
                   <category term="Bing.ImageResult" scheme="http://schemas.microsoft.com/ado/2007/08/dataservices/scheme"/>
                   <content type="application/xml">
                       <m:properties>
                           <d:ID m:type="Edm.Guid"><%= id %></d:ID>
                           <d:MediaUrl><%= mRoot + "Media/" + file %></d:MediaUrl>
                           <d:Thumbnail m:type="Bing.Thumbnail">
                               <d:MediaUrl><%= mRoot + "Thumbnail/" + file %></d:MediaUrl>
                           </d:Thumbnail>
                       </m:properties>
                   </content>
               </entry>
    End Function

    ' The client sends the keywords as UTF-8 (on Windows, QueryString would decode them with the
    ' system code page).
    Private Shared Function Arg(ByVal req As HttpListenerRequest, ByVal name As String) As String
        Return If(System.Web.HttpUtility.ParseQueryString(req.Url.Query, System.Text.Encoding.UTF8)(name), "").Trim("'"c)
    End Function

    ' Small below 200 pixels on the longer side, Medium up to 500, Large above; Nothing if not an image.
    Private Shared Function SizeName(ByVal f As String) As String
        Try
            Using img As Image = Image.FromFile(f)
                Dim side As Integer = Math.Max(img.Width, img.Height)
                Return If(side < 200, "Small", If(side <= 500, "Medium", "Large"))
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' JPEG scaled down to KTHUMBSIZE on the longer side.
    Private Shared Function Thumb(ByVal f As String) As Byte()
        Using img As Image = Image.FromFile(f)
            Dim k As Double = Math.Min(1.0, KTHUMBSIZE / Math.Max(img.Width, img.Height))
            Using bmp As New Bitmap(img, Math.Max(1, CInt(img.Width * k)), Math.Max(1, CInt(img.Height * k))), ms As New MemoryStream
                bmp.Save(ms, Imaging.ImageFormat.Jpeg)
                Return ms.ToArray()
            End Using
        End Using
    End Function

    Private Shared Sub Send(ByVal res As HttpListenerResponse, ByVal type As String, ByVal body() As Byte)
        res.ContentType = type
        res.ContentLength64 = body.Length
        res.OutputStream.Write(body, 0, body.Length)
    End Sub
End Class

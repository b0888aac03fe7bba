Imports System.Data.Services.Client
Imports System.Data.Services.Common

Namespace Bing
    ''' <summary>
    ''' OData client of the image search service (Get_rootUrl of BingSearchConfig).
    ''' </summary>
    Public Class BingSearchContainer
        Inherits DataServiceContext

        Public Sub New(ByVal serviceRoot As Uri)
            MyBase.New(serviceRoot)
            ' The service may send more properties than ImageResult keeps.
            Me.IgnoreMissingProperties = True
        End Sub

        ' GET {root}/Image?Query='...'[&Options=...]...: text parameters go quoted and escaped.
        Public Function Image(ByVal Query As String, ByVal Options As String, ByVal Market As String, ByVal Adult As String, ByVal Latitude As Double?, ByVal Longitude As Double?, ByVal ImageFilters As String) As DataServiceQuery(Of ImageResult)
            Dim q As DataServiceQuery(Of ImageResult) = Me.CreateQuery(Of ImageResult)("Image")
            ' The two arrays pair by index, so a name and its value must sit at the same place in
            ' each.
            Dim names() As String = {"Query", "Options", "Market", "Adult", "ImageFilters"}
            Dim values() As String = {Query, Options, Market, Adult, ImageFilters}
            For i As Integer = 0 To names.Length - 1
                ' A Nothing parameter is left out of the query; an empty string is still sent, as
                ' ''.
                If values(i) IsNot Nothing Then
                    ' AddQueryOption returns a new query, so q is set again each time. For
                    ' example, Query "red car" goes as Query='red%20car'.
                    q = q.AddQueryOption(names(i), "'" + Uri.EscapeDataString(values(i)) + "'")
                End If
            Next
            If Latitude.HasValue Then
                ' Numbers go without quotes.
                q = q.AddQueryOption("Latitude", Latitude.Value)
            End If
            If Longitude.HasValue Then
                q = q.AddQueryOption("Longitude", Longitude.Value)
            End If
            Return q
        End Function
    End Class

    ''' <summary>
    ''' ID is the key the context tracks each result by.
    ''' </summary>
    <DataServiceKey("ID")>
    Public Class ImageResult
        Public Property ID As Guid
        Public Property MediaUrl As String
        ''' <summary>
        ''' Only the thumbnail's MediaUrl is kept; other properties the service sends are skipped
        ''' through IgnoreMissingProperties.
        ''' </summary>
        Public Property Thumbnail As Thumbnail
    End Class

    Public Class Thumbnail
        Public Property MediaUrl As String
    End Class
End Namespace

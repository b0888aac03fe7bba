''' <summary>
''' One search result: the image's address and its thumbnail's.
''' </summary>
Public Structure NorvavanSearchUrl
    Public mediaUrl As String
    Public thumbnailUrl As String
End Structure

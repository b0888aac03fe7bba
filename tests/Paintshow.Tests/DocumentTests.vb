Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows
Imports Paintshow
Imports Xunit

''' <summary>
''' A list of pages is written and read by BinaryFormatter with a CustomizedBinder on each side. The
''' tests also check that the binder refuses anything a document does not hold.
''' </summary>
Public Class DocumentTests

    ''' <summary>
    ''' One page as getPageList lays it out: strokes, background mode, background marker, page
    ''' number, then the page's objects, a picture layer being a nested list.
    ''' </summary>
    Private Function NewPage() As ArrayList
        ' A 2 by 2 bitmap with one red pixel at (1, 0), so the comparison can tell the read-back
        ' image from a blank one of the same size.
        Dim bmp As New System.Drawing.Bitmap(2, 2)
        bmp.SetPixel(1, 0, System.Drawing.Color.Red)
        ' The layer is a list nested inside the page, so the comparison has to recurse into a list
        ' within a list.
        Dim layer As New ArrayList From {
            New SerImage With {.img = bmp, .ImgType = "png", .lft = 10, .top = 20, .scxM = 1, .scX = 1.5, .scY = 2, .AngRot = 30},
            "NoStrokes",
            New SerRectange With {.w = 40, .h = 30, .Lft = 5, .top = 6, .stk = "#FF000000", .thick = 2, .radx = 1, .rady = 1}}
        ' Each record type appears in the page, so one round trip covers the fields of every one
        ' of them.
        Return New ArrayList From {
            "NoStrokes", CShort(0), "NoBackPicture", 1,
            New SeLine With {.p1 = New Point(1, 2), .p2 = New Point(30, 40), .stk = "#FFFF0000", .dashArray = "", .thick = 3},
            New SePolyon With {.p1 = New Point(1, 1), .p2 = New Point(9, 1), .P3 = New Point(9, 9), .P4 = New Point(1, 9), .stk = "#FF0000FF", .dashArray = "2 1", .fil = "#FFFFFF00", .thick = 1},
            New SerTextbox With {.txt = "Hello", .strokes = "NoStrokes", .fcolor = "#FF000000", .bcolor = "#00FFFFFF", .lft = 7, .top = 8, .tWidth = 100, .tHeight = 50, .fSize = 12},
            New SerMp3 With {.LinkFile = "a.mp3", .data = New Byte() {1, 2, 3}, .lft = 200, .top = 200},
            layer}
    End Function

    ''' <summary>
    ''' Same lists, same record types, same field values (a bitmap by size and pixels).
    ''' </summary>
    Private Sub AssertSameContent(ByVal expected As Object, ByVal actual As Object)
        ' Types must match exactly. A record read back as another class, or the CShort(0) read
        ' back as an Integer, fails here before any value is compared.
        Assert.Equal(expected.GetType, actual.GetType)
        If TypeOf expected Is ArrayList Then
            ' Count and indexing are late-bound on Object. Counts are checked first so the loop
            ' cannot index past the end of actual.
            Assert.Equal(expected.Count, actual.Count)
            For i As Integer = 0 To expected.Count - 1
                AssertSameContent(expected(i), actual(i))
            Next
        ElseIf TypeOf expected Is System.Drawing.Bitmap Then
            ' Bitmaps are compared only by size and the one pixel NewPage sets.
            Assert.Equal(expected.Size, actual.Size)
            Assert.Equal(expected.GetPixel(1, 0).ToArgb, actual.GetPixel(1, 0).ToArgb)
        ElseIf expected.GetType.Namespace = "Paintshow" Then
            For Each f As Reflection.FieldInfo In expected.GetType.GetFields
                If f.GetValue(expected) Is Nothing Then
                    Assert.Null(f.GetValue(actual))
                Else
                    AssertSameContent(f.GetValue(expected), f.GetValue(actual))
                End If
            Next
        Else
            ' Strings, numbers, Points and every other value fall back to Equals.
            Assert.Equal(expected, actual)
        End If
    End Sub

    <Fact>
    Public Sub SavedDocumentOpensWithTheSameContent()
        Dim doc As New ArrayList From {NewPage(), NewPage()}
        ' A fresh GUID name in the temp folder keeps runs from colliding.
        Dim fn As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pts")
        ' As SaveFile writes it ...
        Dim bf As New BinaryFormatter
        ' Both the writing and the reading formatter carry a CustomizedBinder.
        bf.Binder = New CustomizedBinder
        Dim fs As New FileStream(fn, FileMode.Create)
        bf.Serialize(fs, doc)
        fs.Close()
        ' ... and OpenFile reads it.
        Dim stream As New FileStream(fn, FileMode.Open)
        Dim bs As New BinaryFormatter()
        bs.Binder = New CustomizedBinder()
        Dim ArrY As ArrayList = bs.Deserialize(stream)
        stream.Close()
        ' The whole two-page tree is compared, so a field lost or changed in any record of either
        ' page fails the test.
        AssertSameContent(doc, ArrY)
    End Sub

    <Fact>
    Public Sub FileThatIsNotADocumentFailsToOpen()
        Dim fn As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".pts")
        File.WriteAllText(fn, "just some text, not a saved document")
        Dim stream As New FileStream(fn, FileMode.Open)
        Dim bs As New BinaryFormatter()
        bs.Binder = New CustomizedBinder()
        Try
            ' Plain text is not a BinaryFormatter stream, and the test expects the read to fail
            ' with SerializationException.
            Assert.Throws(Of SerializationException)(Function() bs.Deserialize(stream))
        Finally
            stream.Close()
        End Try

        ' A file that names a type no document holds is not read either.
        Dim other As New BinaryFormatter
        Using fs As New FileStream(fn, FileMode.Create)
            ' Written by a formatter with no binder, so the stream is well formed. The failure can
            ' then come only from the reading binder meeting a Hashtable.
            other.Serialize(fs, New ArrayList From {New Hashtable From {{"a", 1}}})
        End Using
        Using fs As New FileStream(fn, FileMode.Open)
            Assert.Throws(Of SerializationException)(Function() bs.Deserialize(fs))
        End Using
    End Sub

    <Fact>
    Public Sub RecordsWrittenUnderAnotherAssemblyNameBindToThisProgram()
        Dim b As New CustomizedBinder
        ' A record saved under another assembly and namespace, OldShow.SeLine, must bind to this
        ' program's own SeLine Type object, as Assert.Same demands.
        Assert.Same(GetType(SeLine), b.BindToType("OldShow, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null", "OldShow.SeLine"))
        ' Library types keep their own binding: ArrayList from mscorlib resolves to the
        ' framework's ArrayList.
        Assert.Same(GetType(ArrayList), b.BindToType("mscorlib", "System.Collections.ArrayList"))
    End Sub

End Class

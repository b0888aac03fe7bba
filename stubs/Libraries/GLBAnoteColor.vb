' Stands in for GLBoardAnnotePublic.GLBAnoteColor of an outside annotation library: the project's
' own replacement, written from the program's callers. The colour of an ink stroke written into
' an Office file.

Namespace GLBoardAnnotePublic

    Public Structure GLBAnoteColor
        Public A As Byte
        Public R As Byte
        Public G As Byte
        Public B As Byte
    End Structure

End Namespace

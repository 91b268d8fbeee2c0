''' <summary>
''' Wraps an integer category ID that converts implicitly to and from Integer and displays as the
''' localized name that ModFile.GetCategoryName looks up.
''' </summary>
Public Class Category
    Public CategoryID As Integer = 0

    Public Sub New(ByVal id As Integer)
        CategoryID = id
    End Sub

    Public Overrides Function ToString() As String
        Return ModFile.GetCategoryName(CategoryID)
    End Function

    Public Shared Widening Operator CType(ByVal cat As Category) As Integer
        Return cat.CategoryID
    End Operator

    Public Shared Widening Operator CType(ByVal cat As Integer) As Category
        Return New Category(cat)
    End Operator
End Class

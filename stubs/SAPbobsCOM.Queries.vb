' Stand-in for the data interface's saved queries, query categories, formatted searches and item texts
' (SAPbobsCOM), kept in OUQR, OQCN, CSHS and the stand-in's own table DynamicStrings.
Namespace SAPbobsCOM

    Public Class UserQueries
        Inherits CompanyObject
        Private Key As Integer = -1
        Public Query As String, QueryDescription As String, QueryCategory As Integer = -1

        Public Function GetByKey(ByVal internalKey As Integer, ByVal category As Integer) As Boolean
            Dim rs As Recordset = Company.Rows("SELECT QName, QString FROM OUQR WHERE IntrnalKey = @p0 AND QCategory = @p1", internalKey, category)
            If rs.EoF Then Return False
            Key = internalKey : QueryCategory = category : QueryDescription = Convert.ToString(rs.Data(0)(0)) : Query = Convert.ToString(rs.Data(0)(1))
            Return True
        End Function

        Public Function Add() As Integer
            Return Company.Run(Sub() Company.Execute("INSERT INTO OUQR (QCategory, QName, QString) VALUES (@p0, @p1, @p2)", QueryCategory, QueryDescription, Query))
        End Function

        Public Function Remove() As Integer
            Return Company.Run(Sub() Company.Execute("DELETE FROM OUQR WHERE IntrnalKey = @p0", Key))
        End Function
    End Class

    Public Class QueryCategories
        Inherits CompanyObject
        Public Name As String, Permissions As String

        Public Function Add() As Integer
            Return Company.Run(Sub() Company.Execute("INSERT INTO OQCN (CatName, PermMask) VALUES (@p0, @p1)", Name, Permissions))
        End Function
    End Class

    Public Class FormattedSearches
        Inherits CompanyObject
        Private Index As Integer = -1
        Public FormID As String, ItemID As String, ColumnID As String = "-1", FieldID As String = "", QueryID As Integer
        Public Action As BoFormattedSearchActionEnum, Refresh As BoYesNoEnum, ByField As BoYesNoEnum, ForceRefresh As BoYesNoEnum

        Public Function GetByKey(ByVal key As Integer) As Boolean
            If Company.Rows("SELECT IndexID FROM CSHS WHERE IndexID = @p0", key).EoF Then Return False
            Index = key
            Return True
        End Function

        Public Function Add() As Integer
            Return Company.Run(Sub() Company.Execute("INSERT INTO CSHS (FormID, ItemID, ColID, Action, QueryId, Refresh, ByField, FieldID, FrceRfrsh) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)",
                                                     FormID, ItemID, ColumnID, CInt(Action), QueryID, CInt(Refresh), CInt(ByField), FieldID, CInt(ForceRefresh)))
        End Function

        Public Function Remove() As Integer
            Return Company.Run(Sub() Company.Execute("DELETE FROM CSHS WHERE IndexID = @p0", Index))
        End Function
    End Class

    Public Class DynamicSystemStrings
        Inherits CompanyObject
        Public FormID As String, ItemID As String, ColumnID As String, ItemString As String, IsBold As BoYesNoEnum, IsItalics As BoYesNoEnum

        Public Function GetByKey(ByVal form As String, ByVal item As String, ByVal column As String) As Boolean
            If Company.Rows("SELECT ItemString FROM DynamicStrings WHERE FormID = @p0 AND ItemID = @p1 AND ColumnID = @p2", form, item, column).EoF Then Return False
            FormID = form : ItemID = item : ColumnID = column
            Return True
        End Function

        Public Function Add() As Integer
            Return Company.Run(Sub() Company.Execute("INSERT INTO DynamicStrings (FormID, ItemID, ColumnID, ItemString, IsBold, IsItalics) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                                                     FormID, ItemID, ColumnID, ItemString, CInt(IsBold), CInt(IsItalics)))
        End Function

        Public Function Update() As Integer
            Return Company.Run(Sub() Company.Execute("UPDATE DynamicStrings SET ItemString = @p3, IsBold = @p4, IsItalics = @p5 WHERE FormID = @p0 AND ItemID = @p1 AND ColumnID = @p2",
                                                     FormID, ItemID, ColumnID, ItemString, CInt(IsBold), CInt(IsItalics)))
        End Function
    End Class

End Namespace

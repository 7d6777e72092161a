' Saved queries, formatted searches, alerts, report layouts and item texts.
Public Class GuardadasTests
    Inherits ConArranque

    Public Sub New(ByVal arranque As Arranque)
        MyBase.New(arranque)
    End Sub

    <Fact>
    Public Sub CategoriesAndQueriesMadeOnceAndFound()
        F.createQueryCategory("CAT1")
        F.createQueryCategory("CAT1")
        Assert.Equal(1L, A.Sql("SELECT COUNT(*) FROM OQCN WHERE CatName = @p0", "CAT1"))
        Dim cat1 As Integer = F.getIdQueryCat("CAT1")
        Assert.Equal(cat1, F.getIdQueryCat2("CAT1", A.Compania))
        F.createQuery("Q1", "SELECT 1", "CAT2", A.Compania, True)
        Dim cat2 As Integer = F.getIdQueryCat("CAT2")
        Dim q1 As Integer = F.getIdQuery("Q1", cat2)
        Assert.Equal("SELECT 1", A.Sql("SELECT QString FROM OUQR WHERE IntrnalKey = @p0", q1))
        Assert.Equal(q1, F.getIdQuery2("Q1", cat2, A.Compania))
        Assert.Equal(-1, F.getIdQuery("Q1", cat1))
        Assert.Equal(-1, F.getIdQueryCat("NADA"))
    End Sub

    <Fact>
    Public Sub CreaQueryEmptiesItsCategoryFirstOrMakesIt()
        F.creaQuery("Q3", "SELECT 3", "CAT3", True)
        Dim cat3 As Integer = F.getIdQueryCat("CAT3")
        Assert.Equal("YYYYYYYYYYYYYYYYYYYY", A.Sql("SELECT PermMask FROM OQCN WHERE CategoryId = @p0", cat3))
        Assert.NotEqual(-1, F.getIdQuery("Q3", cat3))
        F.creaQuery("Q4", "SELECT 4", "CAT3")
        Assert.NotEqual(-1, F.getIdQuery("Q3", cat3))
        F.creaQuery("Q5", "SELECT 5", "CAT3", True)
        Assert.Equal("Q5", A.Sql("SELECT group_concat(QName) FROM OUQR WHERE QCategory = @p0", cat3))
    End Sub

    <Fact>
    Public Sub FormattedSearchOnAnItemRunsItsQuery()
        Assert.True(F.createFormBusquedaFrmt("BQ1", "SELECT 1", "139", "4"))
        Dim indice As Integer = F.getIdBusquedaF("139", "4")
        Dim consulta As Integer = F.getIdQuery("BQ1", F.getIdQueryCat("Busquedas Formateadas"))
        Assert.Equal("SELECT 1", A.Sql("SELECT QString FROM OUQR WHERE IntrnalKey = @p0", consulta))
        Assert.Equal(consulta & "|0", A.Sql("SELECT QueryId || '|' || Refresh FROM CSHS WHERE IndexID = @p0", indice))
        Assert.Equal(-1, F.getIdBusquedaF("139", "5"))
    End Sub

    <Fact>
    Public Sub FormattedSearchReplacedOrKeptAutoRefreshByItemOrColumn()
        F.createFormBusquedaFrmt("BQ2", "SELECT 2", "140", "4")
        F.createFormBusquedaFrmt("BQ2", "SELECT 2", "140", "4", "-1", True, "5", False)
        Assert.Equal("0", A.Sql("SELECT group_concat(Refresh) FROM CSHS WHERE FormID = @p0", "140"))
        F.createFormBusquedaFrmt("BQ2", "SELECT 2", "140", "4", "-1", True, "5")
        Assert.Equal("1|1|5|1", A.Sql("SELECT group_concat(Refresh || '|' || ByField || '|' || FieldID || '|' || FrceRfrsh) FROM CSHS WHERE FormID = @p0", "140"))
        F.createFormBusquedaFrmt("BQ3", "SELECT 3", "140", "38", "1", True, "3")
        Assert.Equal("1|0|3", A.Sql("SELECT Refresh || '|' || ByField || '|' || FieldID FROM CSHS WHERE IndexID = @p0", F.getIdBusquedaF("140", "38", "1")))
    End Sub

    <Fact>
    Public Sub AlertEveryMinuteSentInternallyToTheUser()
        F.createAlertManagement_Documents("Alerta", 5, 3)
        Assert.Equal("Alerta|5|1|1|0", A.Sql("SELECT Name || '|' || QueryID || '|' || Active || '|' || FrequencyInterval || '|' || FrequencyType FROM Alerts"))
        Assert.Equal("3|1", A.Sql("SELECT UserCode || '|' || SendInternal FROM AlertRecipients"))
    End Sub

    <Fact>
    Public Sub LayoutExportedThenImportedOnlyWhenMissing()
        Dim carpeta As String = Path.Combine(AppContext.BaseDirectory, "Forms")
        A.Sql("INSERT INTO RDOC (DocCode, DocName, QString) VALUES (@p0, @p1, @p2), (@p3, @p4, @p2)", "LAY1", "Factura", "SELECT 1", "LAY2", "Recibo")
        F.ExportarLayout("LAY1")
        F.ExportarLayout("LAY2")
        File.Copy(Path.Combine(carpeta, "LAY1.xml"), Path.Combine(carpeta, "Factura.xml"), True)
        File.Copy(Path.Combine(carpeta, "LAY2.xml"), Path.Combine(carpeta, "Recibo.xml"), True)
        A.Sql("DELETE FROM RDOC WHERE DocCode = @p0", "LAY1")
        A.Sql("UPDATE RDOC SET DocCode = @p0 WHERE DocCode = @p1", "LAY9", "LAY2")
        F.ImportarLayout("Factura")
        F.ImportarLayout("Recibo")
        Assert.Equal("LAY1|Factura|SELECT 1,LAY9|Recibo|SELECT 1", A.Sql("SELECT group_concat(DocCode || '|' || DocName || '|' || QString) FROM (SELECT * FROM RDOC ORDER BY DocCode)"))
        F.ExportarLayout("NADA")
        F.ImportarLayout("NADA")
        Dim log As String = File.ReadAllText(Path.Combine("Logs", "FuncionesB1.txt"))
        Assert.Contains("ExportarLayout , Layout: NADA", log)
        Assert.Contains("ImportarLayout , Layout: NADA", log)
    End Sub

    <Fact>
    Public Sub ItemAndColumnTextsAddedThenUpdated()
        Assert.True(F.GuardarTextoItem("139", "4", "Texto", bNegrita:=True))
        Assert.True(F.GuardarTextoItem("139", "4", "Otro", bCursiva:=True))
        Assert.True(F.GuardarTextoItem("139", "38", "Columna", "1"))
        Assert.Equal("Columna|0|0,Otro|0|1", A.Sql("SELECT group_concat(ItemString || '|' || IsBold || '|' || IsItalics) FROM (SELECT * FROM DynamicStrings ORDER BY ItemID)"))
    End Sub
End Class

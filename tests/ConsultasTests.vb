' Queries, lookups, dates, another company, Excel workbooks and the log.
Public Class ConsultasTests
    Inherits ConArranque

    Public Sub New(ByVal arranque As Arranque)
        MyBase.New(arranque)
    End Sub

    <Fact>
    Public Sub RecordsetsAndValuesOnThisOrAnotherCompany()
        Assert.Equal(2, F.getRS("SELECT 1 UNION ALL SELECT 2").RecordCount)
        Assert.Equal(3, F.getRSCompany("SELECT 1 UNION ALL SELECT 2 UNION ALL SELECT 3", A.Compania).RecordCount)
        Assert.Equal("2", F.getRSvalueCompany("SELECT 2 AS M", "M", A.Compania))
        Assert.Equal("def", F.getRSvalueCompany("SELECT NULL AS M", "M", A.Compania, "def"))
        Assert.Equal("def", F.getRSvalueCompany("SELECT M FROM nada", "M", A.Compania, "def"))
    End Sub

    <Fact>
    Public Sub DocEntryForEachKindOfDocument()
        A.Sql("INSERT INTO OINV (DocEntry, DocNum, DocSubType, IsIns) VALUES (1, 100, @p0, @p1), (2, 100, @p0, @p2), (3, 100, @p3, @p1)", "--", "N", "Y", "DN")
        A.Sql("INSERT INTO OQUT (DocEntry, DocNum) VALUES (4, 100)")
        A.Sql("INSERT INTO ORIN (DocEntry, DocNum) VALUES (5, 100)")
        A.Sql("INSERT INTO ODRF (DocEntry, DocNum, ObjType) VALUES (6, 100, @p0), (7, 100, @p1)", "13", "17")
        Assert.Equal(1, F.getDocEntry("100", FuncionesB1.TipoDocumento.FacturaInmediata, Nothing))
        Assert.Equal(2, F.getDocEntry("100", FuncionesB1.TipoDocumento.FacturaReserva, Nothing))
        Assert.Equal(3, F.getDocEntry("100", FuncionesB1.TipoDocumento.NotaDebito, Nothing))
        Assert.Equal(4, F.getDocEntry("100", FuncionesB1.TipoDocumento.Cotizacion, Nothing))
        Assert.Equal(5, F.getDocEntry("100", FuncionesB1.TipoDocumento.NotaCredito, Nothing))
        Assert.Equal(7, F.getDocEntry("100", FuncionesB1.TipoDocumento.DocumentoPreliminar, 17))
        Assert.Equal(-1, F.getDocEntry("999", FuncionesB1.TipoDocumento.Cotizacion, Nothing))
    End Sub

    <Fact>
    Public Sub BankAbsEntryByCode()
        A.Sql("INSERT INTO ODSC (AbsEntry, BankCode) VALUES (7, @p0)", "BCO'7")
        Assert.Equal(7, F.getIdBanco("BCO'7"))
        Assert.Equal(-1, F.getIdBanco("NADA"))
    End Sub

    <Fact>
    Public Sub AccountBetweenCodeNameFormatAndSegmented()
        A.Sql("INSERT INTO OACT (AcctCode, AcctName, FormatCode, Segment_0, Segment_1, Segment_2) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", "_SYS01", "Caja", "110001", "1", "100", "01")
        Assert.Equal("Caja", F.ConvertirCuenta("_SYS01", FuncionesB1.CampoCuenta.AcctCode, FuncionesB1.CampoCuenta.AcctName))
        Assert.Equal("110001", F.ConvertirCuenta("Caja", FuncionesB1.CampoCuenta.AcctName, FuncionesB1.CampoCuenta.FormatCode))
        Assert.Equal("_SYS01", F.ConvertirCuenta("110001", FuncionesB1.CampoCuenta.FormatCode, FuncionesB1.CampoCuenta.AcctCode))
        Assert.Equal("_SYS01", F.ConvertirCuenta("1-100-01", FuncionesB1.CampoCuenta.SegmentedCode, FuncionesB1.CampoCuenta.AcctCode))
        Assert.Equal("", F.ConvertirCuenta("999", FuncionesB1.CampoCuenta.AcctCode, FuncionesB1.CampoCuenta.AcctName))
    End Sub

    <Fact>
    Public Sub DatesThroughTheCompanyAndOdbcLiteral()
        Dim fecha As Date, texto As String = Nothing
        F.StringToDate("20120101", fecha)
        Assert.Equal(New Date(2012, 1, 1), fecha)
        F.DateToString(New Date(2024, 3, 5), texto)
        Assert.Equal("20240305", texto)
        Assert.Equal("{d'2024-03-05'}", FuncionesB1.FechaODBC(New Date(2024, 3, 5)))
    End Sub

    <Fact>
    Public Sub AnotherCompanyConnectedQueriedAndDisconnected()
        Dim carpeta As String = Path.GetDirectoryName(A.Archivo)
        Dim otra As Object = F.ConnectCompany(carpeta, "otra", "manager", "clave", Nothing, "", "", 0, "")
        Assert.IsType(Of SAPbobsCOM.Company)(otra)
        Assert.True(File.Exists(Path.Combine(carpeta, "otra.db")))
        Assert.Equal("0", F.getRSvalueCompany("SELECT COUNT(*) AS N FROM OUTB", "N", otra))
        F.DisconnectCompany(otra)
        Assert.Equal("def", F.getRSvalueCompany("SELECT COUNT(*) AS N FROM OUTB", "N", otra, "def"))
        Assert.IsType(Of String)(F.ConnectCompany(carpeta, "", "manager", "clave", Nothing, "", "", 0, ""))
    End Sub

    <Fact>
    Public Sub WorkbookOpenedAndQueriedThroughAPreparedCommand()
        A.Compania.ExcelDocsPath = AppContext.BaseDirectory
        Dim filas As Object = F.PrepareExcelQuery("SELECT Codigo, Nombre FROM [Hoja1$] WHERE Cantidad + 0 = 10 ORDER BY Codigo", "libro.xlsx").Execute()
        Dim leidas As New List(Of String)
        Do Until filas.EOF
            leidas.Add(filas.Fields.Item("Codigo").Value & "|" & filas.Fields.Item(1).Value)
            filas.MoveNext()
        Loop
        Assert.Equal({"A1|Tornillo", "A3|Arandela"}, leidas)
        Assert.Null(F.OpenExcel("nada.xlsx", AppContext.BaseDirectory))
    End Sub

    <Fact>
    Public Sub LinesAppendedToLogFiles()
        Dim carpeta As String = Path.GetDirectoryName(A.Archivo)
        Assert.True(F.WriteLog("uno" & vbLf, "prueba", carpeta))
        Assert.True(F.WriteLog("dos" & vbLf, "prueba", carpeta))
        Assert.Matches("^.+, uno\n.+, dos\n$", File.ReadAllText(Path.Combine(carpeta, "prueba.txt")))
        F.WriteLog("tres", "prueba")
        Utilitario.Util_Log.Escribir_Log("cuatro", "prueba")
        Assert.Matches(", tres[^\n]+, cuatro\n$", File.ReadAllText(Path.Combine("Logs", "prueba.txt")))
    End Sub
End Class

' The company's structure.
Public Class EstructuraTests
    Inherits ConArranque

    Public Sub New(ByVal arranque As Arranque)
        MyBase.New(arranque)
    End Sub

    Private Sub Campos(ByVal tabla As String, ByVal ParamArray nombres() As String)
        For Each nombre As String In nombres
            F.CreaCampoUsuario(tabla, nombre, nombre, BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tNO)
        Next
    End Sub

    <Fact>
    Public Sub SetupTableThenVersionRows()
        F.CreaTablaSetup()
        Assert.Equal(1L, A.Sql("SELECT COUNT(*) FROM OUTB WHERE TableName = @p0", "SS_SETUP"))
        Assert.False(F.ValidarVersion("ADDON", "20240101"))
        Campos("@SS_SETUP", "SS_ADDN", "SS_VERS", "SS_LICEN")
        Assert.False(F.ValidarVersion("ADDON", "20240101"))
        Assert.StartsWith("Se creará la estructura", A.Aplicacion.LastMessage)
        F.RegistrarVersion("ADDON", "20240101")
        Assert.Equal("ADDON  Configuracion previa Ingresada", A.Aplicacion.StatusBar.Text)
        Assert.True(F.ValidarVersion("ADDON", "20240101"))
    End Sub

    <Fact>
    Public Sub OlderNewerVersionsAndTheLicenceCarriedForward()
        F.CreaTablaUsuario("SS_SETUP", "Setup", BoUTBTableType.bott_NoObject)
        Campos("@SS_SETUP", "SS_ADDN", "SS_VERS", "SS_LICEN")
        F.RegistrarVersion("OTRO", "20240101")
        A.Sql("UPDATE ""@SS_SETUP"" SET U_SS_LICEN = @p0 WHERE U_SS_ADDN = @p1", "LIC-9", "OTRO")
        F.RegistrarVersion("OTRO", "20240301")
        Assert.Equal("LIC-9", A.Sql("SELECT U_SS_LICEN FROM ""@SS_SETUP"" WHERE U_SS_ADDN = @p0 AND U_SS_VERS = @p1", "OTRO", "20240301"))
        Assert.False(F.ValidarVersion("OTRO", "20250101"))
        Assert.StartsWith("Se actualizará la estructura de datos para el Add-On OTRO de versión 20240301 a 20250101", A.Aplicacion.LastMessage)
        Assert.True(F.ValidarVersion("OTRO", "20230101"))
        Assert.StartsWith("Se detectó una versión del Add-On OTRO más avanzada (20240301)", A.Aplicacion.LastMessage)
    End Sub

    <Fact>
    Public Sub UserTableCreatedOnce()
        F.CreaTablaUsuario("TBL3", "Tabla tres", BoUTBTableType.bott_NoObject)
        F.CreaTablaUsuario("TBL3", "Tabla tres", BoUTBTableType.bott_NoObject)
        Assert.Equal(1L, A.Sql("SELECT COUNT(*) FROM OUTB WHERE TableName = @p0 AND Descr = @p1", "TBL3", "Tabla tres"))
        Assert.Equal(0L, A.Sql("SELECT COUNT(*) FROM ""@TBL3"""))
    End Sub

    <Fact>
    Public Sub UserFieldWithValidValuesDefaultAndMandatory()
        F.CreaTablaUsuario("TBL4", "Tabla", BoUTBTableType.bott_NoObject)
        F.CreaCampoUsuario("@TBL4", "COLOR", "Color", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tYES, {"R", "G"}, {"Rojo", "Verde"}, "G")
        Assert.Equal("Color|G|1", A.Sql("SELECT Descr || '|' || Dflt || '|' || Mandatory FROM CUFD WHERE TableID = @p0 AND AliasID = @p1", "@TBL4", "COLOR"))
        Assert.Equal("R=Rojo,G=Verde", A.Sql("SELECT group_concat(FldValue || '=' || Descr) FROM (SELECT * FROM UFD1 WHERE TableID = @p0 ORDER BY IndexID)", "@TBL4"))
        Assert.Null(A.Sql("INSERT INTO ""@TBL4"" (Code, U_COLOR) VALUES (@p0, @p1)", "1", "R"))
    End Sub

    <Fact>
    Public Sub ValuesWithoutDescriptionsLinkedTableSubtypesExistingAndMissingTable()
        F.CreaTablaUsuario("TBL5", "Tabla", BoUTBTableType.bott_NoObject)
        F.CreaCampoUsuario("@TBL5", "TALLA", "Talla", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tNO, {"S", "M"})
        Assert.Equal("S=S,M=M", A.Sql("SELECT group_concat(FldValue || '=' || Descr) FROM UFD1 WHERE TableID = @p0", "@TBL5"))
        F.CreaCampoUsuario("@TBL5", "REF", "Ref", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tYES, {"X"}, Nothing, "X", "TBL3")
        Assert.Equal("TBL3||0", A.Sql("SELECT RTable || '|' || Dflt || '|' || Mandatory FROM CUFD WHERE AliasID = @p0", "REF"))
        Assert.Equal(2L, A.Sql("SELECT COUNT(*) FROM UFD1 WHERE TableID = @p0", "@TBL5"))
        F.CreaCampoUsuario("@TBL5", "PRECIO", "Precio", BoFieldTypes.db_Float, BoFldSubTypes.st_Price, BoYesNoEnum.tNO)
        F.CreaCampoUsuario("@TBL5", "NOTA", "Nota", BoFieldTypes.db_Memo, BoFldSubTypes.st_Price, BoYesNoEnum.tNO)
        Assert.Equal("1,0", A.Sql("SELECT group_concat(EditType) FROM CUFD WHERE AliasID IN (@p0, @p1)", "PRECIO", "NOTA"))
        F.CreaCampoUsuario("@TBL5", "TALLA", "Otra", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tNO)
        Assert.Equal("Talla", A.Sql("SELECT Descr FROM CUFD WHERE AliasID = @p0", "TALLA"))
        F.CreaCampoUsuario("@NOEXISTE", "X", "X", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tNO)
        Assert.Equal(0L, A.Sql("SELECT COUNT(*) FROM CUFD WHERE TableID = @p0", "@NOEXISTE"))
        Assert.Contains("FUN_CreaCampos, Nombre Tabla: @NOEXISTE", File.ReadAllText(Path.Combine("Logs", "FuncionesB1.txt")))
    End Sub

    <Fact>
    Public Sub ExistingFieldRewrittenMissingFieldNotMade()
        F.CreaTablaUsuario("TBL6", "Tabla", BoUTBTableType.bott_NoObject)
        F.CreaCampoUsuario("@TBL6", "ESTADO", "Estado", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tNO, {"A"})
        F.CreaCampos("@TBL6", "ESTADO", "Estado nuevo", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tYES, {"B", "C"}, {"Bajo", "Cerrado"}, "C")
        Assert.Equal("Estado nuevo|C|1", A.Sql("SELECT Descr || '|' || Dflt || '|' || Mandatory FROM CUFD WHERE AliasID = @p0", "ESTADO"))
        Assert.Equal("B=Bajo,C=Cerrado", A.Sql("SELECT group_concat(FldValue || '=' || Descr) FROM UFD1 WHERE TableID = @p0", "@TBL6"))
        F.CreaCampos("@TBL6", "NUEVO", "Nuevo", BoFieldTypes.db_Alpha, BoFldSubTypes.st_None, BoYesNoEnum.tNO)
        Assert.Equal(0L, A.Sql("SELECT COUNT(*) FROM CUFD WHERE AliasID = @p0", "NUEVO"))
    End Sub

    <Fact>
    Public Sub FieldLookupsFoundAndNotFoundAndSchemaQualified()
        F.CreaTablaUsuario("TBL7", "Tabla", BoUTBTableType.bott_NoObject)
        Campos("@TBL7", "UNO", "DOS")
        Assert.True(F.checkCampoBD("@TBL7", "DOS"))
        Assert.Equal("1", F.getCampoID("@TBL7", "DOS"))
        Assert.Equal(1, F.getIdUserField("@TBL7", "DOS"))
        Assert.Equal("DOS", F.getCampo("@TBL7", "DOS").Name)
        Assert.False(F.checkCampoBD("@TBL7", "TRES"))
        Assert.Equal("", F.getCampoID("@TBL7", "TRES"))
        Assert.Equal(-1, F.getIdUserField("@TBL7", "TRES"))
        Assert.Null(F.getCampo("@TBL7", "TRES"))
        A.Compania.DbServerType = BoDataServerTypes.dst_HANADB
        Try
            Assert.True(F.checkCampoBD("@TBL7", "UNO"))
            Assert.Equal("0", F.getCampoID("@TBL7", "UNO"))
            Assert.Equal(0, F.getIdUserField("@TBL7", "UNO"))
            Assert.Equal("UNO", F.getCampo("@TBL7", "UNO").Name)
        Finally
            A.Compania.DbServerType = 0
        End Try
    End Sub

    <Fact>
    Public Sub FieldLinkedToTableAndToUdo()
        F.CreaTablaUsuario("TBL8", "Tabla", BoUTBTableType.bott_NoObject)
        Campos("@TBL8", "CLI", "DOC")
        F.VincularCampo("@TBL8", "CLI", "TBL3", FuncionesB1.TipoVinculo.TipoTabla)
        F.VincularCampo("@TBL8", "DOC", "MIUDO", FuncionesB1.TipoVinculo.TipoUdo)
        Assert.Equal("TBL3|,|MIUDO", A.Sql("SELECT group_concat(RTable || '|' || RelUDO) FROM CUFD WHERE TableID = @p0", "@TBL8"))
        A.Sql("CREATE TRIGGER Falla BEFORE UPDATE ON CUFD WHEN NEW.RelUDO = 'FALLA' BEGIN SELECT RAISE(ABORT, 'sin enlace'); END")
        F.mostrarMensajesError = True
        F.VincularCampo("@TBL8", "CLI", "FALLA", FuncionesB1.TipoVinculo.TipoUdo)
        F.mostrarMensajesError = False
        Assert.Matches("(?s)^Campo CLI: .*sin enlace", A.Aplicacion.StatusBar.Text)
    End Sub

    <Fact>
    Public Sub KeysOfOneAndSeveralColumnsUniqueRefusesDuplicates()
        F.CreaTablaUsuario("TBL9", "Tabla", BoUTBTableType.bott_NoObject)
        Campos("@TBL9", "A", "B")
        F.CreaClave("K1", "@TBL9", {"A"}, BoYesNoEnum.tNO)
        F.CreaClave("K2", "@TBL9", {"A", "B"}, BoYesNoEnum.tYES)
        Assert.Equal(2L, A.Sql("SELECT COUNT(*) FROM sqlite_master WHERE type = 'index' AND sql IS NOT NULL AND tbl_name = @p0", "@TBL9"))
        A.Sql("INSERT INTO ""@TBL9"" (Code, U_A, U_B) VALUES (@p0, @p1, @p2)", "1", "x", "y")
        A.Sql("INSERT INTO ""@TBL9"" (Code, U_A, U_B) VALUES (@p0, @p1, @p2)", "2", "x", "z")
        Assert.ThrowsAny(Of Exception)(Function() A.Sql("INSERT INTO ""@TBL9"" (Code, U_A, U_B) VALUES (@p0, @p1, @p2)", "3", "x", "y"))
    End Sub

    <Fact>
    Public Sub SettingsRowStoredOnce()
        F.CreaTablaUsuario("GS_Configuracion", "Configuracion", BoUTBTableType.bott_NoObject)
        Campos("@GS_Configuracion", "ws_FC", "ws_ND", "ws_NC", "ws_CE", "ws_RM", "ws_CL")
        F.GuardarConfiguracionServicios()
        Assert.Equal("YOUR_SERVICE_KEY", A.Sql("SELECT U_ws_CL FROM ""@GS_Configuracion"" WHERE Code = @p0", "99"))
        A.Sql("UPDATE ""@GS_Configuracion"" SET U_ws_CL = @p0", "editado")
        F.GuardarConfiguracionServicios()
        Assert.Equal("editado", A.Sql("SELECT group_concat(U_ws_CL) FROM ""@GS_Configuracion"""))
    End Sub
End Class

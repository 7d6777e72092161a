' The client's forms, items, grids, combos, menus and messages.
Public Class ClienteTests
    Inherits ConArranque

    Public Sub New(ByVal arranque As Arranque)
        MyBase.New(arranque)
    End Sub

    ' Loads the tests' form into the client under another id and type, as the client would.
    Private Function Cargar(ByVal uid As String, ByVal tipo As String) As SAPbouiCOM.Form
        A.Aplicacion.LoadBatchActions(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "Forms", "PRUEBA.srf")).Replace("uid=""PRUEBA""", "uid=""" & uid & """").Replace("FormType=""PRUEBA""", "FormType=""" & tipo & """"))
        Return A.Aplicacion.Forms.Item(uid)
    End Function

    <Fact>
    Public Sub FormsLoadedFoundCountedAndClosed()
        F.CargarFormulario("PRUEBA")
        Dim formulario As SAPbouiCOM.Form = A.Aplicacion.Forms.Item("PRUEBA")
        Cargar("PRUEBA2", "PRUEBA")
        Assert.Equal(2, F.CuantosHayAbiertos("PRUEBA"))
        Assert.True(F.EstaAbierto("PRUEBA", FuncionesB1.TipoObjeto.Standard, 2))
        Assert.False(F.EstaAbierto("PRUEBA", FuncionesB1.TipoObjeto.Standard, 3))
        Assert.True(F.EstaAbierto("PRUEBA2", FuncionesB1.TipoObjeto.Usuario))
        Dim evento As New ItemEvent With {.FormUID = "PRUEBA", .ItemUID = "txtCod"}
        Assert.Same(formulario, F.GetEventForm(evento))
        Assert.Same(formulario.Items.Item("txtCod"), F.GetEventItem(evento))
        Assert.Equal("PRUEBA2", F.GetActiveForm().UniqueID)
        Dim uid As String = Nothing, cuenta As Integer
        Assert.Equal("PRUEBA", F.GetSelectedFormType(uid, cuenta))
        Assert.Equal("PRUEBA2|2", uid & "|" & cuenta)
        F.CargarFormulario("PRUEBA2", True)
        F.CargarFormulario("PRUEBA2", True)
        F.CargarFormulario("NOHAY")
        Assert.Equal(1, F.CuantosHayAbiertos("PRUEBA"))
    End Sub

    <Fact>
    Public Sub FormsClosedAllOfATypeOrOneById()
        Cargar("C1", "CIERRE").Mode = BoFormMode.fm_UPDATE_MODE
        Cargar("C2", "CIERRE")
        Cargar("C3", "OTRO")
        F.CerrarFormularios("CIERRE", FuncionesB1.TipoObjeto.Standard)
        Assert.Equal(0, F.CuantosHayAbiertos("CIERRE"))
        Assert.True(F.EstaAbierto("C3", FuncionesB1.TipoObjeto.Usuario))
        F.CerrarFormularios("C3", FuncionesB1.TipoObjeto.Usuario)
        Assert.False(F.EstaAbierto("C3", FuncionesB1.TipoObjeto.Usuario))
    End Sub

    <Fact>
    Public Sub ItemsAddedPlainlyWithCaptionsAndPanes()
        Dim formulario As SAPbouiCOM.Form = Cargar("ITEMS", "ITEMS")
        Assert.True(F.AddFormItem(formulario, BoFormItemTypes.it_STATIC, "lbl", "Etiqueta", 10, 20, 80, 14))
        Dim etiqueta As SAPbouiCOM.Item = formulario.Items.Item("lbl")
        Assert.Equal("Etiqueta|10|20|80|14", etiqueta.Specific.Caption & "|" & etiqueta.Left & "|" & etiqueta.Top & "|" & etiqueta.Width & "|" & etiqueta.Height)
        Assert.True(F.AddFormItem(formulario, BoFormItemTypes.it_COMBO_BOX, "cmb", Nothing, 10, 40, 80, 14, 0, True))
        Assert.True(formulario.Items.Item("cmb").DisplayDesc)
        Assert.True(F.AddFormItem(formulario, BoFormItemTypes.it_FOLDER, "fld", "Pestaña", 0, 0, 0, 0, 2))
        Assert.Equal("Pestaña|2|2", formulario.Items.Item("fld").Specific.Caption & "|" & formulario.Items.Item("fld").FromPane & "|" & formulario.Items.Item("fld").ToPane)
        Assert.False(F.AddFormItem(formulario, BoFormItemTypes.it_COMBO_BOX, "cmb2", "Texto", 10, 60, 80, 14))
        Assert.False(F.AddFormItem(formulario, BoFormItemTypes.it_STATIC, "lbl", "Otra", 10, 20, 80, 14))
    End Sub

    <Fact>
    Public Sub ItemsPlacedAbsoluteOrAgainstAReference()
        Dim formulario As SAPbouiCOM.Form = Cargar("LUGAR", "LUGAR")
        F.AddFormItem(formulario, BoFormItemTypes.it_STATIC, "ref", "Ref", 10, 20, 80, 14)
        Dim posicion = Function(item As SAPbouiCOM.Item) item.Left & "," & item.Top & "," & item.Width & "," & item.Height & "," & item.LinkTo
        Assert.Equal("100,200,0,0,", posicion(F.AddPlacedItem(formulario, BoFormItemTypes.it_EDIT, "a1", 100, 200)))
        Assert.Equal("95,44,50,12,ref", posicion(F.AddPlacedItem(formulario, BoFormItemTypes.it_EDIT, "a2", 5, 10, "ref", 50, 12)))
        Assert.Equal("10,20,80,14,ref", posicion(F.AddPlacedItem(formulario, BoFormItemTypes.it_EDIT, "a3", 0, 0, "ref", sameSizeAsReference:=True)))
        Assert.Equal("-25,5,30,10,ref", posicion(F.AddPlacedItem(formulario, BoFormItemTypes.it_EDIT, "a4", -5, -5, "ref", 30, 10)))
        Assert.False(F.AddPlacedItem(formulario, BoFormItemTypes.it_EDIT, "a5", 0, 0, isVisible:=False).Visible)
    End Sub

    <Fact>
    Public Sub GridRowsHoldingTheValueRemoved()
        Dim tabla As SAPbouiCOM.DataTable = Cargar("GRID", "GRID").Items.Item("grdLin").Specific.DataTable
        tabla.Columns.AddRange({"Cod", "Est"})
        tabla.Rows.Add("1", "A")
        tabla.Rows.Add("2", "B")
        tabla.Rows.Add("3", "A ")
        F.EliminarLineasMatriz("grdLin", 1, "A", "GRID")
        Assert.Equal(1, tabla.Rows.Count)
        Assert.Equal("2", tabla.GetValue("Cod", 0))
    End Sub

    <Fact>
    Public Sub CombosFilledFromQueriesAndTheirSelection()
        A.Sql("INSERT INTO ODSC (AbsEntry, BankCode) VALUES (1, @p0), (2, @p1)", "B1", "B2")
        Dim formulario As SAPbouiCOM.Form = Cargar("COMBO", "COMBO")
        Dim combo As SAPbouiCOM.Specific = formulario.Items.Item("cmbTipo").Specific
        Dim valores = Function(c As SAPbouiCOM.Specific) String.Join(",", Enumerable.Range(0, c.ValidValues.Count).Select(Function(i) c.ValidValues.Item(i).Value & "=" & c.ValidValues.Item(i).Description))
        F.FillFormCombo("COMBO", "cmbTipo", "SELECT AbsEntry, BankCode FROM ODSC ORDER BY AbsEntry", True)
        Assert.Equal("=,1=B1,2=B2", valores(combo))
        Assert.Equal("ninguno", F.GetComboValue(combo, True, "ninguno"))
        combo.Select("2")
        Assert.Equal("2|B2", F.GetComboValue(combo) & "|" & F.GetComboValue(combo, False))
        F.FillCombo(combo, "SELECT BankCode FROM ODSC ORDER BY AbsEntry")
        Assert.Equal("B1=B1,B2=B2", valores(combo))
        F.FillGridCombo("COMBO", "grdLin", "Col", 3, "SELECT AbsEntry FROM ODSC ORDER BY AbsEntry")
        Assert.Equal("1=1,2=2", valores(formulario.Items.Item("grdLin").Specific.Columns.Item("Col").Cells.Item(3).Specific))
    End Sub

    <Fact>
    Public Sub ChooseFromListSelectionCopiedIntoTheItem()
        Dim formulario As SAPbouiCOM.Form = Cargar("CFL", "CFL")
        Dim seleccion As New SAPbouiCOM.DataTable()
        seleccion.Columns.AddRange({"CardCode", "CardName"})
        seleccion.Rows.Add("C001", "Cliente")
        Dim evento As New ChooseFromListEvent With {.FormUID = "CFL", .ItemUID = "txtCod", .ChooseFromListUID = "CFL1", .SelectedObjects = seleccion}
        Assert.Same(seleccion, F.ObtenerSeleccionCFL(evento, formulario))
        F.AsignarSeleccionCFL(evento)
        Assert.Equal("C001", formulario.Items.Item("txtCod").Specific.String)
        F.AsignarSeleccionCFL(evento, "CardName")
        Assert.Equal("Cliente", formulario.Items.Item("txtCod").Specific.String)
    End Sub

    <Fact>
    Public Sub MenusAddedReplacedRemovedAndOpened()
        Dim menus As SAPbouiCOM.Menus = A.Aplicacion.Menus
        F.AddMenuPopup("Mi Add-On", "MIADDON", imageFile:="logo.png")
        F.AddMenuPopup("Mi Add-On 2", "MIADDON", imageFile:="logo.png")
        Assert.Equal("Mi Add-On 2|1", menus.Item("MIADDON").String & "|" & menus.Item("43520").SubMenus.Count)
        Assert.EndsWith("\Forms\logo.png", menus.Item("MIADDON").Image)
        F.AddMenuPopup("Sub", "MISUB", "MIADDON")
        F.AddMenuPopup("SubSub", "MISUBSUB", "43520", "MIADDON", "MISUB")
        F.AddMenuEntry("MIOPC1", "Opción 1", "43520", "MIADDON", "MISUB", "MISUBSUB")
        F.AddMenuEntry("MIOPC2", "Opción 2", "MIADDON")
        F.AddMenuEntry("MIOPC0", "Opción 0", "MIADDON", position:=0)
        Assert.Equal("MIOPC0,MISUB,MIOPC2", String.Join(",", Enumerable.Range(0, 3).Select(Function(i) menus.Item("MIADDON").SubMenus.Item(i).UID)))
        Assert.True(menus.Item("MISUBSUB").SubMenus.Exists("MIOPC1"))
        F.RemoveMenu("MIOPC1")
        Assert.False(menus.Exists("MIOPC1"))
        F.CreaTablaUsuario("BAR_RUTAS", "Rutas de reparto", SAPbobsCOM.BoUTBTableType.bott_NoObject)
        F.CreaTablaUsuario("BAR_ZONAS", "Zonas de reparto", SAPbobsCOM.BoUTBTableType.bott_NoObject)
        F.OpenUserTable("BAR_ZONAS")
        Assert.Equal("51202|BAR_ZONAS - Zonas de reparto", A.Aplicacion.ActivatedMenu & "|" & menus.Item("51202").String)
        A.Aplicacion.ActivatedMenu = Nothing
        F.OpenUserTable("BAR_NADA")
        Assert.Null(A.Aplicacion.ActivatedMenu)
    End Sub

    <Fact>
    Public Sub StatusBarClearedLanguageAndYesNoQuestion()
        A.Aplicacion.StatusBar.SetText("algo")
        F.LimpiarBarraEstado()
        Assert.Equal("", A.Aplicacion.StatusBar.Text)
        Assert.False(F.IsSpanish())
        Assert.Equal(2, F.AskYesNo("¿Seguro?", 2))
        Assert.Equal("¿Seguro?", A.Aplicacion.LastMessage)
        A.Aplicacion.Language = BoLanguages.ln_Spanish_La
        Assert.True(F.IsSpanish())
        A.Aplicacion.Language = BoLanguages.ln_English
    End Sub
End Class

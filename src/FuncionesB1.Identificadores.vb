' Looks up integer identifiers in SAP Business One tables through DI API recordsets: saved-query
' keys in OUQR, query-category ids in OQCN, search index ids in CSHS, and document entries by
' document number. Each method builds a SQL string with single quotes in the text arguments
' doubled, runs it on a recordset created from the class's fCompany connection (pCompany in
' getIdQueryCat2), and reads only the first row. Every method returns -1 when no row matches or an
' exception is caught, so callers test for -1 rather than catching errors.
Partial Public Class FuncionesB1

    ''' <summary>
    ''' Returns the IntrnalKey of the saved query whose name and category both match exactly. Quotes
    ''' are doubled so a name such as O'Brien is sent as 'O''Brien' and stays one string literal.
    ''' </summary>
    Function getIdQuery(pQueryName As String, pCategoria As Integer) As Integer
        Try
            Dim fBuscar As Object
            ' Stays -1 when the recordset comes back empty, which is what callers see for "not
            ' found".
            Dim nValor As Integer = -1

            fBuscar = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            ' Server type dst_HANADB needs the company schema named before the table; the other
            ' server resolves OUQR in the connected database.
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                fBuscar.DoQuery("SELECT ""IntrnalKey"" as Id FROM """ & fCompany.CompanyDB & """.""OUQR"" WHERE ""QName"" = '" & Replace(pQueryName, "'", "''") & "'  AND ""QCategory"" = " & pCategoria)
            Else
                ' SQL Server accepts the single-quoted 'Id' as a column alias, so
                ' Fields.Item("Id") below finds the column on this branch.
                fBuscar.DoQuery("SELECT ""IntrnalKey"" as 'Id' FROM OUQR WHERE ""QName"" = '" & Replace(pQueryName, "'", "''") & "'  AND ""QCategory"" = " & pCategoria)
            End If

            ' Only the first row is read; if several saved queries share the same name and
            ' category, the server's first row decides the result.
            If fBuscar.EoF = False Then
                nValor = fBuscar.Fields.Item("Id").Value
            End If
            ' The key has already been copied into the Integer nValor, so the recordset can be
            ' passed to liberarObjeto before returning.
            liberarObjeto(fBuscar)

            Return nValor

        Catch ex As Exception
            ' The error is logged under the method name and swallowed, so a failed query looks the
            ' same to the caller as a missing one.
            Utilitario.Util_Log.Escribir_Log("getIdQuery , Error: " & ex.Message, "FuncionesB1")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Builds and runs the same lookup as getIdQuery, through fCompany for both the recordset and
    ''' the server type check.
    ''' </summary>
    Public Function getIdQuery2(ByVal pQueryName As String, ByVal pCategoria As Integer, ByVal pCompany As Object) As Integer
        Try
            Dim fBuscar As Object
            Dim nValor As Integer = -1

            fBuscar = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                fBuscar.DoQuery("SELECT ""IntrnalKey"" as Id FROM """ & fCompany.CompanyDB & """.""OUQR"" WHERE ""QName"" = '" & Replace(pQueryName, "'", "''") & "'  AND ""QCategory"" = " & pCategoria)
            Else
                fBuscar.DoQuery("SELECT ""IntrnalKey"" as 'Id' FROM OUQR WHERE ""QName"" = '" & Replace(pQueryName, "'", "''") & "'  AND ""QCategory"" = " & pCategoria)
            End If
            If fBuscar.EoF = False Then
                nValor = fBuscar.Fields.Item("Id").Value
            End If
            liberarObjeto(fBuscar)

            Return nValor

        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("getIdQuery2 , Error: " & ex.Message, "FuncionesB1")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the CategoryId of the query category whose CatName matches exactly. That id is the
    ''' kind of value getIdQuery compares with QCategory through pCategoria.
    ''' </summary>
    Public Function getIdQueryCat(ByVal pCategoryName As String) As Integer
        Try
            Dim fBuscar As Object
            Dim nValor As Integer = -1

            fBuscar = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                fBuscar.DoQuery("SELECT ""CategoryId"" as Id FROM """ & fCompany.CompanyDB & """.""OQCN"" WHERE ""CatName"" = '" & Replace(pCategoryName, "'", "''") & "'")
            Else
                fBuscar.DoQuery("SELECT ""CategoryId"" as 'Id' FROM ""OQCN"" WHERE ""CatName"" = '" & Replace(pCategoryName, "'", "''") & "'")
            End If
            If fBuscar.EoF = False Then
                nValor = fBuscar.Fields.Item("Id").Value
            End If
            liberarObjeto(fBuscar)

            Return nValor
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("getIdQueryCat , Error: " & ex.Message, "FuncionesB1")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as getIdQueryCat, except that the recordset is created from the passed pCompany
    ''' object.
    ''' </summary>
    Public Function getIdQueryCat2(ByVal pCategoryName As String, ByVal pCompany As Object) As Integer
        Try
            Dim fBuscar As Object
            Dim nValor As Integer = -1

            fBuscar = pCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                fBuscar.DoQuery("SELECT ""CategoryId"" as Id FROM """ & fCompany.CompanyDB & """.""OQCN"" WHERE ""CatName"" = '" & Replace(pCategoryName, "'", "''") & "'")
            Else
                fBuscar.DoQuery("SELECT ""CategoryId"" as 'Id' FROM ""OQCN"" WHERE ""CatName"" = '" & Replace(pCategoryName, "'", "''") & "'")
            End If
            If fBuscar.EoF = False Then
                nValor = fBuscar.Fields.Item("Id").Value
            End If
            liberarObjeto(fBuscar)

            Return nValor
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("getIdQueryCat2 , Error: " & ex.Message, "FuncionesB1")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the IndexID stored in CSHS for a form, item and column. When pColID is omitted, the
    ''' literal "-1" is compared with ColID, so only rows stored with that column value match.
    ''' </summary>
    Public Function getIdBusquedaF(ByVal pFormID As String, ByVal pItemID As String, Optional ByVal pColID As String = "-1") As Integer
        Try
            Dim fBuscar As Object, query As String

            fBuscar = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                query = "SELECT ""IndexID"" FROM """ & fCompany.CompanyDB & """.""CSHS"" WHERE ""FormID""='" & Replace(pFormID, "'", "''") & "' and ""ItemID""='" & Replace(pItemID, "'", "''") & "' and ""ColID""='" & Replace(pColID, "'", "''") & "'"
            Else
                query = "SELECT ""IndexID"" FROM ""CSHS"" WHERE ""FormID""='" & Replace(pFormID, "'", "''") & "' and ""ItemID""='" & Replace(pItemID, "'", "''") & "' and ""ColID""='" & Replace(pColID, "'", "''") & "'"
            End If

            fBuscar.DoQuery(query)

            If fBuscar.EoF = False Then
                ' Reads the first column by position (IndexID) and returns it as the Integer
                ' result.
                Return fBuscar.Fields.Item(0).Value
            Else
                Return -1
            End If
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("getIdBusquedaF , Error: " & ex.Message, "FuncionesB1")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Maps a visible document number plus document kind to its internal DocEntry. Immediate and
    ''' reserve invoices both live in OINV with subtype '--' and differ only in IsIns ('N' vs 'Y');
    ''' debit notes are OINV rows with subtype 'DN'. For example, FacturaReserva with pDocNum "105"
    ''' runs select DocEntry from OINV where DocSubType='--' and DocNum='105' and IsIns='Y'.
    ''' </summary>
    Public Function getDocEntry(ByVal pDocNum As String, ByVal pTipo As tipoDocumento, ByVal pObjType As Object) As Integer
        Dim valor As Integer = -1

        Try
            Dim oRec As Object
            Dim query As String = ""

            oRec = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            Select Case pTipo

                Case tipoDocumento.FacturaInmediata
                    query = "select ""DocEntry"" from ""OINV"" where ""DocSubType""='--' and ""DocNum""='" & Replace(pDocNum, "'", "''") & "' and ""IsIns""='N'"
                Case tipoDocumento.FacturaReserva
                    query = "select ""DocEntry"" from ""OINV"" where ""DocSubType""='--' and ""DocNum""='" & Replace(pDocNum, "'", "''") & "' and ""IsIns""='Y'"
                Case tipoDocumento.NotaDebito
                    query = "select ""DocEntry"" from ""OINV"" where ""DocSubType""='DN' and ""DocNum""='" & Replace(pDocNum, "'", "''") & "'"
                Case tipoDocumento.Cotizacion
                    query = "select ""DocEntry"" from ""OQUT"" where ""DocNum""='" & Replace(pDocNum, "'", "''") & "'"
                Case tipoDocumento.NotaCredito
                    query = "select ""DocEntry"" from ""ORIN"" where ""DocNum""='" & Replace(pDocNum, "'", "''") & "'"
                Case tipoDocumento.DocumentoPreliminar
                    ' Drafts of different object types share ODRF, so ObjType narrows the match;
                    ' pObjType is turned into text, e.g. 13 becomes '13'.
                    query = "select ""DocEntry"" from ""ODRF"" where ""DocNum""='" & Replace(pDocNum, "'", "''") & "' and ""ObjType""='" & Replace(Convert.ToString(pObjType), "'", "''") & "'"
            End Select

            oRec.DoQuery(query)

            If oRec.EoF = False Then
                valor = oRec.Fields.Item("DocEntry").Value
            End If
            liberarObjeto(oRec)
        Catch e As Exception
            ' Unlike the other lookups, the exception is not logged here; the caller only receives
            ' -1.
            valor = -1
        End Try

        Return valor

    End Function

End Class

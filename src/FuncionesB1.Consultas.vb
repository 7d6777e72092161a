' Runs lookups against the company database through fCompany's record sets and reads forms, items
' and combo selections through fPappl. Every SQL string is assembled by concatenation, with single
' quotes in values doubled so they stay inside the literal. getRS creates and runs a record set,
' getRSvalue and getRSvalueByIndex read one field of its current row through ValorComoTexto and
' then free it with liberarObjeto, and ConvertirCuenta builds on getRSvalue. Errors are swallowed
' and turned into -1, Nothing or a caller-chosen default instead of being rethrown.
Imports System.Data.SqlClient
Imports System.Data
Imports System.Text.ASCIIEncoding
Partial Public Class FuncionesB1

    'regresa un Entero
    Public Function getIdBanco(bankCode As String) As Integer
        Dim absEntry As Integer
        Try
            Dim lsqlstr As String

            ' When DbServerType is dst_HANADB the table is qualified with the company database name
            ' and every identifier is quoted; otherwise ODSC is read unqualified from the current
            ' database.
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                lsqlstr = "SELECT ""AbsEntry"" FROM """ & fCompany.CompanyDB & """.""ODSC"" WHERE ""BankCode""='" & Replace(bankCode, "'", "''") & "'"
            Else
                lsqlstr = "SELECT ""AbsEntry"" FROM ODSC WHERE ""BankCode""='" & Replace(bankCode, "'", "''") & "'"
            End If
            Dim oRecordSet = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRecordSet.DoQuery(lsqlstr)


            ' EoF being False means at least one row came back; only the first row's AbsEntry is
            ' read, so a bank code that matches several rows yields the first one.
            If oRecordSet.EoF = False Then
                absEntry = oRecordSet.Fields.Item(0).Value
            Else
                absEntry = -1
            End If
            liberarObjeto(oRecordSet)

        Catch ex As Exception
            ' Both "not found" and any error return -1, so a caller cannot tell the two apart from
            ' the result.
            absEntry = -1
        End Try

        Return absEntry
    End Function


    'regresa un Entero
    Public Function getIdUserField(tableId As String, aliasId As String) As Integer
        Dim fieldId As Integer
        Dim oRecordSet
        Dim lsqlstr As String = ""
        Try


            ' The HANA branch qualifies CUFD with CompanyDB and quotes FieldID, TableID and
            ' AliasID with uppercase ID; the other branch uses FieldId, TableId and AliasId
            ' unqualified.
            If fCompany.DbServerType = BoDataServerTypes.dst_HANADB Then
                lsqlstr = "SELECT ""FieldID"" FROM """ & fCompany.CompanyDB & """.""CUFD"" WHERE ""TableID"" ='" & Replace(tableId, "'", "''") & "' AND ""AliasID"" = '" & Replace(aliasId, "'", "''") & "'"
            Else
                lsqlstr = "SELECT ""FieldId"" FROM ""CUFD"" WHERE ""TableId"" ='" & Replace(tableId, "'", "''") & "' AND ""AliasId"" = '" & Replace(aliasId, "'", "''") & "'"
            End If
            oRecordSet = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
            oRecordSet.DoQuery(lsqlstr)

            If oRecordSet.EoF = False Then
                fieldId = oRecordSet.Fields.Item(0).Value
            Else
                fieldId = -1
            End If
            liberarObjeto(oRecordSet)
        Catch ex As Exception
            ' The log line carries the full query text, which is the only trace of which table and
            ' alias failed.
            Utilitario.Util_Log.Escribir_Log("getIdUserField , Error: " & ex.Message & " Qry: " & lsqlstr, "FuncionesB1")
            fieldId = -1
        End Try
        Return fieldId
    End Function

    ''' <summary>
    ''' pVal is late-bound and must expose FormUID; any failure, including a missing form or member,
    ''' returns Nothing.
    ''' </summary>
    Public Function GetEventForm(pVal As Object)
        Try
            Return fPappl.Forms.Item(pVal.FormUID)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetActiveForm()
        Try
            Return fPappl.Forms.ActiveForm()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' If GetEventForm returns Nothing, the following member access throws, which is caught here,
    ''' so Nothing comes back again.
    ''' </summary>
    Public Function GetEventItem(pVal As Object)
        Try
            Return GetEventForm(pVal).Items.Item(pVal.ItemUID)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The record set is created outside the Try and returned even when DoQuery fails; the caller
    ''' then owns it and must release it, as getRSvalue does with liberarObjeto.
    ''' </summary>
    Public Function getRS(query As String)
        Dim oRs = fCompany.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Try
            oRs.DoQuery(query)
        Catch ex As Exception

        End Try

        Return oRs
    End Function
    ''' <summary>
    ''' Same as getRS, but runs on the caller-supplied company object instead of fCompany.
    ''' </summary>
    Public Function getRSCompany(query As String, company As Object)
        Dim oRs = company.GetBusinessObject(SAPbobsCOM.BoObjectTypes.BoRecordset)
        Try
            oRs.DoQuery(query)
        Catch ex As Exception

        End Try

        Return oRs
    End Function

    Public Function getRSvalueCompany(query As String, fieldName As String, company As Object, Optional defaultValue As String = "") As String
        ' Assigning the default to the function name first means any failure further down leaves
        ' defaultValue as the result.
        getRSvalueCompany = defaultValue
        Try
            Dim oRs = getRSCompany(query, company)
            getRSvalueCompany = ValorComoTexto(oRs.Fields.Item(fieldName).Value, False, defaultValue)
            liberarObjeto(oRs)
        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Same pattern as getRSvalueCompany against fCompany, but failures are logged together with
    ''' the query.
    ''' </summary>
    Public Function getRSvalue(query As String, fieldName As String, Optional defaultValue As String = "") As String
        getRSvalue = defaultValue
        Try
            Dim oRs = getRS(query)
            getRSvalue = ValorComoTexto(oRs.Fields.Item(fieldName).Value, False, defaultValue)
            liberarObjeto(oRs)
        Catch ex As Exception
            Utilitario.Util_Log.Escribir_Log("getRSvalue Catch:" & ex.Message & "-QUERY: " & query, "FuncionesB1")
        End Try

    End Function

    ''' <summary>
    ''' Selects the column by position; the default index 0 reads the first column of the select
    ''' list.
    ''' </summary>
    Public Function getRSvalueByIndex(query As String, Optional fieldIndex As Integer = 0, Optional defaultValue As String = "") As String
        getRSvalueByIndex = defaultValue
        Try
            Dim oRs = getRS(query)
            getRSvalueByIndex = ValorComoTexto(oRs.Fields.Item(fieldIndex).Value, False, defaultValue)
            liberarObjeto(oRs)
        Catch ex As Exception


        End Try
    End Function

    ''' <summary>
    ''' byValue True returns the selected entry's Value and False returns its Description; any error
    ''' while reading the selection returns defaultValue.
    ''' </summary>
    Function GetComboValue(combo As Object, Optional byValue As Boolean = True, Optional defaultValue As String = "") As String
        GetComboValue = defaultValue
        Try
            If byValue Then
                GetComboValue = combo.Selected.Value
            Else
                GetComboValue = combo.Selected.Description
            End If

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Copies row 0 of the choose-from-list selection into the event item's String; an empty column
    ''' reads column index 0, and otherwise the named column is read.
    ''' </summary>
    Sub AsignarSeleccionCFL(pVal As Object, Optional column As String = "")
        Try
            If column = "" Then
                GetEventForm(pVal).Items.Item(pVal.ItemUID).Specific.String = pVal.SelectedObjects.GetValue(0, 0)
            Else
                GetEventForm(pVal).Items.Item(pVal.ItemUID).Specific.String = pVal.SelectedObjects.GetValue(column, 0)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Maps an account between representations in OACT. A SegmentedCode input has its hyphens
    ''' stripped and is matched against FormatCode, so "110-01-002" is searched as "11001002". If
    ''' fromType matches none of the four checks, from_vcCamp stays empty, the SQL is invalid, and
    ''' getRSvalue logs the error and returns "".
    ''' </summary>
    Public Function ConvertirCuenta(accountValue As String, fromType As CampoCuenta, toType As CampoCuenta) As String
        ConvertirCuenta = ""
        Try
            Dim to_vcQry As String = ""

            Dim from_vcCamp As String = ""
            If fromType = CampoCuenta.AcctCode Then
                from_vcCamp = "AcctCode"
            End If
            If fromType = CampoCuenta.AcctName Then
                from_vcCamp = "AcctName"
            End If
            If fromType = CampoCuenta.FormatCode Then
                from_vcCamp = "FormatCode"
            End If
            If fromType = CampoCuenta.SegmentedCode Then
                from_vcCamp = "FormatCode"
                accountValue = accountValue.Replace("-", "")
            End If

            If toType = CampoCuenta.AcctCode Then
                to_vcQry = "AcctCode"
            End If
            If toType = CampoCuenta.AcctName Then
                to_vcQry = "AcctName"
            End If
            If toType = CampoCuenta.FormatCode Then
                to_vcQry = "FormatCode"
            End If
            If toType = CampoCuenta.SegmentedCode Then
                ' Cuenta is the computed column defined below.
                to_vcQry = "Cuenta"
            End If


            Dim vcSql As String = ""
            ' Cuenta joins segment_0 with each non-null later segment, each preceded by '-'; for
            ' example segment_0 '110', segment_1 '01' and all others null give "110-01".
            vcSql &= "SELECT AcctCode, AcctName, FormatCode, segment_0 + "
            vcSql &= "case when not segment_1 is null then '-' + segment_1 else '' end + "
            vcSql &= "case when not segment_2 is null then '-' + segment_2 else '' end + "
            vcSql &= "case when not segment_3 is null then '-' + segment_3 else '' end + "
            vcSql &= "case when not segment_4 is null then '-' + segment_4 else '' end + "
            vcSql &= "case when not segment_5 is null then '-' + segment_5 else '' end + "
            vcSql &= "case when not segment_6 is null then '-' + segment_6 else '' end + "
            vcSql &= "case when not segment_7 is null then '-' + segment_7 else '' end + "
            vcSql &= "case when not segment_8 is null then '-' + segment_8 else '' end + "
            vcSql &= "case when not segment_9 is null then '-' + segment_9 else '' end "
            vcSql &= "as Cuenta FROM OACT WHERE " & from_vcCamp & " = '" & Replace(accountValue, "'", "''") & "'"

            ConvertirCuenta = getRSvalue(vcSql, to_vcQry)
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Always returns Nothing, typed as an Object array.
    ''' </summary>
    Friend Shared Function Qf1m9Z() As Object()
        Dim h As Object() = Nothing
        Return h
    End Function

End Class

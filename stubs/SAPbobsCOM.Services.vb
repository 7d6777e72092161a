' Stand-in for the data interface's company services (SAPbobsCOM): report layouts in RDOC, written to and
' read from files in an XML form of the stand-in's own, and alerts in the stand-in's tables Alerts and
' AlertRecipients.
Namespace SAPbobsCOM

    Public Class CompanyService
        Inherits CompanyObject

        Public Function GetBusinessService(ByVal type As ServiceTypes) As Object
            If type = ServiceTypes.ReportLayoutsService Then Return New ReportLayoutsService With {.Company = Company}
            Return New AlertManagementService With {.Company = Company}
        End Function
    End Class

    Public Class ReportLayoutsService
        Inherits CompanyObject

        Public Function GetDataInterface(ByVal type As ReportLayoutsServiceDataInterfaces) As ReportLayoutParams
            Return New ReportLayoutParams()
        End Function

        Public Function GetReportLayout(ByVal params As ReportLayoutParams) As ReportLayout
            Dim rs As Recordset = Company.Rows("SELECT DocName, QString FROM RDOC WHERE DocCode = @p0", params.LayoutCode)
            If rs.EoF Then Throw New ArgumentException("No report layout " & params.LayoutCode)
            Return New ReportLayout With {.LayoutCode = params.LayoutCode, .Name = Convert.ToString(rs.Data(0)(0)), .QString = Convert.ToString(rs.Data(0)(1))}
        End Function

        Public Function GetDataInterfaceFromXMLFile(ByVal file As String) As ReportLayout
            Dim layout As XElement = XElement.Load(file)
            Return New ReportLayout With {.LayoutCode = layout.Element("LayoutCode").Value, .Name = layout.Element("Name").Value, .QString = layout.Element("QString").Value}
        End Function

        Public Function AddReportLayout(ByVal layout As ReportLayout) As ReportLayoutParams
            Company.Execute("INSERT INTO RDOC (DocCode, DocName, QString) VALUES (@p0, @p1, @p2)", layout.LayoutCode, layout.Name, layout.QString)
            Return New ReportLayoutParams With {.LayoutCode = layout.LayoutCode}
        End Function
    End Class

    Public Class ReportLayoutParams
        Public LayoutCode As String
    End Class

    Public Class ReportLayout
        Public LayoutCode As String, Name As String, QString As String

        Public Sub ToXMLFile(ByVal file As String)
            Call New XElement("ReportLayout", New XElement("LayoutCode", LayoutCode), New XElement("Name", Name), New XElement("QString", QString)).Save(file)
        End Sub
    End Class

    Public Class AlertManagementService
        Inherits CompanyObject

        Public Function GetDataInterface(ByVal type As AlertManagementServiceDataInterfaces) As AlertManagement
            Return New AlertManagement()
        End Function

        ' Stores the alert and its recipients; returns the alert's code.
        Public Function AddAlertManagement(ByVal alert As AlertManagement) As Long
            Company.Execute("INSERT INTO Alerts (Name, QueryID, Active, Priority, FrequencyInterval, FrequencyType) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                            alert.Name, alert.QueryID, CInt(alert.Active), CInt(alert.Priority), alert.FrequencyInterval, CInt(alert.FrequencyType))
            Dim code As Long = Company.Rows("SELECT last_insert_rowid()").Data(0)(0)
            For Each line As AlertManagementDocument In alert.AlertManagementDocuments.Lines
                Company.Execute("INSERT INTO AlertRecipients (AlertCode, UserCode, SendInternal) VALUES (@p0, @p1, @p2)", code, line.UserCode, CInt(line.SendInternal))
            Next
            Return code
        End Function
    End Class

    Public Class AlertManagement
        Public Name As String, QueryID As Integer, FrequencyInterval As Integer, Active As BoYesNoEnum
        Public Priority As AlertManagementPriorityEnum, FrequencyType As AlertManagementFrequencyType
        Public ReadOnly AlertManagementDocuments As New AlertManagementDocuments
    End Class

    Public Class AlertManagementDocuments
        Friend ReadOnly Lines As New List(Of AlertManagementDocument)

        Public Function Add() As AlertManagementDocument
            Lines.Add(New AlertManagementDocument())
            Return Lines(Lines.Count - 1)
        End Function
    End Class

    Public Class AlertManagementDocument
        Public UserCode As Integer, SendInternal As BoYesNoEnum
    End Class

End Namespace

Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Look-ups for the seafood reporting indexes: the countries and customers whose integer ids
''' are stored as REPORT_INDEX_ITEM_RECID, as CODE (the id) and DESCRIPTION (the name) tables for
''' grid combo columns. intCompanyType is the caller's seafood company type; the tables read
''' here hold no type, so every country and customer is listed whatever it is.
''' </summary>
Public Class clsSeafoodReportingLookups

    ''' <summary>
    ''' The countries of DSDBA.COUNTRIES: CODE = COUNTRY_ID, DESCRIPTION = COUNTRY, by name. An
    ''' empty table when the query fails.
    ''' </summary>
    Public Shared Function GetSeafoodCountryDatatable(ByVal dl As clsDatabaseLogon, ByVal intCompanyType As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT COUNTRY_ID AS CODE," & vbCrLf
        strSQL = strSQL & " COUNTRY AS DESCRIPTION" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.COUNTRIES" & vbCrLf
        strSQL = strSQL & " ORDER BY COUNTRY"

        Return GetLookupTable(dl, strSQL, "Countries")

    End Function

    ''' <summary>
    ''' The customers (organisation branches of PCSDBA.D_ORGANISATION): CODE = BRANCH_ID,
    ''' DESCRIPTION = BRANCH_NAME, by name. An empty table when the query fails.
    ''' </summary>
    Public Shared Function GetSeafoodCustomerDatatable(ByVal dl As clsDatabaseLogon, ByVal intCompanyType As Integer) As DataTable

        Dim strSQL As String

        strSQL = "SELECT BRANCH_ID AS CODE," & vbCrLf
        strSQL = strSQL & " BRANCH_NAME AS DESCRIPTION" & vbCrLf
        strSQL = strSQL & " FROM PCSDBA.D_ORGANISATION" & vbCrLf
        strSQL = strSQL & " ORDER BY BRANCH_NAME"

        Return GetLookupTable(dl, strSQL, "Customers")

    End Function

    Private Shared Function GetLookupTable(ByVal dl As clsDatabaseLogon, ByVal strSQL As String, ByVal strTableName As String) As DataTable

        Dim dtReturn As New DataTable(strTableName)
        Dim objConnection As New SqlConnection

        Try
            objConnection.ConnectionString = dl.ConnectString
            objConnection.Open()

            Dim objCommand As New SqlCommand(strSQL, objConnection)
            Dim objAdapter As New SqlDataAdapter
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(dtReturn)

        Catch ex As Exception
            If dl.TestMode Then Console.WriteLine("clsSeafoodReportingLookups: " & ex.Message)
        End Try

        objConnection.Close()

        Return dtReturn

    End Function

End Class

Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Data sets read straight from the Taltavel tables for lists and grids.
''' </summary>
Public Class clsTaltavelDatasets

    ''' <summary>
    ''' The application logons of DSDBA.CURRENT_USERS (USERID, LOGON_APPLICATION, LOGON_TIME,
    ''' COMPUTER, LOGON_VERSION), by user and application. Nothing when there are none or the query
    ''' fails.
    ''' </summary>
    Public Shared Function GetCurrentUsers(ByVal strConnectString As String) As DataSet

        Dim dsReturn As DataSet = Nothing
        Dim strSQL As String
        Dim objConnection As New SqlConnection

        Try
            objConnection.ConnectionString = strConnectString
            objConnection.Open()

            strSQL = "SELECT USERID," & vbCrLf
            strSQL = strSQL & " LOGON_APPLICATION," & vbCrLf
            strSQL = strSQL & " LOGON_TIME," & vbCrLf
            strSQL = strSQL & " COMPUTER," & vbCrLf
            strSQL = strSQL & " LOGON_VERSION" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbCrLf
            strSQL = strSQL & " ORDER BY USERID, LOGON_APPLICATION"

            Dim objCommand As New SqlCommand(strSQL, objConnection)
            Dim objAdapter As New SqlDataAdapter
            Dim objDataSet As New DataSet("dsCurrentUsers")
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDataSet, "CurrentUsers")

            If objDataSet.Tables(0).Rows.Count > 0 Then dsReturn = objDataSet

        Catch ex As Exception
        End Try

        objConnection.Close()

        Return dsReturn

    End Function

End Class

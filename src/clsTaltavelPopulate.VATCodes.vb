Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports FenbeNix
Imports System.Data.Common
Imports System.Windows.Forms

Partial Public Class clsTaltavelPopulate

    Public Shared Sub PopulateVATCodeList(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ListBox)
        '===========================================================================
        '   FUNCTION:   PopulateVATCodeList
        '
        '   PURPOSE:    Fills the contents of a listbox with all VAT Codes
        '                currently in Taltavel
        '
        '   RETURNS:    VAT Code, VAT Description
        '
        '===========================================================================
        Dim cnT As New SqlConnection
        Dim strS As String
        Dim rtn As Short = 0

        cnT.ConnectionString = dl.ConnectString
        cnT.Open()
        Try

        strS = "SELECT TAX_CODE AS CODE,"
        strS &= vbCrLf & " DESCRIPTION"
        strS &= vbCrLf & " FROM DSDBA.VAT"
        ' Sorts the list by description, the second column.
        strS &= vbCrLf & " ORDER BY 2"

        Dim cmd As New SqlCommand(strS, cnT)
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = ds.Tables(0)
        ' These names must match the CODE alias and DESCRIPTION column in the query.
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        da = Nothing
        ds = Nothing
        Finally
            cnT.Close()
        End Try

    End Sub

    Public Shared Function GetVATCodeDataTable(ByVal dl As clsDatabaseLogon) As DataTable
        Dim dt As DataTable = Nothing
        Dim cnT As New SqlConnection
        Dim strS As String
        'get the connection string for the chosen company etc.
        cnT.ConnectionString = dl.ConnectString
        cnT.Open()
        Try

        strS = "SELECT 2," 'the 2 is to sort the list in description order, 1 will keep select code at the top of the list once everything has been sorted.
        strS &= vbCrLf & " TAX_CODE AS CODE,"
        strS &= vbCrLf & " DESCRIPTION"
        strS &= vbCrLf & " FROM DSDBA.VAT"
        ' UNION also drops duplicate rows, so a repeated code and description pair appears once.
        strS &= vbCrLf & " UNION"
        strS &= vbCrLf & " SELECT 1,"
        strS &= vbCrLf & " 'XXXX',"
        strS &= vbCrLf & " '<Select VAT Code>'"
        ' Sorts by the constant first and then by CODE, so the placeholder row tagged 1 always
        ' heads the table and the real codes follow in code order.
        strS &= vbCrLf & " ORDER BY 1, 2"

        Dim sqlDB As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        Dim command = New SqlCommand(strS, cnT)
        sqlDB.SelectCommand = command
        sqlDB.Fill(ds, "Lookup")
        ' The placeholder row means a successful query returns at least one row, so dt is set
        ' whenever Fill succeeds.
        If ds.Tables(0).Rows.Count > 0 Then
            dt = ds.Tables(0)
        End If
        sqlDB = Nothing
        ds = Nothing
        Finally
            cnT.Close()
        End Try
        Return dt
    End Function


End Class

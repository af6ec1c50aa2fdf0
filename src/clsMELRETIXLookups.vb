Imports System.Data.SqlClient

''' <summary>
''' Shared query helpers over the SQSDBA detail tables; each call opens its own connection from
''' dl.ConnectString.
''' </summary>
Public Class clsMELRETIXLookups

  ''' <summary>
  ''' Checks whether DAF data is present for a given Document ID and user field ID.
  ''' </summary>
  ''' <param name="dl">The clsDatabaseLogon object containing the connection string.</param>
  ''' <param name="lngID">The Document ID.</param>
  ''' <param name="intDaf">The User field ID.</param>
  ''' <returns>Boolean.</returns>
  Public Shared Function DafDataPresent(ByVal dl As clsDatabaseLogon, ByVal lngID As Int64, ByVal intDaf As Int32) As Boolean

    ' Any exception, including a failed connection, is swallowed and yields False, so False means
    ' either no user field row or a failed query.
    Dim blnReturn As Boolean = False

    ''need to create a connection object
    Dim cnLookup As New SqlConnection

    Try

      With cnLookup
        .ConnectionString = dl.ConnectString
        .Open()
      End With

      ''setup the SQL code
      Dim strBuilder As String

      ' Only whether a row exists matters, so a constant is selected instead of the stored value.
      strBuilder = "SELECT 'x'" & vbNewLine
      strBuilder &= " FROM SQSDBA.D_DETAIL_USERFIELDS" & vbNewLine
      strBuilder &= " WHERE DETAIL_ID = " & lngID & vbNewLine
      strBuilder &= " AND USERFIELD_ID = " & intDaf

      ''setup the command object
      Dim myCommand As New SqlCommand(strBuilder, cnLookup)

      ''setup a data adapter
      Dim daLookup As New SqlDataAdapter
      Dim dsLookup As New DataSet("dsLookup")
      daLookup.SelectCommand = myCommand
      daLookup.Fill(dsLookup, "Lookup")

      If dsLookup.Tables(0).Rows.Count > 0 Then
        Dim dr As DataRow = dsLookup.Tables(0).Rows(0)
        If dr(0) = "x" Then
          ''data exists
          blnReturn = True
        End If

      End If
      daLookup = Nothing
      dsLookup = Nothing

    Catch ex As Exception
      ''an error occurred

    Finally
      cnLookup.Dispose()
    End Try

    Return blnReturn

  End Function


  ''' <summary>
  ''' Returns a datatable object containing a journal's lines.
  ''' </summary>
  ''' <param name="dl">The clsDatabaseLogon object containing the connection string.</param>
  ''' <param name="strDoctype">The document type of the journal.</param>
  ''' <param name="intDocnum">The document number of the journal.</param>
  ''' <param name="intDAFVAT">The ID of the VAT DAF to be interrogated.</param>
  ''' <returns>DataTable.</returns>
  Public Shared Function GetJournalLineData(ByVal dl As clsDatabaseLogon, _
                                        ByVal strDoctype As String, _
                                        ByVal intDocnum As Int32, _
                                        ByVal intDAFVAT As Int32, _
                                        Optional intDAFEvent As Int32 = 0, _
                                        Optional intDAFPerformance As Int32 = 0) As DataTable

    ' Stays Nothing when no line matches or any exception is caught; callers never get an empty
    ' table.
    Dim dt As DataTable = Nothing

    ''need to create a connection object
    Dim cnLookup As New SqlConnection

    Try

      With cnLookup
        .ConnectionString = dl.ConnectString
        .Open()
      End With

      ''setup the SQL code
      Dim strBuilder As String

      strBuilder = "SELECT D.NOMINAL," & vbNewLine
      strBuilder &= " D.ACCOUNT," & vbNewLine
      strBuilder &= " D.DESCRIPTION," & vbNewLine
      strBuilder &= " D.VALUE," & vbNewLine
      strBuilder &= " D.USERVALUE," & vbNewLine
      strBuilder &= " D.TAXTYPE AS VATCode," & vbNewLine
      ' Lines without a VAT user field row, or with a NULL value, get the string '0'. The subquery
      ' must find at most one row per line, otherwise SQL Server raises an error and the method
      ' returns Nothing.
      strBuilder &= " ISNULL((SELECT USERFIELD_VALUE" & vbNewLine
      strBuilder &= " FROM SQSDBA.D_DETAIL_USERFIELDS" & vbNewLine
      strBuilder &= " WHERE DETAIL_ID = D.ID" & vbNewLine
      strBuilder &= " AND USERFIELD_ID = " & intDAFVAT & "),'0') AS VATValue," & vbNewLine
      ' The EventDAF and PerformanceDAF columns exist in the result only when their id is above 0,
      ' so callers must not read them otherwise.
      If intDAFEvent > 0 Then
        strBuilder &= " ISNULL((SELECT USERFIELD_VALUE" & vbNewLine
        strBuilder &= " FROM SQSDBA.D_DETAIL_USERFIELDS" & vbNewLine
        strBuilder &= " WHERE DETAIL_ID = D.ID" & vbNewLine
        strBuilder &= " AND USERFIELD_ID = " & intDAFEvent & "),'') AS EventDAF," & vbNewLine
      End If
      If intDAFPerformance > 0 Then
        strBuilder &= " ISNULL((SELECT USERFIELD_VALUE" & vbNewLine
        strBuilder &= " FROM SQSDBA.D_DETAIL_USERFIELDS" & vbNewLine
        strBuilder &= " WHERE DETAIL_ID = D.ID" & vbNewLine
        strBuilder &= " AND USERFIELD_ID = " & intDAFPerformance & "),'') AS PerformanceDAF," & vbNewLine
      End If
      strBuilder &= " D.USERFIELD1," & vbNewLine
      strBuilder &= " D.USERFIELD2," & vbNewLine
      strBuilder &= " D.USERFIELD3," & vbNewLine
      strBuilder &= " D.ID," & vbNewLine
      ' NOMCAT is always an empty string from this query.
      strBuilder &= " '' AS NOMCAT" & vbNewLine
      strBuilder &= " FROM SQSDBA.D_DETAILS D" & vbNewLine
      strBuilder &= " WHERE D.DOCTYPE = @Doctype" & vbNewLine
      strBuilder &= " AND D.DOCNUM = " & intDocnum


      ''setup the command object
      Dim myCommand As New SqlCommand(strBuilder, cnLookup)
      ' A Nothing value would leave @Doctype unsupplied and fail the query, so it is sent as an
      ' empty string instead.
      myCommand.Parameters.AddWithValue("@Doctype", If(strDoctype, ""))

      ''setup a data adapter
      Dim daLookup As New SqlDataAdapter
      Dim dsLookup As New DataSet("dsLookup")
      daLookup.SelectCommand = myCommand
      daLookup.Fill(dsLookup, "Lookup")

      If dsLookup.Tables(0).Rows.Count > 0 Then
        dt = dsLookup.Tables(0)
      End If
      daLookup = Nothing
      dsLookup = Nothing

    Catch ex As Exception
      ''an error occurred

    Finally
      cnLookup.Dispose()
    End Try

    Return dt

  End Function

End Class

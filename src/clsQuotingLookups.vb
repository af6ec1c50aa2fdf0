Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Look-ups for quotation pricing: the materials that item-type prices are held for, and the
''' pricing rules (PCSDBA.M_ITEM_TYPE_PRICING_RULES) that adjust a base price.
''' </summary>
Public Class clsQuotingLookups

    ''' <summary>
    ''' The distinct materials of the company's item-type prices, code in column 0. Nothing when
    ''' there are none or the query fails.
    ''' </summary>
    Public Shared Function GetMaterials(ByVal dl As clsDatabaseLogon) As DataTable

        Dim dtReturn As DataTable = Nothing
        Dim strSQL As String
        Dim objConnection As New SqlConnection

        Try
            objConnection.ConnectionString = dl.ConnectString
            objConnection.Open()

            strSQL = "SELECT DISTINCT MATERIAL" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_PRICING" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND MATERIAL IS NOT NULL" & vbCrLf
            strSQL = strSQL & " ORDER BY MATERIAL"

            Dim objCommand As New SqlCommand(strSQL, objConnection)
            objCommand.Parameters.AddWithValue("@COMPANY", dl.CompanyCode & "")
            Dim objAdapter As New SqlDataAdapter
            Dim objDataSet As New DataSet("dsLookup")
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDataSet, "Materials")

            If objDataSet.Tables(0).Rows.Count > 0 Then dtReturn = objDataSet.Tables(0)

        Catch ex As Exception
            If dl.TestMode Then Console.WriteLine("clsQuotingLookups.GetMaterials: " & ex.Message)
        End Try

        objConnection.Close()

        Return dtReturn

    End Function

    ''' <summary>
    ''' Applies the price list's pricing rules, in id order, to a base price. A rule applies when
    ''' its ITEM_TYPE pattern ("?", "_", "*", "%" wildcards) fits the item type (part 1 of the item
    ''' id) and its CODE_FIND occurs in the part named by APPLIES_TO (1 = item type, 2 to 4 =
    ''' elements; anything else = the whole item id). The price is then raised by UPLIFT percent,
    ''' and CODE_REPLACE, when set, takes the place of the code found for the later rules. With
    ''' blnFirstCharFilter only rules whose item type starts with the item id's first character are
    ''' read. On error the price comes back as it went in.
    ''' </summary>
    Public Shared Function ApplyPricingRules(ByVal dl As clsDatabaseLogon, ByVal dblBasePrice As Double, _
                                             ByVal intPriceListID As Integer, ByVal strFullItemID As String, _
                                             ByVal strSeparator As String, ByVal blnFirstCharFilter As Boolean) As Double

        Dim dblReturn As Double = dblBasePrice
        Dim strSQL As String
        Dim objConnection As New SqlConnection
        Dim strItemIDParts() As String
        Dim strPattern As String
        Dim strFind As String
        Dim intPart As Integer

        Try
            objConnection.ConnectionString = dl.ConnectString
            objConnection.Open()

            strSQL = "SELECT ITEM_TYPE," & vbCrLf
            strSQL = strSQL & " APPLIES_TO," & vbCrLf
            strSQL = strSQL & " CODE_FIND," & vbCrLf
            strSQL = strSQL & " ISNULL(CODE_REPLACE,'') AS CODE_REPLACE," & vbCrLf
            strSQL = strSQL & " UPLIFT" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_PRICING_RULES" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND PRICE_LIST_ID = @PRICE_LIST_ID" & vbCrLf
            If blnFirstCharFilter = True Then
                strSQL = strSQL & " AND LEFT(ITEM_TYPE,1) = @FIRST_CHAR" & vbCrLf
            End If
            strSQL = strSQL & " ORDER BY ITEM_TYPE_PRICING_RULE_ID"

            Dim objCommand As New SqlCommand(strSQL, objConnection)
            objCommand.Parameters.AddWithValue("@COMPANY", dl.CompanyCode & "")
            objCommand.Parameters.AddWithValue("@PRICE_LIST_ID", intPriceListID)
            If blnFirstCharFilter = True Then
                objCommand.Parameters.AddWithValue("@FIRST_CHAR", Left(strFullItemID, 1))
            End If
            Dim objAdapter As New SqlDataAdapter
            Dim objDataSet As New DataSet("dsLookup")
            objAdapter.SelectCommand = objCommand
            objAdapter.Fill(objDataSet, "Rules")

            strItemIDParts = Split(strFullItemID & "", strSeparator)

            For Each objRow As DataRow In objDataSet.Tables(0).Rows
                strPattern = Replace(Replace(CStr(objRow("ITEM_TYPE")), "_", "?"), "%", "*")
                If strItemIDParts(0) Like strPattern Then
                    strFind = CStr(objRow("CODE_FIND"))
                    intPart = CInt(Val(objRow("APPLIES_TO") & "")) - 1
                    If intPart >= 0 And intPart <= strItemIDParts.GetUpperBound(0) Then
                        If strFind <> "" AndAlso InStr(strItemIDParts(intPart), strFind) > 0 Then
                            dblReturn = dblReturn * (1 + Val(objRow("UPLIFT") & "") / 100)
                            If CStr(objRow("CODE_REPLACE")) <> "" Then
                                strItemIDParts(intPart) = Replace(strItemIDParts(intPart), strFind, CStr(objRow("CODE_REPLACE")))
                            End If
                        End If
                    ElseIf strFind <> "" AndAlso InStr(Join(strItemIDParts, strSeparator), strFind) > 0 Then
                        dblReturn = dblReturn * (1 + Val(objRow("UPLIFT") & "") / 100)
                        If CStr(objRow("CODE_REPLACE")) <> "" Then
                            strItemIDParts = Split(Replace(Join(strItemIDParts, strSeparator), strFind, CStr(objRow("CODE_REPLACE"))), strSeparator)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            dblReturn = dblBasePrice
            If dl.TestMode Then Console.WriteLine("clsQuotingLookups.ApplyPricingRules: " & ex.Message)
        End Try

        objConnection.Close()

        Return dblReturn

    End Function

End Class

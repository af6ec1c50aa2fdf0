' Declares a class with no members, so it holds no state.
Imports System.Data.SqlClient
Public Class clsMELRETIXPopulate

End Class

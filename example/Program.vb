' A calling program's part, and no more: log on through the library to the database named in App.config (or on
' the command line: server database), keep one nominal account through the library, then open one of its dialogs.
Module Program
    Sub Main(args As String())
        Dim strServer As String = If(args.Length > 0, args(0), ConfigurationManager.AppSettings("Server"))
        Dim strDatabase As String = If(args.Length > 1, args(1), ConfigurationManager.AppSettings("Database"))

        Dim dl As New clsDatabaseLogon(True)
        dl.SystemDBMS = "MSSQL"
        dl.RequireTaltavel = True
        dl.Server = strServer
        dl.Database = strDatabase
        dl.UserName = ConfigurationManager.AppSettings("UserName")
        dl.Password = ConfigurationManager.AppSettings("Password")
        Dim intConnect As Short = dl.Connect(True)
        Console.WriteLine("Connect: " & intConnect)
        If intConnect <> 0 Then Exit Sub
        Console.WriteLine("Company " & dl.CompanyCode & ", home currency " & dl.HomeCurrency & ", licenced " & dl.Licenced)

        Dim nom As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = dl.CompanyCode, .Nominal = "4000", .Title = "Sales", .Ledger = "NL", .NominalType = "P", .Inputallowed = "Y"}
        Console.WriteLine("Nominal 4000 saved: " & nom.Save() & If(nom.ErrorMessage <> "", " (" & nom.ErrorMessage & ")", ""))
        Dim nomRead As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = dl.CompanyCode, .Nominal = "4000"}
        Console.WriteLine("Read back: " & nomRead.Retrieve() & ", title '" & nomRead.Title & "'")

        Dim frm As New frmChooseOption With {.DatabaseLogon = dl, .Choices = {"Post now", "Post later"}}
        frm.ShowDialog()
        Console.WriteLine("Chosen: '" & frm.SelectedChoice & "'")
    End Sub
End Module

' Stand-in for the ADOX COM library (Catalog, Users, User, Groups) that frmAccessUsers uses on the Jet
' workgroup security file: not the real library. Each call is sent as Jet security DDL (CREATE USER,
' ALTER USER ... PASSWORD, ADD USER ... TO, DROP USER) over the ADODB stand-in's connection.
Namespace ADOX

    Public Class Catalog
        Private mcn As ADODB.Connection
        Private mcolUsers As Users

        Public Property ActiveConnection As Object
            Get
                Return mcn
            End Get
            Set(value As Object)
                mcn = CType(value, ADODB.Connection)
                mcolUsers = New Users(mcn)
            End Set
        End Property

        Public Sub let_ActiveConnection(value As Object)
            ActiveConnection = value
        End Sub

        Public ReadOnly Property Users As Users
            Get
                Return mcolUsers
            End Get
        End Property
    End Class

    Public Class Users
        Private ReadOnly mcn As ADODB.Connection

        Friend Sub New(cn As ADODB.Connection)
            mcn = cn
        End Sub

        Default Public ReadOnly Property Item(name As String) As User
            Get
                Return New User With {.Name = name, .Connection = mcn}
            End Get
        End Property

        Public Sub Append(user As User, password As String)
            ' Jet wants a personal id beside the name; the name itself serves as a stable one.
            mcn.Execute("CREATE USER [" & user.Name & "] " & Quoted(password) & " " & Quoted(user.Name))
            user.Connection = mcn
        End Sub

        Public Sub Delete(name As String)
            mcn.Execute("DROP USER [" & name & "]")
        End Sub

        Friend Shared Function Quoted(text As String) As String
            Return If(String.IsNullOrEmpty(text), "``", "`" & text.Replace("`", "") & "`")
        End Function
    End Class

    Public Class User
        Public Property Name As String
        Friend Connection As ADODB.Connection

        Public ReadOnly Property Groups As Groups
            Get
                Return New Groups(Me)
            End Get
        End Property

        Public Sub ChangePassword(oldPassword As String, newPassword As String)
            Connection.Execute("ALTER USER [" & Name & "] PASSWORD " & Users.Quoted(newPassword) & " " & Users.Quoted(oldPassword))
        End Sub
    End Class

    Public Class Groups
        Private ReadOnly mUser As User

        Friend Sub New(user As User)
            mUser = user
        End Sub

        Public Sub Append(groupName As String)
            mUser.Connection.Execute("ADD USER [" & mUser.Name & "] TO [" & groupName & "]")
        End Sub
    End Class

End Namespace

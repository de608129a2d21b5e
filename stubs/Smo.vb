' Stand-in for the members of SQL Server Management Objects (SMO) that Module1 calls, and for the
' SQL Server instances that they reach, which are read from servers.xml beside the program.
Namespace Global.Microsoft.SqlServer.Management.Smo

    Public Class SmoApplication

        Friend Shared Function Instances() As IEnumerable(Of XElement)
            Return XDocument.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "servers.xml")).Root.<server>
        End Function

        Friend Shared Function InstanceName(s As XElement) As String
            Return s.@name & If(s.@instance Is Nothing, "", "\" & s.@instance)
        End Function

        ''' <summary>
        ''' SMO finds instances by querying the network, but this stub lists only the server entries
        ''' of servers.xml, in file order.
        ''' </summary>
        Public Shared Function EnumAvailableSqlServers() As DataTable
            Dim dt As New DataTable
            dt.Columns.Add("Name")
            dt.Columns.Add("Server")
            dt.Columns.Add("Instance")
            dt.Columns.Add("IsClustered", GetType(Boolean))
            dt.Columns.Add("Version")
            dt.Columns.Add("IsLocal", GetType(Boolean))
            For Each s In Instances()
                dt.Rows.Add(InstanceName(s), s.@name, If(s.@instance, ""), s.@clustered = "true", s.@version,
                            String.Equals(s.@name, Environment.MachineName, StringComparison.OrdinalIgnoreCase))
            Next
            Return dt
        End Function
    End Class

    Public Class Server
        Private ReadOnly name As String

        Public Sub New(name As String)
            Me.name = name
        End Sub

        Public ReadOnly Property Databases As List(Of Database)
            Get
                Dim found = SmoApplication.Instances().Where(Function(s) SmoApplication.InstanceName(s) = name).<database>
                If Not found.Any() Then Throw New Exception("Failed to connect to server " & name & ".")
                Return found.Select(Function(d) New Database With {.Name = d.@name, .PrimaryFilePath = d.@path, .Element = d}).ToList()
            End Get
        End Property
    End Class

    Public Class Database
        Public Name, PrimaryFilePath As String
        Friend Element As XElement

        Public ReadOnly Property FileGroups As List(Of FileGroup)
            Get
                If Not Element.<filegroup>.Any() Then Throw New Exception("Failed to read the files of database " & Name & ".")
                Return Element.<filegroup>.Select(Function(g) New FileGroup With {.Files = g.<file>.Select(Function(f) New DataFile With {.FileName = f.Value}).ToList()}).ToList()
            End Get
        End Property

        Public ReadOnly Property LogFiles As List(Of LogFile)
            Get
                Return Element.<log>.Select(Function(f) New LogFile With {.FileName = f.Value}).ToList()
            End Get
        End Property
    End Class

    Public Class FileGroup
        Public Files As List(Of DataFile)
    End Class

    Public Class DataFile
        Public FileName As String
    End Class

    Public Class LogFile
        Public FileName As String
    End Class
End Namespace

''' <summary>
''' Runs Module1.Main on the sample servers.xml and checks what it prints to the console. The tests
''' cover the instance rows in order, the database and file lines of a server that answers, and what
''' happens when a connection fails or a database can't be read: the message is printed and the
''' listing goes on. Each test runs the program again through Run.
''' </summary>
Public Class Module1Tests

    ' Runs the program on the sample servers.xml and returns what it prints.
    Private Shared Function Run() As String
        Dim out As New IO.StringWriter
        Dim before = Console.Out
        Console.SetOut(out)
        Try
            Module1.Main()
        Finally
            ' Restoring the previous writer in Finally means a failing Main can't leave Console
            ' redirected for later tests.
            Console.SetOut(before)
        End Try
        Return out.ToString()
    End Function

    <Fact>
    Sub ListsEachInstanceInOrder()
        Dim labels = {"SQL Instance Name = ", "Server = ", "Instance = ", "IsClustered = ", "Version = ", "IsLocal = "}
        ' Only the instance label lines are kept, so database lines and failure messages can't
        ' disturb the ordering check.
        Dim lines = Run().Split(vbLf).Where(Function(l) labels.Any(Function(p) l.StartsWith(p)))
        Assert.Equal("SQL Instance Name = DBCLUSTER\REPORTS
Server = DBCLUSTER
Instance = REPORTS
IsClustered = True
Version = 15.0.2000.5
IsLocal = False
SQL Instance Name = DBHOST1
Server = DBHOST1
Instance = 
IsClustered = False
Version = 16.0.1000.6
IsLocal = False", String.Join(vbLf, lines))
    End Sub

    <Fact>
    Sub ListsEachDatabaseWithItsFiles()
        Assert.Contains("IsLocal = False
No. of databases = 3
Database Name = Sales
Primary File Path = D:\Data
Data File Name = D:\Data\Sales.mdf
Data File Name = D:\Data\Sales_2.ndf
Data File Name = E:\Archive\Sales_old.ndf
Log File Name = L:\Logs\Sales_log.ldf
", Run())
    End Sub

    <Fact>
    Sub PrintsFailuresAndGoesOn()
        Dim output = Run()
        Assert.Contains("IsLocal = False
Failed to connect to server DBCLUSTER\REPORTS.

SQL Instance Name = DBHOST1
", output)
        Assert.Contains("Database Name = Damaged
Primary File Path = D:\Data
Failed to read the files of database Damaged.
Database Name = HR
Primary File Path = D:\Data
Data File Name = D:\Data\HR.mdf
", output)
    End Sub
End Class

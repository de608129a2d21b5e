' Finds the SQL Server instances visible through SMO and prints each one's details. It then
' connects to each instance and lists its databases along with their data and log file names.
' Errors are caught separately for each instance and for each database, so a failure prints its
' message and the loop moves on to the next one.
Imports System
Imports System.Data
Imports Microsoft.SqlServer.Management.Smo


Module Module1

    Sub Main()

        Dim dt As DataTable
        Dim dr As DataRow
        Dim srv As Server
        Dim db As Database
        Dim df As DataFile
        Dim fg As FileGroup
        Dim lf As LogFile

        Console.WriteLine("SQL Instances are -")
        ' The returned table's columns are read by position below, from 0 to 5.
        dt = SmoApplication.EnumAvailableSqlServers
        For Each dr In dt.Rows
            Console.WriteLine("SQL Instance Name = " & dr(0))
            Console.WriteLine("Server = " & dr(1))
            Console.WriteLine("Instance = " & dr(2))
            Console.WriteLine("IsClustered = " & dr(3))
            Console.WriteLine("Version = " & dr(4))
            Console.WriteLine("IsLocal = " & dr(5))

            Try
                ' Column 0 holds the instance name, which is used as the connection target.
                srv = New Server(dr(0).ToString)
                Console.WriteLine("No. of databases = " & srv.Databases.Count)

                For Each db In srv.Databases
                    Console.WriteLine("Database Name = " & db.Name)
                    Console.WriteLine("Primary File Path = " & db.PrimaryFilePath)

                    Try
                        ' Data files are reached through their file groups, while log files are
                        ' listed separately.
                        For Each fg In db.FileGroups
                            For Each df In fg.Files
                                Console.WriteLine("Data File Name = " & df.FileName)
                            Next

                        Next

                        For Each lf In db.LogFiles
                            Console.WriteLine("Log File Name = " & lf.FileName)
                        Next

                    Catch ex As Exception
                        Console.WriteLine(ex.Message)
                    End Try

                Next

            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try

            ' A blank line separates one instance's output from the next.
            Console.WriteLine()

        Next

    End Sub
End Module

' Stand-in for the Access runtime that Link Reports starts with /runtime "<database>": the Link
' Tracer database is a SQLite file here (see stubs/OleDb.vb), so this shows its saved tables as
' text instead of opening the reports.
Imports Mono.Data.Sqlite

Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length <> 2 OrElse args(0) <> "/runtime" OrElse Not IO.File.Exists(args(1)) Then
            Console.Error.WriteLine("usage: MSACCESS /runtime ""<existing database>""")
            Return 1
        End If
        Using connection As New SqliteConnection("Data Source=" & args(1))
            connection.Open()
            For Each table As String In {"tblSummaryStatus", "tblTreeViewLinks"}
                Console.WriteLine("== " & table & " ==")
                Using command As New SqliteCommand("SELECT * FROM [" & table & "]", connection)
                    Using reader As SqliteDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim values(reader.FieldCount - 1) As Object
                            reader.GetValues(values)
                            Console.WriteLine(String.Join(" | ", values))
                        End While
                    End Using
                End Using
            Next
        End Using
        Return 0
    End Function

End Module

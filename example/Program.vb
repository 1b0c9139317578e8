''' <summary>
''' A caller's part: builds the measures, counts each on a clinical database and, given a measure
''' id, lists that measure's patients.
''' </summary>
Module Program
    ''' <summary>
    ''' Returns 2 for both a missing connection string and an unknown measure id, and 0 when
    ''' everything has been printed.
    ''' </summary>
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: dotnet run --project example -- ""<PostgreSQL connection string>"" [measure id]")
            Return 2
        End If
        ' Build fills BuildMeasureDefinitions._List, so it has to run before the loop reads that
        ' list.
        BuildMeasureDefinitions.Build()
        Using conn As New NpgsqlConnection(args(0))
            conn.Open()
            ' Counts are kept by MeasureType so a later measure can look up its denominator; a
            ' measure with DisplayPercentage set must come after its PercentOf measure in _List,
            ' or counts(m.PercentOf) throws KeyNotFoundException.
            Dim counts As New Dictionary(Of MeasureType, Long)
            For Each m As MeasureDefinition In BuildMeasureDefinitions._List
                ' The Sql still holds list placeholders, so it must go through
                ' ProcessAllConditions before it reaches the server.
                Using cmd As New NpgsqlCommand(CondListProcessor.ProcessAllConditions(m.Sql), conn)
                    counts(m.MeasureType) = CLng(cmd.ExecuteScalar())
                End Using
                Dim line = String.Format("{0,2} {1,-8} {2}: {3}", CInt(m.MeasureType), m.Group, m.Name, counts(m.MeasureType))
                If m.DisplayPercentage AndAlso counts(m.PercentOf) > 0 Then
                    ' The division of two Longs gives a Double, so 30 of 120 prints as " (25.0% of
                    ' 120)".
                    line &= String.Format(" ({0:0.0}% of {1})", 100 * counts(m.MeasureType) / counts(m.PercentOf), counts(m.PercentOf))
                End If
                Console.WriteLine(line)
            Next
            If args.Length > 1 Then
                ' CInt throws on an id that is not a number; it does not reach the exit code 2
                ' below.
                Dim id = CInt(args(1))
                Dim measure = BuildMeasureDefinitions._List.FirstOrDefault(Function(m) m.MeasureType = id)
                If measure Is Nothing Then
                    Console.Error.WriteLine("No measure has id " & id)
                    Return 2
                End If
                Console.WriteLine()
                Console.WriteLine(BuildMeasureDefinitions.MeasureNameFromID(id))
                Using cmd As New NpgsqlCommand(CondListProcessor.ProcessAllConditions(measure.SqlPatientList), conn)
                    Using reader = cmd.ExecuteReader()
                        While reader.Read()
                            ' The patient-list query's first three columns are printed, the third
                            ' formatted as a date.
                            Console.WriteLine("{0}, {1}, {2:yyyy-MM-dd}", reader(0), reader(1), reader(2))
                        End While
                    End Using
                End Using
            End If
        End Using
        Return 0
    End Function
End Module

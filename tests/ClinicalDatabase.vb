''' <summary>
''' A fresh clinical database, made from stubs/clinical-schema.sql on the server that tests/run.sh
''' names in APCC_TEST_PG, with helpers that insert rows with parameters and run a measure's
''' queries after ProcessAllConditions.
''' </summary>
Public Class ClinicalDatabase
    Implements IDisposable

    ''' <summary>
    ''' One connection lasts for the whole fixture; every helper and AssertPatients run on it, and
    ''' Dispose closes it.
    ''' </summary>
    Private ReadOnly conn As NpgsqlConnection
    ''' <summary>
    ''' One counter supplies PD_PORQ_ID, PVCP_ID and BILL_ID, and it is raised before each use, so
    ''' the first id is 2 and an Observation followed by a Vaccine gets 2 and then 3.
    ''' </summary>
    Private nextId As Integer = 1

    Public Sub New()
        Dim connectionString = Environment.GetEnvironmentVariable("APCC_TEST_PG")
        ' Fails with a clear message instead of trying to connect with no connection string.
        If String.IsNullOrEmpty(connectionString) Then
            Throw New InvalidOperationException("APCC_TEST_PG is not set: run the tests with bash tests/run.sh")
        End If
        conn = New NpgsqlConnection(connectionString)
        conn.Open()
        ' Dropping and recreating the public schema empties the database, so each instance starts
        ' from the bare schema file, which is read from beside the test assembly.
        Exec("drop schema public cascade; create schema public; " & File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "clinical-schema.sql")))
        ' _List has to be filled before AssertPatients looks a measure up.
        BuildMeasureDefinitions.Build()
    End Sub

    Public Sub Exec(sql As String, ParamArray values() As Object)
        Using cmd As New NpgsqlCommand(sql, conn)
            For Each v In values
                ' Values bind to $1, $2 and so on in order; a Nothing becomes DBNull.Value, so
                ' Smoking without a date and Patient with exclude:=Nothing store NULL.
                cmd.Parameters.Add(New NpgsqlParameter With {.Value = If(v, DBNull.Value)})
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Each patient gets a fixed birth date, the last name of name &amp; "son", and exactly one
    ''' MEDICAL_HISTORY row; active defaults to "1" and exclude to "0".
    ''' </summary>
    Public Sub Patient(id As Integer, name As String, sex As String, medCode As String, Optional active As String = "1", Optional exclude As String = "0")
        Exec("insert into patient (PATIENT_ID, PATIENT_LNAME, PATIENT_FNAME, PATIENT_DOB, PATIENT_SEX, PATIENT_ACTIVE, PATIENT_EXCLUDE_CLIN_SEARCH) values ($1, $2, $3, $4, $5, $6, $7)",
             id, name & "son", name, New Date(1960, 1, 1), sex, active, exclude)
        Exec("insert into MEDICAL_HISTORY (PATIENT_ID, MED_CODE) values ($1, $2)", id, medCode)
    End Sub

    Public Sub Measure(id As Integer, code As String, value As Decimal, dated As Date)
        ' PAT_MEA_LAST_MEASURE is always '1', so every reading inserted here is marked as a last
        ' measure.
        Exec("insert into patient_measurements (PATIENT_ID, PAT_MEA_DATE, PAT_MEA_GPCODE, PAT_MEA_LAST_MEASURE, PAT_MEA_NUM1) values ($1, $2, $3, '1', $4)", id, dated, code, value)
    End Sub

    Public Sub Bp(id As Integer, systolic As Integer, diastolic As Integer, dated As Date)
        Exec("insert into VW_LAST_BP (PATIENT_ID, SYSTOLIC, DIASTOLIC, VDATE) values ($1, $2, $3, $4)", id, systolic, diastolic, dated)
    End Sub

    Public Sub Observation(id As Integer, iden As String, text As String, dated As Date)
        ' The request and result rows share one id, which ties the result to the patient through
        ' the request.
        nextId += 1
        Exec("insert into PD_PATIENT_OBSERVATION_REQUEST (PD_PORQ_ID, PATIENT_ID) values ($1, $2)", nextId, id)
        Exec("insert into PD_PATIENT_OBSERVATION_RESULT (PD_PORQ_ID, PATIENT_OR_OBX_OBS_IDEN, PATIENT_OR_OBX_OBS_IDEN_TEXT, PATIENT_OBS_DATE) values ($1, $2, $3, $4)", nextId, iden, text, dated)
    End Sub

    Public Sub Smoking(id As Integer, habit As String, Optional assessed As Date? = Nothing)
        Exec("insert into PATIENT_S_A_HABIT (PATIENT_ID, PATIENT_SMOKING_HABIT, PATIENT_ALCOHOL_ASSESSMENT_DT) values ($1, $2, $3)", id, habit, assessed)
    End Sub

    Public Sub Vaccine(id As Integer, name As String, completed As Date)
        nextId += 1
        Exec("insert into PATIENT_VACC_CARE_PLAN (PVCP_ID, PATIENT_ID, PVCP_VM_NAME, PVCP_DATE_COMPLETED) values ($1, $2, $3, $4)", nextId, id, name, completed)
    End Sub

    Public Sub Bill(id As Integer, serviceCode As String, dated As Date)
        nextId += 1
        ' The bill and its item share BILL_ID, which ties the service code to the patient and
        ' date.
        Exec("insert into BILL (BILL_ID, BILL_PATIENT_ID, BILL_DATE) values ($1, $2, $3)", nextId, id, dated)
        Exec("insert into SERVICE_BILL_ITEM (BILL_ID, BILL_ITEM_SERVICE_CODE) values ($1, $2)", nextId, serviceCode)
    End Sub

    ''' <summary>
    ''' Runs the measure's count and its patient list, and checks that both give the patients
    ''' named (first names, comma separated, in order).
    ''' </summary>
    Public Sub AssertPatients(type As MeasureType, names As String)
        ' Single throws unless exactly one built measure has this type.
        Dim m = BuildMeasureDefinitions._List.Single(Function(d) d.MeasureType = type)
        Dim listed As New List(Of String)
        Using cmd As New NpgsqlCommand(CondListProcessor.ProcessAllConditions(m.SqlPatientList), conn)
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    listed.Add(reader.GetString(1))
                End While
            End Using
        End Using
        ' The sort is ordinal, so expected names must be written in that order, such as
        ' "Hal,Ida,Mia,Sam,Una"; no rows compare equal to "".
        listed.Sort(StringComparer.Ordinal)
        ' A patient listed twice shows up as a repeated name, such as "Ann,Ann", and fails.
        Assert.True(names = String.Join(",", listed), type.ToString() & " lists " & String.Join(",", listed) & ", not " & names)
        Using cmd As New NpgsqlCommand(CondListProcessor.ProcessAllConditions(m.Sql), conn)
            ' The count must match the number of listed rows, duplicates included.
            Assert.True(listed.Count = CLng(cmd.ExecuteScalar()), type.ToString() & " counts other patients than it lists")
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        conn.Dispose()
    End Sub
End Class

''' <summary>
''' Runs the measures' queries on a database made from stubs/clinical-schema.sql.
''' </summary>
Public Class MeasureQueryTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own ClinicalDatabase with an
    ''' emptied schema.
    ''' </summary>
    Private ReadOnly db As New ClinicalDatabase()
    Private ReadOnly recent As Date = Today.AddDays(-7)
    ''' <summary>
    ''' yearAgo falls exactly on the one-year boundary; longAgo, three years back, lies outside
    ''' every yearly window, and recent lies inside all of them.
    ''' </summary>
    Private ReadOnly yearAgo As Date = DateAdd(DateInterval.Year, -1, Today)
    Private ReadOnly longAgo As Date = DateAdd(DateInterval.Year, -3, Today)

    <Fact>
    Public Sub EveryMeasure_CountsThePatientsItLists()
        ' Chad is the only CHD patient, through the surg.coroa prefix; the expected map shows the
        ' E10 and E11 codes putting the others on the diabetic register.
        db.Patient(1, "Chad", "M", "surg.coroa.bypass")
        db.Bp(1, 120, 70, recent)
        db.Measure(1, "LDL", 1.5D, recent)
        ' Ida has recent readings that meet almost every diabetic target; her waist and BMI are
        ' three years old, yet the expected map still counts her in both.
        db.Patient(2, "Ida", "M", "E10")
        db.Measure(2, "HBA1C", 6.5D, recent)
        db.Measure(2, "LDL", 1.5D, recent)
        db.Measure(2, "WAIST", 90, longAgo)
        db.Measure(2, "BMI", 24, longAgo)
        db.Bp(2, 120, 70, recent)
        db.Observation(2, "33914-3", "EGFR", recent)
        db.Observation(2, "14959-1", "ACR", recent)
        db.Smoking(2, "NEVER SMOKED")
        db.Vaccine(2, "INFLUENZA", recent)
        db.Vaccine(2, "PNEUMOCOCCAL", longAgo)
        db.Bill(2, "2517", recent)
        ' Sam has recent readings that miss the targets, so she appears only in the Recorded
        ' measures, the 8 to 10 band and the smoking assessment; her vaccine and bill are three
        ' years old.
        db.Patient(3, "Sam", "F", "E11")
        db.Measure(3, "HBA1C", 9, recent)
        db.Measure(3, "CHOLESTROL", 5, recent)
        db.Measure(3, "WAIST", 85, recent)
        db.Measure(3, "BMI", 30, recent)
        db.Bp(3, 140, 90, recent)
        db.Observation(3, "33914-3", "EGFR", recent)
        db.Observation(3, "X", "MICROALBUMIN/CREATININE", recent)
        db.Smoking(3, "SMOKER", recent)
        db.Vaccine(3, "INFLUENZA VACCINE", longAgo)
        db.Bill(3, "2525", longAgo)
        ' Una's only HbA1c is three years old, which puts her in DIAHbA1C_NONE; as an ex-smoker
        ' with no assessment date she counts as a non-smoker but not as assessed.
        db.Patient(4, "Una", "F", "E10")
        db.Measure(4, "HBA1C", 6, longAgo)
        db.Smoking(4, "EX-SMOKER")
        ' Mia at 7.5 and Hal at 11 fill the two remaining bands, one patient each.
        db.Patient(5, "Mia", "M", "E10")
        db.Measure(5, "HBA1C", 7.5D, recent)
        db.Patient(6, "Hal", "M", "E11")
        db.Measure(6, "HBA1C", 11, recent)
        Dim expected As New Dictionary(Of MeasureType, String) From {
            {MeasureType.TotalCHD, "Chad"}, {MeasureType.CHDBPPercent, "Chad"},
            {MeasureType.CHDBPRecordedPercent, "Chad"}, {MeasureType.CHDCholLDL, "Chad"},
            {MeasureType.TotalDiabetic, "Hal,Ida,Mia,Sam,Una"}, {MeasureType.DIAHbA1C_7, "Ida"},
            {MeasureType.DIAHbA1C_7_8, "Mia"}, {MeasureType.DIAHbA1C_8_10, "Sam"},
            {MeasureType.DIAHbA1C_10, "Hal"}, {MeasureType.DIAHbA1C_NONE, "Una"},
            {MeasureType.DIACholLDL, "Ida"}, {MeasureType.DiaCholRecorded, "Ida,Sam"},
            {MeasureType.DiaBloodPressure, "Ida"}, {MeasureType.DiaBPRecorded, "Ida,Sam"},
            {MeasureType.DiaAnnualCycle, "Ida"}, {MeasureType.DiaACReGFR, "Ida,Sam"},
            {MeasureType.DiaInfluenza, "Ida"}, {MeasureType.DiaPneumococcal, "Ida"},
            {MeasureType.DiaWCRecommended, "Ida"}, {MeasureType.DiaWCRecorded, "Ida,Sam"},
            {MeasureType.DiaBMI, "Ida"}, {MeasureType.DiaBMIRecorded, "Ida,Sam"},
            {MeasureType.DiaNonExSmoker, "Ida,Una"}, {MeasureType.DiaSmokAssessment, "Sam"},
            {MeasureType.DiaKeyMeasure, "Ida"}, {MeasureType.DiaKeyMeasureRecorded, "Ida,Sam"}}
        ' The counts must match, so a measure added to Build needs an entry here.
        Assert.Equal(BuildMeasureDefinitions._List.Count, expected.Count)
        For Each m In BuildMeasureDefinitions._List
            db.AssertPatients(m.MeasureType, expected(m.MeasureType))
        Next
    End Sub

    <Fact>
    Public Sub Register_TakesActiveUnexcludedPatientsOnceEach()
        db.Patient(1, "Ann", "F", "E10")
        ' A second history row for Ann must not list her twice.
        db.Exec("insert into MEDICAL_HISTORY (PATIENT_ID, MED_CODE) values (1, $1)", "E11")
        ' Bob's NULL exclude flag keeps him in the register, while Cat (excluded), Dan (inactive)
        ' and Eve (code Z99, which is not on the diabetic list) are left out.
        db.Patient(2, "Bob", "M", "E11", exclude:=Nothing)
        db.Patient(3, "Cat", "F", "E10", exclude:="1")
        db.Patient(4, "Dan", "M", "E10", active:="0")
        db.Patient(5, "Eve", "F", "Z99")
        db.AssertPatients(MeasureType.TotalDiabetic, "Ann,Bob")
    End Sub

    <Fact>
    Public Sub HbA1cBands_PutEachBoundInTheLowerBand()
        db.Patient(1, "Ann", "F", "E10")
        ' 7.0, 8.0 and 10.0 each fall in the band below the bound, so nobody reaches the over-10
        ' band.
        db.Measure(1, "HBA1C", 7.0D, recent)
        db.Patient(2, "Bob", "M", "E10")
        db.Measure(2, "HBA1C", 8.0D, recent)
        db.Patient(3, "Cat", "F", "E10")
        db.Measure(3, "HBA1C", 10.0D, recent)
        db.AssertPatients(MeasureType.DIAHbA1C_7, "Ann")
        db.AssertPatients(MeasureType.DIAHbA1C_7_8, "Bob")
        db.AssertPatients(MeasureType.DIAHbA1C_8_10, "Cat")
        db.AssertPatients(MeasureType.DIAHbA1C_10, "")
    End Sub

    <Fact>
    Public Sub CholLDL_TakesLDLUpTo2AndCholesterolOnlyWithoutAnLDLInTheYear()
        db.Patient(1, "Ann", "F", "E10")
        ' Ann's LDL of 1.5 and Eve's of exactly 2.0 count; Bob's recent LDL of 2.5 keeps him out
        ' despite a low cholesterol; Cat has only cholesterol; Dan's LDL is three years old, so
        ' his recent cholesterol decides.
        db.Measure(1, "LDL", 1.5D, recent)
        db.Patient(2, "Bob", "M", "E10")
        db.Measure(2, "LDL", 2.5D, recent)
        db.Measure(2, "CHOLESTROL", 3.5D, recent)
        db.Patient(3, "Cat", "F", "E10")
        db.Measure(3, "CHOLESTROL", 3.9D, recent)
        db.Patient(4, "Dan", "M", "E10")
        db.Measure(4, "LDL", 2.5D, longAgo)
        db.Measure(4, "CHOLESTROL", 3.5D, recent)
        db.Patient(5, "Eve", "F", "E10")
        db.Measure(5, "LDL", 2.0D, recent)
        db.AssertPatients(MeasureType.DIACholLDL, "Ann,Cat,Dan,Eve")
    End Sub

    <Fact>
    Public Sub OneYearCutoff_CountsAReadingExactlyAYearOld()
        db.Patient(1, "Ann", "F", "E10")
        ' A reading exactly a year old counts; one a day older does not.
        db.Bp(1, 140, 90, yearAgo)
        db.Patient(2, "Bob", "M", "E10")
        db.Bp(2, 140, 90, yearAgo.AddDays(-1))
        db.AssertPatients(MeasureType.DiaBPRecorded, "Ann")
    End Sub

    <Fact>
    Public Sub KeyMeasurables_TakeBloodPressureFromTheLastSixMonths()
        Dim sixMonthsAgo = DateAdd(DateInterval.Month, -6, Today)
        ' Both blood pressures lie within the year, but the key measures accept only the reading
        ' exactly six months old, not the one a day older.
        For Each p In {(1, "Ann", sixMonthsAgo), (2, "Bob", sixMonthsAgo.AddDays(-1))}
            db.Patient(p.Item1, p.Item2, "F", "E10")
            db.Measure(p.Item1, "HBA1C", 6.5D, recent)
            db.Measure(p.Item1, "LDL", 1.5D, recent)
            db.Bp(p.Item1, 120, 70, p.Item3)
            db.Observation(p.Item1, "33914-3", "EGFR", recent)
            db.Observation(p.Item1, "32294-1", "ACR", recent)
            db.Smoking(p.Item1, "EX-SMOKER")
        Next
        db.AssertPatients(MeasureType.DiaBPRecorded, "Ann,Bob")
        db.AssertPatients(MeasureType.DiaKeyMeasure, "Ann")
        db.AssertPatients(MeasureType.DiaKeyMeasureRecorded, "Ann")
    End Sub

    <Fact>
    Public Sub WaistCircumference_TakesTheThresholdOfThePatientsSex()
        ' Men count up to a waist of 94 and women up to 80; 95 and 81 fall outside.
        For Each p In {(1, "Ann", "M", 94), (2, "Bob", "M", 95), (3, "Cat", "F", 80), (4, "Dan", "F", 81)}
            db.Patient(p.Item1, p.Item2, p.Item3, "E10")
            db.Measure(p.Item1, "WAIST", p.Item4, recent)
        Next
        db.AssertPatients(MeasureType.DiaWCRecommended, "Ann,Cat")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes this test's connection; the next instance drops the schema again.
        db.Dispose()
    End Sub
End Class

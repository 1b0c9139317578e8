''' <summary>
''' This class builds the fixed set of measure definitions, each holding a count query and a
''' matching patient-list query. All members are Shared, so there is one set per application. Build
''' must run before _List, Groups or MeasureNameFromID hold anything.
''' </summary>
Public Class BuildMeasureDefinitions

    ''' <summary>
    ''' This holds every measure definition, register totals and dependent measures alike, in the
    ''' order Build adds them. It is Nothing until Build has run.
    ''' </summary>
    Public Shared _List As List(Of MeasureDefinition)
    ''' <summary>
    ''' This holds only the register totals (CHD and Diabetic). They are the same object instances
    ''' that also appear in _List.
    ''' </summary>
    Public Shared Groups As List(Of MeasureDefinition)
    ''' <summary>
    ''' This replaces both lists with new instances on every call. Each query embeds a cutoff date
    ''' computed from Today at the moment Build runs. The one-year and six-month windows therefore
    ''' stay fixed to the build day until Build is called again.
    ''' </summary>
    Public Shared Sub Build()
        ' Build replaces _List with a new list instead of clearing the old one. Calling it again
        ' therefore never leaves duplicate entries, and code that kept a reference to the earlier
        ' list goes on seeing the earlier definitions with their older cutoffs. Each call adds the
        ' same 26 definitions in the same order: four for CHD, then twenty-two for Diabetic.
        ' Within each group the register total comes first and its dependents follow it.
        _List = New List(Of MeasureDefinition)
        ' Groups is rebuilt at the same moment as _List, so both always come from the same call.
        ' It ends with exactly two entries, the CHD register and then the Diabetic register. Each
        ' is added right after the same instance goes into _List.
        Groups = New List(Of MeasureDefinition)
        ' MDef is the single working variable for the whole method. Each definition is filled
        ' inside a With block and added, and then MDef is given a fresh New MeasureDefinition
        ' before the next block starts. Setting fields for one measure therefore never alters an
        ' entry that has already been added.
        Dim MDef As New MeasureDefinition
        ' Every block sets the same ten fields: Display, Group, IsDependedent, MeasureType, Name,
        ' Description, Sql, SqlPatientList, DisplayPercentage and PercentOf. A new measure added
        ' here should set all ten too, since nothing in Build fills in a field that a block leaves
        ' out.
        With MDef
            ' Display is True for all 26 definitions Build creates, so none is added hidden.
            .Display = True
            ' Group places a definition under a register. In this method each dependent's Group
            ' matches the group of the register total named by its PercentOf: CHD entries point at
            ' TotalCHD and Diabetic entries at TotalDiabetic.
            .Group = MeasureGroup.CHD
            .IsDependedent = False
            ' MeasureType is the key that other members look up by. MeasureNameFromID matches on
            ' it, and each dependent names its denominator through PercentOf. Each MeasureType
            ' value is used by exactly one definition here, so a lookup by MeasureType finds a
            ' single entry.
            .MeasureType = MeasureType.TotalCHD
            ' Name is the text MeasureNameFromID returns. Names repeat across groups: "Blood
            ' Pressure", "BP Recorded" and "Cholesterol/LDL" each appear once under CHD and once
            ' under Diabetic. A name alone therefore does not identify a measure; MeasureType
            ' does.
            .Name = "CHD Register"
            ' Description is display text only and takes no part in either query. Changing a
            ' threshold or window in the SQL leaves this text unchanged, so the two have to be
            ' kept in step by hand.
            .Description = "The number of people within the clinical database that are coded with a diagnosis matching the CHD definition"
            ' Every query starts from the same register clause. The patient must be active ('1'),
            ' and a null PATIENT_EXCLUDE_CLIN_SEARCH is treated the same as '0' (not excluded).
            ' The patient must also have at least one MEDICAL_HISTORY row whose MED_CODE matches
            ' the condition list. EXISTS counts a patient once, however many matching history rows
            ' they have.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + "exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' SqlPatientList must select the same patients as Sql, returning names and date of
            ' birth instead of a count. The two strings are built separately, so each condition
            ' has to be kept identical in both.
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' A register total reports a plain count with no denominator, so DisplayPercentage is
            ' False and PercentOf is None. The two register totals are the only entries set this
            ' way. All 24 dependents set DisplayPercentage True and name their register total.
            .DisplayPercentage = False
            .PercentOf = MeasureType.None
        End With
        ' The register total goes into both lists. Dependent measures added after it go into _List
        ' only.
        _List.Add(MDef)
        ' Groups receives the same MDef reference that was just added to _List. The next block
        ' assigns a new object to MDef, which changes only the variable and leaves both list
        ' entries untouched.
        Groups.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.CHD
            ' Dependent measures are subsets of a register total. Register totals are added with
            ' IsDependedent False and are the only entries placed in Groups.
            .IsDependedent = True
            ' CHDBPPercent counts patients who meet the CHD register clause and also the BP
            ' condition appended below. Its query is the register query plus an extra AND, so its
            ' count can never exceed the TotalCHD count taken on the same data. That keeps the
            ' percentage at or below 100.
            .MeasureType = MeasureType.CHDBPPercent
            .Name = "Blood Pressure"
            .Description = "The percentage of people on the CHD Register whose blood pressure has been recorded within the previous 12 months AND whose last recorded blood pressure was less than or equal to 130/80 mm Hg"
            ' Every dependent in Build follows this pattern: the register clause for its group
            ' copied verbatim, then one or more tails that each start with " and". A tail starting
            ' with "or" would not be bound by the register clause, because AND binds before OR,
            ' and it would count patients outside the register.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + "exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' The "yyyy\/MM\/dd" pattern escapes the slash, so the cutoff is always written with
            ' '/' whatever the current culture's date separator is. The comparison is ">=", so a
            ' reading dated exactly one year before the build day still counts. DateAdd with a
            ' year of -1 from 29 February gives 28 February of the previous year.
            .Sql &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and SYSTOLIC <= 130 and DIASTOLIC <= 80 and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            ' Every list query selects PATIENT_LNAME, PATIENT_FNAME and PATIENT_DOB in that order,
            ' including the one derived by Replace at the end of Build. Code that reads the
            ' columns by position can rely on that order for all measures.
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' The BP test requires SYSTOLIC <= 130 and DIASTOLIC <= 80 on the same VW_LAST_BP row.
            ' A reading of 130/80 counts, while 131/80 or 130/81 does not. If either value is null
            ' the comparison is not true and the row does not count.
            .SqlPatientList &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and SYSTOLIC <= 130 and DIASTOLIC <= 80 and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .DisplayPercentage = True
            ' This percentage is computed against the TotalCHD register count. The register
            ' measure has to exist in _List for the denominator to be found.
            .PercentOf = MeasureType.TotalCHD
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.CHD
            .IsDependedent = True
            ' BP Recorded drops the value tests and keeps only the date, so every patient counted
            ' by CHDBPPercent also meets this condition. The BP Recorded count is therefore at
            ' least the Blood Pressure count. For example, a last reading of 150/95 inside the
            ' window counts here but not there.
            .MeasureType = MeasureType.CHDBPRecordedPercent
            .Name = "BP Recorded"
            .Description = "The percentage of people on the CHD Register with a last recorded blood pressure within the previous 12 months"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' This only checks that the last blood pressure falls inside the one-year window. The
            ' reading values are not tested.
            .Sql &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            ' DateAdd(DateInterval.Year, -1, Today) keeps the day and month and moves the year
            ' back by one. The format then writes a four-digit year, a two-digit month and a
            ' two-digit day, so a build on 5 June gives a cutoff ending in /06/05, one year
            ' earlier.
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' The patient-list tail is the same one-year VW_LAST_BP condition as the count tail,
            ' so the listed patients are exactly the counted ones.
            .SqlPatientList &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalCHD
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.CHD
            .IsDependedent = True
            .MeasureType = MeasureType.CHDCholLDL
            .Name = "Cholesterol/LDL"
            .Description = "The percentage of people on the CHD Register whose total cholesterol or Low Density Lipid (LDL) result has been recorded within the previous 12 months AND where the last recorded result was less than or equal to 2.0 mmol/L for LDL OR WHERE LDL is not recorded, less than 4mmol/L for total cholesterol within previous 12 months."
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' The parentheses here are split across several appends. This line opens the outer
            ' "and (" group, the "or (" two appends down opens an inner group, and the two " )"
            ' appends close the inner group and then the outer one. The resulting logic is LDL <= 2
            ' OR (cholesterol < 4 AND no LDL in the window). Reordering or dropping one of these
            ' appends changes the AND/OR precedence, or leaves the query unbalanced.
            .Sql &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 2)"
            ' The LDL branch uses an inclusive limit and the cholesterol branch a strict one. A
            ' last LDL of exactly 2 in the window counts, while a last cholesterol of exactly 4
            ' with no LDL in the window does not. LDL and cholesterol rows are told apart only by
            ' the PAT_MEA_GPCODE text 'LDL' and 'CHOLESTROL', which must match the stored values
            ' exactly as written here.
            .Sql &= " or (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'CHOLESTROL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 < 4)"
            ' Only LDL rows dated inside the one-year window block the cholesterol fallback. An
            ' LDL older than the cutoff does not. For example, LDL 2.5 this year with cholesterol
            ' 3.5 is not counted, while cholesterol 3.9 with no LDL this year is counted.
            .Sql &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1')"
            ' This closes the inner cholesterol-without-LDL group.
            .Sql &= " )"
            ' This closes the outer group opened by "and (exists" for LDL.
            .Sql &= " )"
            ' The "where" here is followed by two spaces. SQL treats a run of whitespace the same
            ' as a single space, so this does not change which patients match.
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where  PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + "exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.CHD) + ") "
            ' The patient list repeats the same grouped LDL/cholesterol logic, so it lists exactly
            ' the patients the count query counts. Any change must be made in both strings.
            .SqlPatientList &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 2)"
            .SqlPatientList &= " or (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'CHOLESTROL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 < 4)"
            .SqlPatientList &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1')"
            .SqlPatientList &= " )"
            .SqlPatientList &= " )"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalCHD
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            ' TotalDiabetic is the second and last register total. All 21 Diabetic entries that
            ' follow name it in PercentOf, so it has to stay in _List for any of their percentages
            ' to have a denominator.
            .IsDependedent = False
            .MeasureType = MeasureType.TotalDiabetic
            .Name = "Diabetic Register"
            .Description = "The number of people within the clinical database that are coded with a diagnosis matching the Diabetes definition"
            ' The Diabetic register uses the same clause as CHD, with the DIABETIC condition list
            ' in place of CHD. A patient coded under both lists is on both registers and is
            ' counted in both totals.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .DisplayPercentage = False
            .PercentOf = MeasureType.None
        End With
        ' As with CHD, the Diabetic register total is shared between _List and Groups.
        _List.Add(MDef)
        Groups.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DIAHbA1C_7
            .Name = "HBA1C < 7"
            .Description = "The percentage of people on the Diabetes Register whose HbA1c has been recorded within the previous 12 months AND whose last recorded HbA1C result was: <= 7.0"
            ' The four HbA1c band measures share the register clause and differ only in the
            ' PAT_MEA_NUM1 bounds of their tail. Their PercentOf is TotalDiabetic, so each band's
            ' percentage is its share of the whole register, not of the patients who have a
            ' reading.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The HbA1c measures split patients into bands at 7, 8 and 10: <= 7, > 7 and <= 8, > 8
            ' and <= 10, and > 10. The bands do not overlap. For example, 7.0 falls in the first
            ' band, 8.0 in the second and 10.0 in the third. Only the row flagged
            ' PAT_MEA_LAST_MEASURE = '1', dated within the window, is tested.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 7)"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The band tail is repeated in the patient list with the same bounds. Moving a
            ' boundary means changing it in both strings of this block and in the neighbouring
            ' band; otherwise a value could land in two bands or in none.
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 7)"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)


        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DIAHbA1C_7_8
            .Name = "HBA1C > 7 <= 8"
            .Description = "The percentage of people on the Diabetes Register whose HbA1c has been recorded within the previous 12 months AND whose last recorded HbA1C result was: > 7.0 <= 8"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Both bounds are needed here. Dropping "> 7" would also count patients already in the
            ' <= 7 band.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 > 7 and PAT_MEA_NUM1 <= 8)"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 > 7 and PAT_MEA_NUM1 <= 8)"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DIAHbA1C_8_10
            .Name = "HBA1C > 8 <= 10"
            .Description = "The percentage of people on the Diabetes Register whose HbA1c has been recorded within the previous 12 months AND whose last recorded HbA1C result was: > 8.0 <= 10"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The lower bound is strict and the upper bound inclusive, matching the neighbouring
            ' bands so that no value falls in two bands.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 > 8 and PAT_MEA_NUM1 <= 10)"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 > 8 and PAT_MEA_NUM1 <= 10)"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DIAHbA1C_10
            .Name = "HBA1C > 10"
            .Description = "The percentage of people on the Diabetes Register whose HbA1c has been recorded within the previous 12 months AND whose last recorded HbA1C result was: > 10"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' There is no upper bound, so any last HbA1c above 10 within the window counts.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 > 10)"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' As in the other bands, PAT_MEA_NUM1 is compared as a number. A null value fails
            ' every band's test, so a patient whose flagged row has no value is in none of the
            ' four bands.
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 > 10)"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DIAHbA1C_NONE
            .Name = "HBA1C Not Recorded"
            .Description = "The percentage of people on the Diabetes Register whose HbA1c has not been recorded within the previous 12 months "
            ' This is the only HbA1c measure built with NOT EXISTS. A register patient with no
            ' patient_measurements rows at all is counted here, while the four band measures
            ' cannot count such a patient.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' This counts register patients with no HbA1c row at all dated inside the window.
            ' Unlike the banded measures, it does not look at the last-measure flag or the result
            ' value.
            .Sql &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                + " and PAT_MEA_GPCODE = 'HBA1C')"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' A patient whose in-window HbA1c rows carry no last-measure flag is left out of this
            ' measure, because a row exists, and out of the four bands, because none is flagged.
            ' The band counts and this count therefore need not add up to the register total.
            .SqlPatientList &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                + " and PAT_MEA_GPCODE = 'HBA1C')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            ' DIACholLDL repeats the CHD lipid logic with the Diabetic register clause. The two
            ' blocks differ only in the condition list and Group. A change to the lipid rule
            ' therefore has to be made in both, and also in DiaKeyMeasure, which repeats the rule
            ' a third time.
            .MeasureType = MeasureType.DIACholLDL
            .Name = "Cholesterol/LDL"
            .Description = "The percentage of people on the Diabetic Register whose total cholesterol or Low Density Lipid (LDL) result has been recorded within the previous 12 months AND where the last recorded result was less than or equal to 2.0 mmol/L for LDL OR WHERE LDL is not recorded, less than 4mmol/L for total cholesterol within previous 12 months."
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' This uses the same LDL-or-cholesterol grouping as the CHD measure. Here too the two
            ' trailing " )" appends close the inner and then the outer group.
            .Sql &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 2)"
            .Sql &= " or (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'CHOLESTROL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 < 4)"
            .Sql &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1')"
            .Sql &= " )"
            .Sql &= " )"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The patient-list copy repeats all five appends of the count query in the same order,
            ' including both closing parentheses. Leaving one out of either string makes the list
            ' and the count disagree or leaves the query unbalanced.
            .SqlPatientList &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 2)"
            .SqlPatientList &= " or (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'CHOLESTROL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 < 4)"
            .SqlPatientList &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1')"
            .SqlPatientList &= " )"
            .SqlPatientList &= " )"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaCholRecorded
            .Name = "Cholesterol Recorded"
            .Description = "The percentage of people on the Diabetes Register with last recorded LDL or total cholesterol within the previous 12 months"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Either an LDL or a cholesterol row dated within the window is enough. The value and
            ' the last-measure flag are not checked.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and (PAT_MEA_GPCODE = 'LDL' or  PAT_MEA_GPCODE = 'CHOLESTROL'))"

            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' In both queries the parentheses around the two PAT_MEA_GPCODE tests are needed.
            ' Without them AND binds first, and a CHOLESTROL row of any patient, at any date,
            ' would make the EXISTS true for every register patient.
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and (PAT_MEA_GPCODE = 'LDL' or  PAT_MEA_GPCODE = 'CHOLESTROL'))"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            ' DiaBloodPressure uses the same one-year VW_LAST_BP test as the CHD Blood Pressure
            ' measure, applied to the Diabetic register instead.
            .MeasureType = MeasureType.DiaBloodPressure
            .Name = "Blood Pressure"
            .Description = "The percentage of people on the Diabetes Register whose blood pressure has been recorded within the previous 12 months AND whose last recorded blood pressure was less than or equal to 130/80 mm Hg"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .Sql &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and SYSTOLIC <= 130 and DIASTOLIC <= 80 and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .SqlPatientList &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and SYSTOLIC <= 130 and DIASTOLIC <= 80 and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaBPRecorded
            .Name = "BP Recorded"
            .Description = "The percentage of people on the Diabetes Register with a last recorded blood pressure within the previous 12 months"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' As in the CHD BP Recorded measure, only VDATE is tested. Every patient counted by
            ' DiaBloodPressure is therefore counted here too.
            .Sql &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .SqlPatientList &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and VDATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaAnnualCycle
            .Name = "Diabetes Annual Cycle of Care"
            .Description = "The percentage of annual cycle of care elements recorded for people on the Diabetes Register"
            ' The annual-cycle measure counts patients, not elements. A patient with one
            ' qualifying service code in the window counts the same as a patient with all three.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' This counts a patient once if any bill dated within the window carries at least one
            ' of the three listed service codes. SERVICE_BILL_ITEM and BILL are joined on BILL_ID,
            ' and the bill is tied to the patient through BILL_PATIENT_ID.
            .Sql &= " and exists (select SERVICE_BILL_ITEM.BILL_ID from SERVICE_BILL_ITEM, " _
                + "BILL where patient.patient_id = BILL.BILL_PATIENT_ID and SERVICE_BILL_ITEM.BILL_ID = BILL.BILL_ID and BILL_ITEM_SERVICE_CODE in ('2517','2521', " _
                + "'2525') and BILL.BILL_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The date tested is BILL.BILL_DATE on the bill header, not any date on the
            ' SERVICE_BILL_ITEM row. The service codes are compared as quoted text, so
            ' BILL_ITEM_SERVICE_CODE must hold exactly these strings. The extra space before the
            ' closing parenthesis makes no difference to the result.
            .SqlPatientList &= " and exists (select SERVICE_BILL_ITEM.BILL_ID from SERVICE_BILL_ITEM, " _
                + "BILL where patient.patient_id = BILL.BILL_PATIENT_ID and SERVICE_BILL_ITEM.BILL_ID = BILL.BILL_ID and BILL_ITEM_SERVICE_CODE in ('2517','2521', " _
                + "'2525') and BILL.BILL_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' )"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaACReGFR
            .Name = "ACR & eGFR"
            .Description = "The percentage of people on the Diabetes Register who have had an Estimated Glomerular Filtration Rate (eGFR) within previous 12 months AND urinary ACR OR other urinary Micro albumin test result recorded within the previous 12 months"
            ' ACR & eGFR uses two separate observation conditions, each with its own EXISTS. The
            ' two results can therefore come from different requests or different dates within the
            ' window, as long as each falls on or after the cutoff.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Observation results are linked to the patient through their request row
            ' (PD_PORQ_ID), since the patient id is read from PD_PATIENT_OBSERVATION_REQUEST. This
            ' first identifier is required on its own within the window.
            .Sql &= " and exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '33914-3' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            ' The second requirement is met by either of the two listed identifiers, or by a
            ' result whose text starts with 'MICROALBUMIN', within the window. It is ANDed with
            ' the requirement above.
            .Sql &= " and (exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  (PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '14959-1' or PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '32294-1') and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            ' The LIKE pattern ends in %, so it matches any text that begins with MICROALBUMIN,
            ' including the bare word. Whether lower-case text also matches depends on the
            ' database's collation.
            .Sql &= " or exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN_TEXT like 'MICROALBUMIN%' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            ' This closes the "and (" group, so the OR stays confined to the two alternatives of
            ' the second requirement.
            .Sql &= ")"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The patient list repeats both requirements: the first identifier on its own, then
            ' the grouped alternatives. A patient who meets only one of them, for example only
            ' '33914-3' within the window, is neither counted nor listed.
            .SqlPatientList &= " and exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '33914-3' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .SqlPatientList &= " and (exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  (PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '14959-1' or PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '32294-1') and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .SqlPatientList &= " or exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN_TEXT like 'MICROALBUMIN%' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            ' This closes the same grouping in the patient-list copy.
            .SqlPatientList &= ")"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaInfluenza
            .Name = "Influenza Vaccine"
            .Description = "The percentage of people on the Diabetes Register who are recorded as receiving an Influenza vaccine within the previous 12 months"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The vaccine name list from ListNameFromEnum is pasted after PVCP_VM_NAME. Only
            ' completions dated within the window count.
            .Sql &= " and exists (select PATIENT_VACC_CARE_PLAN.PVCP_ID from PATIENT_VACC_CARE_PLAN where patient.patient_id = " _
                & "PATIENT_VACC_CARE_PLAN.PATIENT_ID and PVCP_VM_NAME " & ListNameFromEnum(CondListNames.INFLUENZA_VACCINE) _
                & " and PVCP_DATE_COMPLETED >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' A care-plan row whose PVCP_DATE_COMPLETED is null fails the date comparison and is
            ' not counted. A completion dated exactly on the cutoff counts, because the test is
            ' >=.
            .SqlPatientList &= " and exists (select PATIENT_VACC_CARE_PLAN.PVCP_ID from PATIENT_VACC_CARE_PLAN where patient.patient_id = " _
                & "PATIENT_VACC_CARE_PLAN.PATIENT_ID and PVCP_VM_NAME " & ListNameFromEnum(CondListNames.INFLUENZA_VACCINE) _
                & " and PVCP_DATE_COMPLETED >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaPneumococcal
            .Name = "Pneumococcal Vaccine"
            .Description = "The percentage of people on the Diabetes Register who are recorded as receiving a Pneumococcal vaccine "
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' This measure has no date condition, so a pneumococcal completion recorded at any
            ' time counts.
            .Sql &= " and exists (select PATIENT_VACC_CARE_PLAN.PVCP_ID from PATIENT_VACC_CARE_PLAN where patient.patient_id = " _
                & "PATIENT_VACC_CARE_PLAN.PATIENT_ID and PVCP_VM_NAME " & ListNameFromEnum(CondListNames.PNEUMOCOCCAL_VACCINE) & " )"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Only the vaccine name is tested. A matching care-plan row counts even when
            ' PVCP_DATE_COMPLETED is null, which differs from the influenza measure above.
            .SqlPatientList &= " and exists (select PATIENT_VACC_CARE_PLAN.PVCP_ID from PATIENT_VACC_CARE_PLAN where patient.patient_id = " _
                & "PATIENT_VACC_CARE_PLAN.PATIENT_ID and PVCP_VM_NAME " & ListNameFromEnum(CondListNames.PNEUMOCOCCAL_VACCINE) & " )"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaWCRecommended
            .Name = "Waist Circumference"
            .Description = "The percentage of people on the Diabetes Register with last recorded waist circumference less than or equal to the recommended circumference "
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The waist thresholds come from My.Settings and are inserted as text. They must
            ' therefore render as plain SQL numbers. The outer patient row's PATIENT_SEX picks the
            ' threshold, so a patient whose sex is neither 'M' nor 'F' is never counted. There is
            ' no date window, only the last-measure flag.
            .Sql &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and patient.PATIENT_SEX = 'M' and PAT_MEA_GPCODE = 'WAIST' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= " & My.Settings.REC_WAIST_CIR_MALE & ")"
            ' Each branch tests the outer patient's PATIENT_SEX inside its subquery, so for a
            ' given patient at most one branch can be true. A male is compared only with the male
            ' threshold. A value equal to the threshold counts, because the test is <=.
            .Sql &= " or exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and patient.PATIENT_SEX = 'F' and PAT_MEA_GPCODE = 'WAIST' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= " & My.Settings.REC_WAIST_CIR_FEMALE & ")"
            ' This closes the "and (" group so the male and female alternatives are ORed together
            ' before being ANDed with the register clause.
            .Sql &= ")"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .SqlPatientList &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and patient.PATIENT_SEX = 'M' and PAT_MEA_GPCODE = 'WAIST' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= " & My.Settings.REC_WAIST_CIR_MALE & ")"
            ' This line joins its literals with & where the matching count line uses +. With
            ' String operands both give the same text, so the list and count queries still match.
            .SqlPatientList &= " or exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                & "where patient.patient_id = patient_measurements.PATIENT_ID and patient.PATIENT_SEX = 'F' and PAT_MEA_GPCODE = 'WAIST' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= " & My.Settings.REC_WAIST_CIR_FEMALE & ")"
            .SqlPatientList &= ")"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaWCRecorded
            .Name = "Waist Circumference Recorded"
            .Description = "The percentage of people on the Diabetes Register who have had a waist circumference recorded"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Any WAIST row at any date counts as recorded. The last-measure flag and the value
            ' are not checked.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_GPCODE = 'WAIST' )"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Every patient counted by DiaWCRecommended has a WAIST row, so that patient is
            ' counted here too. The reverse does not hold: a patient whose sex is neither 'M' nor
            ' 'F' can be counted here but never by the recommended measure.
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_GPCODE = 'WAIST')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaBMI
            .Name = "BMI"
            .Description = "The percentage of people on the Diabetes Register with a recorded BMI of less than or equal to 25 "
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Only the row flagged as last measure is compared, with no date limit. A BMI of
            ' exactly 25 counts.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_GPCODE = 'BMI' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 25)"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' A last BMI of 25 counts and 25.1 does not. A BMI row that is not flagged as last
            ' measure is ignored, however low its value.
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_GPCODE = 'BMI' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 25)"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaBMIRecorded
            .Name = "BMI recorded"
            .Description = "The percentage of people on the Diabetes Register where the constituent elements of a BMI, or the BMI are recorded"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' This matches any row coded 'BMI', at any date, whatever its value.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_GPCODE = 'BMI' )"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' Every patient counted by DiaBMI also matches this condition, so this count is always
            ' at least the DiaBMI count on the same data.
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_GPCODE = 'BMI')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaNonExSmoker
            .Name = "Smoking Status"
            .Description = "The percentage of people on the Diabetes Register whose recorded smoking status indicates they are Never Smoked or Ex Smoker"
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' The habit text must equal 'NEVER SMOKED' or 'EX-SMOKER' exactly. Any other spelling
            ' or case is not counted.
            .Sql &= " and exists (select PATIENT_S_A_HABIT.PATIENT_ID from PATIENT_S_A_HABIT " _
                + "where patient.patient_id = PATIENT_S_A_HABIT.PATIENT_ID and (PATIENT_SMOKING_HABIT = 'NEVER SMOKED'" _
                + " or PATIENT_SMOKING_HABIT = 'EX-SMOKER') )"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' EXISTS looks at every PATIENT_S_A_HABIT row of the patient, not only the latest one.
            ' A patient with one 'SMOKER' row and one 'EX-SMOKER' row is therefore counted.
            .SqlPatientList &= " and exists (select PATIENT_S_A_HABIT.PATIENT_ID from PATIENT_S_A_HABIT " _
                + "where patient.patient_id = PATIENT_S_A_HABIT.PATIENT_ID and (PATIENT_SMOKING_HABIT = 'NEVER SMOKED'" _
                + " or PATIENT_SMOKING_HABIT = 'EX-SMOKER') )"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaSmokAssessment
            .Name = "Smoking Status Accessment"
            .Description = "The percentage of people on the Diabetes Register whose smoking status is recorded as Current Smoker OR Ex Smoker AND who have had their smoking status assessed within the previous 12 months "
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' This requires a habit of 'SMOKER' or 'EX-SMOKER' together with
            ' PATIENT_ALCOHOL_ASSESSMENT_DT on or after the one-year cutoff. A null date fails the
            ' comparison, so that patient is not counted.
            .Sql &= " and exists (select PATIENT_S_A_HABIT.PATIENT_ID from PATIENT_S_A_HABIT " _
                + "where patient.patient_id = PATIENT_S_A_HABIT.PATIENT_ID and (PATIENT_SMOKING_HABIT = 'SMOKER'" _
                + " or PATIENT_SMOKING_HABIT = 'EX-SMOKER') and PATIENT_S_A_HABIT.PATIENT_ALCOHOL_ASSESSMENT_DT " _
                + " >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' A 'NEVER SMOKED' habit does not qualify here, although it does for DiaNonExSmoker. A
            ' patient with an 'EX-SMOKER' row whose assessment date falls in the window can be
            ' counted by both measures.
            .SqlPatientList &= " and exists (select PATIENT_S_A_HABIT.PATIENT_ID from PATIENT_S_A_HABIT " _
                + "where patient.patient_id = PATIENT_S_A_HABIT.PATIENT_ID and (PATIENT_SMOKING_HABIT = 'SMOKER'" _
                + " or PATIENT_SMOKING_HABIT = 'EX-SMOKER') and PATIENT_S_A_HABIT.PATIENT_ALCOHOL_ASSESSMENT_DT " _
                + " >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "')"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)

        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaKeyMeasure
            .Name = "Diabetes Key Measurables"
            .Description = "The percentage of people on the Diabetes Register who have ALL key measurables recorded within the required timeframe AND whose recordings are ALL within the recommended targets"
            ' DiaKeyMeasure is built from copies of conditions used by five other measures: the
            ' HbA1c <= 7 band, DIACholLDL, DiaBloodPressure with a shorter window, DiaACReGFR and
            ' DiaNonExSmoker. Six months lies inside one year, so a patient counted here meets all
            ' five. Its count can therefore be no larger than the smallest of those five counts.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' A patient counts only when every appended EXISTS holds together: HbA1c <= 7, the
            ' LDL/cholesterol target, BP <= 130/80 within six months, both observation groups, and
            ' a never or ex smoking habit. Failing any one part excludes the patient.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 7)"
            ' This lipid group uses the same two-level LDL-or-cholesterol grouping as DIACholLDL
            ' and is closed by the two " )" appends that follow. The whole group is ANDed with the
            ' HbA1c condition above and with every condition below.
            .Sql &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 2)"
            .Sql &= " or (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'CHOLESTROL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 < 4)"
            .Sql &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1')"
            .Sql &= " )"
            .Sql &= " )"
            ' The blood pressure part of the key-measurables check uses a six-month window
            ' (DateInterval.Month, -6). Every other part of this measure looks back one year.
            .Sql &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and SYSTOLIC <= 130 and DIASTOLIC <= 80 and VDATE >= '" & DateAdd(DateInterval.Month, -6, Today).ToString("yyyy\/MM\/dd") & "')"
            ' The observation requirements repeat those of DiaACReGFR: the first identifier on its
            ' own, then the grouped alternatives, closed by the single ")" append.
            .Sql &= " and exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '33914-3' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .Sql &= " and (exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  (PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '14959-1' or PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '32294-1') and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .Sql &= " or exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN_TEXT like 'MICROALBUMIN%' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .Sql &= ")"
            ' The smoking part repeats DiaNonExSmoker, with no date limit on the habit row.
            .Sql &= " and exists (select PATIENT_S_A_HABIT.PATIENT_ID from PATIENT_S_A_HABIT " _
                + "where patient.patient_id = PATIENT_S_A_HABIT.PATIENT_ID and (PATIENT_SMOKING_HABIT = 'NEVER SMOKED'" _
                + " or PATIENT_SMOKING_HABIT = 'EX-SMOKER') )"
            ' Unlike DiaKeyMeasureRecorded, this list query is written out by hand rather than
            ' derived from .Sql. Each append below therefore has to stay identical to its
            ' counterpart in the count query.
            .SqlPatientList = "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            .SqlPatientList &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'HBA1C' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 7)"
            .SqlPatientList &= " and (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 <= 2)"
            .SqlPatientList &= " or (exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'CHOLESTROL' and PAT_MEA_LAST_MEASURE = '1' and PAT_MEA_NUM1 < 4)"
            .SqlPatientList &= " and not exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' and PAT_MEA_GPCODE = 'LDL' and PAT_MEA_LAST_MEASURE = '1')"
            .SqlPatientList &= " )"
            .SqlPatientList &= " )"
            ' The six-month BP window is repeated here. A reading taken seven months before the
            ' build day passes the one-year windows elsewhere in Build but fails this test. When
            ' the day does not exist six months back, DateAdd uses the last day of that month, so
            ' a build on 31 August compares against the last day of February.
            .SqlPatientList &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                + "VW_LAST_BP.PATIENT_ID and SYSTOLIC <= 130 and DIASTOLIC <= 80 and VDATE >= '" & DateAdd(DateInterval.Month, -6, Today).ToString("yyyy\/MM\/dd") & "')"
            .SqlPatientList &= " and exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '33914-3' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .SqlPatientList &= " and (exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  (PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '14959-1' or PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '32294-1') and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .SqlPatientList &= " or exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                & "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN_TEXT like 'MICROALBUMIN%' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                & "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .SqlPatientList &= ")"
            .SqlPatientList &= " and exists (select PATIENT_S_A_HABIT.PATIENT_ID from PATIENT_S_A_HABIT " _
                + "where patient.patient_id = PATIENT_S_A_HABIT.PATIENT_ID and (PATIENT_SMOKING_HABIT = 'NEVER SMOKED'" _
                + " or PATIENT_SMOKING_HABIT = 'EX-SMOKER') )"
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)


        MDef = New MeasureDefinition
        With MDef
            .Display = True
            .Group = MeasureGroup.Diabetic
            .IsDependedent = True
            .MeasureType = MeasureType.DiaKeyMeasureRecorded
            .Name = "Diabetes Key Measurables Recorded"
            .Description = "The percentage of people on the Diabetes Register who have ALL key measurables recorded within the required timeframe: "
            ' This base must begin with exactly "select count(*) from patient", because the
            ' patient list is later made by replacing that text. String.Replace is case-sensitive
            ' and matches spacing exactly, so changing either here would leave the count select
            ' inside the list query. No subquery in this measure contains that text, so only the
            ' leading select is swapped.
            .Sql = "select count(*) from patient where PATIENT_ACTIVE = '1' and " _
                + "(PATIENT_EXCLUDE_CLIN_SEARCH is null or PATIENT_EXCLUDE_CLIN_SEARCH = '0') and " _
                + " exists (select MEDICAL_HISTORY.PATIENT_ID from MEDICAL_HISTORY " _
                + "where PATIENT.PATIENT_ID = MEDICAL_HISTORY.PATIENT_ID " _
                + "and MED_CODE " + ListNameFromEnum(CondListNames.DIABETIC) + ") "
            ' These conditions only require that a reading exists in the window. Values are not
            ' compared against any target, and the HbA1c and lipid checks are not limited to the
            ' row flagged as last measure.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                    + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                    + " and PAT_MEA_GPCODE = 'HBA1C')"
            ' The lipid condition accepts either an LDL or a CHOLESTROL row in the window. The
            ' parentheses around the two codes keep the OR inside the date and patient tests.
            .Sql &= " and exists (select patient_measurements.PATIENT_ID from patient_measurements " _
                    + "where patient.patient_id = patient_measurements.PATIENT_ID and PAT_MEA_DATE >=  '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "'" _
                    + " and (PAT_MEA_GPCODE = 'LDL' or  PAT_MEA_GPCODE = 'CHOLESTROL'))"
            ' As with the key measure above, blood pressure only counts toward "recorded" if its
            ' date falls within the last six months.
            .Sql &= " and exists (select VW_LAST_BP.PATIENT_ID from VW_LAST_BP where patient.patient_id = " _
                    + "VW_LAST_BP.PATIENT_ID and VDATE >= '" & DateAdd(DateInterval.Month, -6, Today).ToString("yyyy\/MM\/dd") & "')"
            ' The observation requirements here mirror DiaACReGFR, with + joining the literals
            ' instead of &. For String operands both give the same text.
            .Sql &= " and exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                + "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '33914-3' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                + "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .Sql &= " and (exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                + "where  (PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '14959-1' or PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN = '32294-1') and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                + "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .Sql &= " or exists (select PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID from PD_PATIENT_OBSERVATION_RESULT,PD_PATIENT_OBSERVATION_REQUEST " _
                + "where  PD_PATIENT_OBSERVATION_RESULT.PATIENT_OR_OBX_OBS_IDEN_TEXT like 'MICROALBUMIN%' and PATIENT_OBS_DATE >= '" & DateAdd(DateInterval.Year, -1, Today).ToString("yyyy\/MM\/dd") & "' " _
                + "and PD_PATIENT_OBSERVATION_RESULT.PD_PORQ_ID =   PD_PATIENT_OBSERVATION_REQUEST.PD_PORQ_ID and  PATIENT.PATIENT_ID =  PD_PATIENT_OBSERVATION_REQUEST.PATIENT_ID)"
            .Sql &= ")"
            ' Any non-null, non-empty smoking habit counts as recorded here, whatever its value.
            .Sql &= " and exists (select PATIENT_S_A_HABIT.PATIENT_ID from PATIENT_S_A_HABIT " _
                + "where patient.patient_id = PATIENT_S_A_HABIT.PATIENT_ID and (PATIENT_SMOKING_HABIT is not null and PATIENT_SMOKING_HABIT <> '') )"
            ' The list takes the count's own conditions, so that it lists exactly the patients counted.
            .SqlPatientList = .Sql.Replace("select count(*) from patient", "select PATIENT_LNAME,PATIENT_FNAME,PATIENT_DOB from patient")
            ' The list was derived from .Sql on the line above. A condition added to .Sql after
            ' that line would reach the count query but not the list, so new conditions belong
            ' before the Replace.
            .DisplayPercentage = True
            .PercentOf = MeasureType.TotalDiabetic
        End With
        _List.Add(MDef)
    End Sub
    ''' <summary>
    ''' This reads SqlName from the CodedValueAttribute on the enum member. The result is
    ''' concatenated straight into the measure SQL, so it must be a valid condition tail.
    ''' </summary>
    Public Shared Function ListNameFromEnum(ByVal e As CondListNames) As String
        ' The lambda selects SqlName from the CodedValueAttribute attached to e. The returned text
        ' follows a column name such as MED_CODE or PVCP_VM_NAME directly, so it has to supply its
        ' own operator and values.
        Return e.GetAttributeValue(Function(a As CodedValueAttribute) a.SqlName)
    End Function
    ''' <summary>
    ''' This overload does the same lookup for PrescriptionList members.
    ''' </summary>
    Public Shared Function ListNameFromEnum(ByVal e As PrescriptionList) As String
        ' The two overloads differ only in parameter type. VB chooses between them by the enum
        ' type of the argument, so CondListNames and PrescriptionList members each reach the same
        ' attribute lookup.
        Return e.GetAttributeValue(Function(a As CodedValueAttribute) a.SqlName)
    End Function
    ''' <summary>
    ''' This returns the Name of the first measure whose MeasureType equals id. It has no declared
    ''' return type, so callers receive the string as Object.
    ''' </summary>
    Public Shared Function MeasureNameFromID(ByVal id As Integer)
        Dim s As String = ""
        ' Before Build has run, this returns an empty string instead of failing.
        If _List Is Nothing Then
            Return ""
        End If
        ' The list is searched in the order Build added the measures. If two entries shared a
        ' MeasureType, the earlier one would win.
        For Each m As MeasureDefinition In _List
            ' Comparing the enum field with an Integer goes through the enum's underlying numeric
            ' value, so callers pass the integer value of a MeasureType member. For example, after
            ' Build, passing CInt(MeasureType.DIAHbA1C_NONE) returns "HBA1C Not Recorded".
            If m.MeasureType = id Then
                s = m.Name
                ' Exit For stops at the first match. Since Build gives each MeasureType to a
                ' single entry, stopping early skips no other match in a list built by Build.
                Exit For
            End If
        Next
        ' An id with no matching measure also gives an empty string.
        Return s
    End Function
End Class

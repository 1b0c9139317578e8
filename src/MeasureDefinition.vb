''' <summary>
''' One measure: a count query and a patient-list query over the same patients, and how the
''' count is shown.
''' </summary>
Public Class MeasureDefinition
    Property Display() As Boolean
    Property Group() As MeasureGroup
    ''' <summary>
    ''' True for a measure that is a subset of its group's register total.
    ''' </summary>
    Property IsDependedent() As Boolean
    Property MeasureType() As MeasureType
    Property Name() As String
    Property Description() As String
    Property Sql() As String
    Property SqlPatientList() As String
    Property DisplayPercentage() As Boolean
    ''' <summary>
    ''' The measure whose count is the denominator of this one's percentage.
    ''' </summary>
    Property PercentOf() As MeasureType
End Class

Public Enum MeasureGroup
    CHD
    Diabetic
End Enum

''' <summary>
''' The measure ids, in the order Build adds the measures. MeasureNameFromID compares them with
''' an Integer id.
''' </summary>
Public Enum MeasureType
    None
    TotalCHD
    CHDBPPercent
    CHDBPRecordedPercent
    CHDCholLDL
    TotalDiabetic
    DIAHbA1C_7
    DIAHbA1C_7_8
    DIAHbA1C_8_10
    DIAHbA1C_10
    DIAHbA1C_NONE
    DIACholLDL
    DiaCholRecorded
    DiaBloodPressure
    DiaBPRecorded
    DiaAnnualCycle
    DiaACReGFR
    DiaInfluenza
    DiaPneumococcal
    DiaWCRecommended
    DiaWCRecorded
    DiaBMI
    DiaBMIRecorded
    DiaNonExSmoker
    DiaSmokAssessment
    DiaKeyMeasure
    DiaKeyMeasureRecorded
End Enum

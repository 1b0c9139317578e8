''' <summary>
''' The condition lists. Each SqlName is a placeholder that Build pastes after MED_CODE or
''' PVCP_VM_NAME, and that CondListProcessor.ProcessAllConditions replaces with the list itself.
''' Each is a valid condition tail on its own, and none contains another.
''' </summary>
Public Enum CondListNames
    <CodedValue(SqlName:="in ('#CHD#')")> CHD
    <CodedValue(SqlName:="in ('#DIABETIC#')")> DIABETIC
    <CodedValue(SqlName:="in ('#INFLUENZA_VACCINE#')")> INFLUENZA_VACCINE
    <CodedValue(SqlName:="in ('#PNEUMOCOCCAL_VACCINE#')")> PNEUMOCOCCAL_VACCINE
End Enum

''' <summary>
''' The prescription lists, read the same way as CondListNames.
''' </summary>
Public Enum PrescriptionList
    <CodedValue(SqlName:="in ('#PRESCRIPTION#')")> PRESCRIPTION
End Enum

''' <summary>
''' Holds named code lists and expands list placeholders in a text.
''' CondListProcessor.ProcessAllConditions gets the placeholder name for each of four CondListNames
''' values from BuildMeasureDefinitions.ListNameFromEnum and replaces every occurrence with that
''' list's text. CHD gets a fixed LIKE pattern, and the diabetic, influenza vaccine and pneumococcal
''' vaccine lists come from application settings. CondLists, CondList and CondListItem have no
''' behaviour of their own.
''' </summary>
Public Class CondLists
    Public _items As New List(Of CondList)
End Class
''' <summary>
''' Defines a collection of Codes
''' </summary>
''' <remarks>to be expanded when new code lists arise</remarks>
Public Class CondList
    Public Name As String
    Public _items As New List(Of CondListItem)
End Class
Public Class CondListItem
End Class
Public Class CondListProcessor
    ''' <summary>
    ''' Substitutions run in the fixed order CHD, diabetic, influenza, pneumococcal, each on the
    ''' result of the one before. A Nothing input throws at the first Contains call.
    ''' </summary>
    Public Shared Function ProcessAllConditions(ByVal original As String) As String
        If original.Contains(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.CHD)) Then
            original = original.Replace(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.CHD), GetCHDList)
        End If
        If original.Contains(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.DIABETIC)) Then
            original = original.Replace(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.DIABETIC), GetDiabeticList)
        End If
        If original.Contains(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.INFLUENZA_VACCINE)) Then
            original = original.Replace(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.INFLUENZA_VACCINE), GetInfluenzaVaccineList)
        End If
        If original.Contains(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.PNEUMOCOCCAL_VACCINE)) Then
            original = original.Replace(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.PNEUMOCOCCAL_VACCINE), GetPneumococcalVaccineList)
        End If
        Return original
    End Function

    Private Shared Function GetCHDList() As String
        ' The text begins with the operator, so the placeholder must follow the column it tests.
        Return "like 'surg.coroa%'"
    End Function
    Private Shared Function GetDiabeticList() As String
        Return My.Settings.LISTDIABETIC
    End Function

    Private Shared Function GetInfluenzaVaccineList() As String
        Return My.Settings.LISTFLUVAC
    End Function

    Private Shared Function GetPneumococcalVaccineList() As String
        Return My.Settings.LISTPNEUMOCOCALVAC
    End Function
End Class

''' <summary>
''' Checks CondListProcessor.ProcessAllConditions on the count query of built measures; Processed
''' rebuilds the lists and expands the chosen measure's Sql. The tests show the CHD placeholder
''' replaced by a fixed MED_CODE like pattern, the other placeholders replaced by My.Settings values
''' sitting right after MED_CODE or PVCP_VM_NAME, and no '#' left behind. One test points
''' LISTDIABETIC at the pneumococcal placeholder and restores it in Finally, which shows that a
''' placeholder brought in by a setting is still expanded when its own list comes later. Passing
''' Nothing throws NullReferenceException.
''' </summary>
Public Class CondListProcessorTests

    Private Shared Function Processed(type As MeasureType) As String
        BuildMeasureDefinitions.Build()
        Return CondListProcessor.ProcessAllConditions(BuildMeasureDefinitions._List.Single(Function(m) m.MeasureType = type).Sql)
    End Function

    <Fact>
    Public Sub ProcessAllConditions_PutsTheFixedCHDListInPlace()
        Dim sql = Processed(MeasureType.TotalCHD)
        Assert.Contains("MED_CODE like 'surg.coroa%'", sql)
        Assert.DoesNotContain(BuildMeasureDefinitions.ListNameFromEnum(CondListNames.CHD), sql)
    End Sub

    <Fact>
    Public Sub ProcessAllConditions_PutsEachSettingInPlaceOfItsPlaceholder()
        Dim settings = Global.APCCTool.My.MySettings.Default
        Dim influenza = Processed(MeasureType.DiaInfluenza)
        Assert.Contains("MED_CODE " & settings.LISTDIABETIC & ")", influenza)
        Assert.Contains("PVCP_VM_NAME " & settings.LISTFLUVAC & " and", influenza)
        Assert.Contains("PVCP_VM_NAME " & settings.LISTPNEUMOCOCALVAC & " )", Processed(MeasureType.DiaPneumococcal))
        Assert.DoesNotContain("#", influenza)
    End Sub

    <Fact>
    Public Sub ProcessAllConditions_ExpandsALaterPlaceholderHeldByASetting()
        Dim settings = Global.APCCTool.My.MySettings.Default
        Dim diabetic = settings.LISTDIABETIC
        settings.LISTDIABETIC = BuildMeasureDefinitions.ListNameFromEnum(CondListNames.PNEUMOCOCCAL_VACCINE)
        Try
            Assert.Contains("MED_CODE " & settings.LISTPNEUMOCOCALVAC & ")", Processed(MeasureType.TotalDiabetic))
        Finally
            settings.LISTDIABETIC = diabetic
        End Try
    End Sub

    <Fact>
    Public Sub ProcessAllConditions_ThrowsOnNothing()
        Assert.Throws(Of NullReferenceException)(Function() CondListProcessor.ProcessAllConditions(Nothing))
    End Sub
End Class

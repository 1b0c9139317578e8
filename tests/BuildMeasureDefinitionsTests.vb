' The tests share Build's lists and My.Settings, so none of them runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class BuildMeasureDefinitionsTests

    <Fact>
    Public Sub Build_FillsListInOrderAndGroupsWithTheRegisterTotals()
        ' MeasureType's first member, None, is skipped, so _List must hold each other member
        ' exactly once and in declaration order.
        BuildMeasureDefinitions.Build()
        Dim types = [Enum].GetValues(Of MeasureType)().Skip(1).ToList()
        Assert.Equal(types, BuildMeasureDefinitions._List.Select(Function(m) m.MeasureType).ToList())
        Assert.Equal(2, BuildMeasureDefinitions.Groups.Count)
        ' Groups holds the register totals themselves, the same objects as _List(0) and _List(4),
        ' not copies.
        Assert.Same(BuildMeasureDefinitions._List(0), BuildMeasureDefinitions.Groups(0))
        Assert.Same(BuildMeasureDefinitions._List(4), BuildMeasureDefinitions.Groups(1))
        Assert.Equal({MeasureType.TotalCHD, MeasureType.TotalDiabetic}, BuildMeasureDefinitions.Groups.Select(Function(m) m.MeasureType))
        ' Every dependent measure takes its percentage over the register total of its own group.
        For Each m In BuildMeasureDefinitions._List.Where(Function(d) d.IsDependedent)
            Assert.Equal(BuildMeasureDefinitions.Groups.Single(Function(g) g.Group = m.Group).MeasureType, m.PercentOf)
        Next
    End Sub

    <Fact>
    Public Sub MeasureNameFromID_GivesTheNameOfTheMeasureWithThatType()
        ' CStr turns Nothing into "", so this passes whether the lookup on an unbuilt list gives
        ' Nothing or an empty string.
        BuildMeasureDefinitions._List = Nothing
        Assert.Equal("", CStr(BuildMeasureDefinitions.MeasureNameFromID(MeasureType.TotalCHD)))
        BuildMeasureDefinitions.Build()
        Assert.Equal("Diabetes Key Measurables Recorded", CStr(BuildMeasureDefinitions.MeasureNameFromID(MeasureType.DiaKeyMeasureRecorded)))
        ' No MeasureType member has the value 999, so no measure matches it.
        Assert.Equal("", CStr(BuildMeasureDefinitions.MeasureNameFromID(999)))
    End Sub

    <Fact>
    Public Sub ListNameFromEnum_ReadsTheSqlNameOfTheMembersAttribute()
        Assert.Equal("in ('#DIABETIC#')", BuildMeasureDefinitions.ListNameFromEnum(CondListNames.DIABETIC))
        Assert.Equal("in ('#PRESCRIPTION#')", BuildMeasureDefinitions.ListNameFromEnum(PrescriptionList.PRESCRIPTION))
    End Sub
End Class

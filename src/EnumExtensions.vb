Public Module EnumExtensions
    ''' <summary>
    ''' This finds the member's attribute of the type the selector takes and returns what the
    ''' selector gives for it.
    ''' </summary>
    <Extension()>
    Public Function GetAttributeValue(Of TAttribute As Attribute, TValue)(ByVal value As [Enum], ByVal selector As Func(Of TAttribute, TValue)) As TValue
        Dim attribute = value.GetType().GetField(value.ToString()).GetCustomAttributes(GetType(TAttribute), False).Cast(Of TAttribute)().SingleOrDefault()
        Return selector(attribute)
    End Function
End Module

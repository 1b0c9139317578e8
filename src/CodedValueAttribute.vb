''' <summary>
''' This attribute can be set on fields to give them a different name.
''' </summary>
<AttributeUsage(AttributeTargets.Field)> _
Public Class CodedValueAttribute : Inherits Attribute
    Sub New()
    End Sub
    ''' <summary>
    ''' Query name for the marked field; AttributeUsage allows it on fields only.
    ''' </summary>
    Property SqlName() As String
End Class

Namespace VisualCron

''' <summary>Marks a member whose name must stay as written.</summary>
<AttributeUsage(AttributeTargets.All)>
Public Class DoNotObfuscateAttribute
    Inherits Attribute

    Public Sub New()
        MyBase.New()
    End Sub
End Class

End Namespace

' Stand-in for the Composite UI Application Block (Microsoft.Practices.CompositeUI / ObjectBuilder): the injection and smart part marker attributes.
Namespace CompositeUI

    ''' <summary>Marks a constructor parameter or property to be filled from the WorkItem's services.</summary>
    <AttributeUsage(AttributeTargets.Parameter Or AttributeTargets.Property)>
    Public Class ServiceDependencyAttribute
        Inherits Attribute
    End Class

End Namespace

Namespace CompositeUI.SmartParts

    ''' <summary>Marks a class as a view (marker only).</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class SmartPartAttribute
        Inherits Attribute
    End Class

End Namespace

Namespace ObjectBuilder

    ''' <summary>Marks a property to receive a newly built object of its type.</summary>
    <AttributeUsage(AttributeTargets.Property Or AttributeTargets.Parameter)>
    Public Class CreateNewAttribute
        Inherits Attribute
    End Class

End Namespace

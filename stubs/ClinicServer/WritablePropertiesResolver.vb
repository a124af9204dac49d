' Stand-in for the clinic server behind the controller services: the JSON contract that keeps only settable properties.
Imports Newtonsoft.Json.Serialization

''' <summary>
''' Serializes only properties that can be set back; computed read-only ones are left out.
''' </summary>
Public Class WritablePropertiesResolver
    Inherits DefaultContractResolver

    Protected Overrides Function CreateProperties(ByVal type As Type, ByVal memberSerialization As MemberSerialization) As IList(Of JsonProperty)
        Return MyBase.CreateProperties(type, memberSerialization).Where(Function(p) p.Writable).ToList()
    End Function

End Class

''' <summary>
''' Stand-in for the Interop Forms Toolkit's InteropFormAttribute, which marks a form that a COM
''' host shows. It carries no data; here nothing generates the toolkit's COM wrappers from it.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)> _
Public NotInheritable Class InteropFormAttribute
    Inherits Attribute
End Class

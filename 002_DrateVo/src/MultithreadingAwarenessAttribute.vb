''' <summary>
''' Empty marker attribute; any target may carry it several times, and derived members inherit it.
''' </summary>
<AttributeUsage(AttributeTargets.All, AllowMultiple:=True, Inherited:=True)>
Public Class MultithreadingAwarenessAttribute : Inherits Attribute
End Class

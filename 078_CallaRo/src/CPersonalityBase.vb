''' <summary>
''' The entry class of a component that the platform loads: the host calls Initialize when it
''' loads the component and Deinitialize when it unloads it, and a component overrides them to
''' create and release its own globals. Written for this project from its one subclass (089's
''' CPersonality, which calls MyBase after its own work).
''' </summary>
Public MustInherit Class CPersonalityBase

    Public Overridable Sub Initialize()
    End Sub

    Public Overridable Sub Deinitialize()
    End Sub

End Class

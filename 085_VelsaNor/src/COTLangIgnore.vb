' Defines a marker attribute that can only be applied to parameters.
Option Strict Off
Option Explicit On

<AttributeUsage(AttributeTargets.Parameter)> _
Public Class COTLangIgnore
    Inherits Attribute
End Class

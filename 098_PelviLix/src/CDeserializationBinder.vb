Imports System.Reflection
Imports System.Runtime.Serialization

Friend NotInheritable Class CDeserializationBinder
  Inherits SerializationBinder

  ''' <summary>
  ''' Types from assemblies whose names start with "NS", other than PelviLix, are mapped into this
  ''' assembly by replacing the first namespace segment with "PelviLix". Example: "CallaRo.CFoo"
  ''' becomes "PelviLix.CFoo". Comparison ignores case.
  ''' </summary>
  Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
    Dim oType As Type = Nothing
    Dim sCurrAssembly As String = Assembly.GetExecutingAssembly.FullName

    ' In cases where the type is in a different assembly, CallaRo.CDeserializationBinder.BindToType will be called.
    If Not assemblyName.ToUpper.StartsWith("PelviLix".ToUpper) AndAlso
       assemblyName.ToUpper.StartsWith("NS".ToUpper) Then

      assemblyName = sCurrAssembly
      ' A type name without a dot makes Substring(-1) throw.
      typeName = typeName.Substring(typeName.IndexOf("."))
      typeName = "PelviLix" & typeName

    ElseIf assemblyName.ToUpper.StartsWith("PelviLix".ToUpper) Then
      assemblyName = sCurrAssembly
    End If

    ' Returns Nothing when the mapped type does not exist.
    oType = Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))

    Return oType

  End Function

End Class

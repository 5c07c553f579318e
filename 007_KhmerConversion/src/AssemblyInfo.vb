Imports System.Reflection

' General Information about an assembly is controlled through the following
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

' Review the values of the assembly attributes

<Assembly: System.Reflection.AssemblyVersionAttribute("1.0.2802.29726")> 

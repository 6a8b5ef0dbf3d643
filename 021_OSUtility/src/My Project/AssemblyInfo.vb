Imports System.Reflection

' The product name modAppUtils.GetProductName reads (the login messages send it); the name the SDK gives by default.
<Assembly: AssemblyProduct("OSUtility")>

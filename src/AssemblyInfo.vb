Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices
<Assembly: ComVisible(True), Assembly: Guid("E1BB50F4-8022-4673-9D51-14280B5CA70B")>

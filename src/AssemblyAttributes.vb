Imports System.Reflection

<Assembly: AssemblyTitle("Motif Score")>
<Assembly: AssemblyDescription("Finds the ten best four-motif combinations in protein sequences.")>
<Assembly: AssemblyCompany("MotifScore")>
<Assembly: AssemblyProduct("MotifScore")>
<Assembly: AssemblyCopyright("Copyright MotifScore")>
<Assembly: AssemblyTrademark("")>
<Assembly: AssemblyVersion("1.0.0.0")>

Partial Public Class AssemblyInfo
    ''' <summary>
    ''' The assembly's details, as ClsAssInfo reads them.
    ''' </summary>
    Public Interface IAssInfo
        ReadOnly Property Company() As String
        ReadOnly Property Copyright() As String
        ReadOnly Property Description() As String
        ReadOnly Property Product() As String
        ReadOnly Property Title() As String
        ReadOnly Property Trademark() As String
        ReadOnly Property Version() As String
        ''' <summary>
        ''' ImageRuntimeVersion and ExcelVersion have no matching attribute in this file.
        ''' </summary>
        ReadOnly Property ImageRuntimeVersion() As String
        ReadOnly Property ExcelVersion() As String
    End Interface
End Class

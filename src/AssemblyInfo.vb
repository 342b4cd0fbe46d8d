Imports System.Reflection
Imports Microsoft.Win32


Partial Public Class AssemblyInfo
    ''' <summary>
    ''' Reads attributes of the executing assembly, which is the one containing this class.
    ''' </summary>
    Public Class ClsAssInfo
        Implements AssemblyInfo.IAssInfo, System.IDisposable
        Private m_AssInfo As Assembly = Assembly.GetExecutingAssembly()

        ''' <summary>
        ''' 	Implements AssemblyInfo.Company
        ''' </summary>
        '''=======================================================
        ''' Service      : Company
        ''' Service Item : AssemblyInfo
        '''========================================================
        Public ReadOnly Property Company() As String Implements AssemblyInfo.IAssInfo.Company
            Get
                'System.Reflection.AssemblyCompanyAttribute
                Dim assCompany As AssemblyCompanyAttribute = _
                    CType(m_AssInfo.GetCustomAttributes(GetType(AssemblyCompanyAttribute), False) _
                    (0), AssemblyCompanyAttribute)
                ' The (0) index above throws when the assembly declares no
                ' AssemblyCompanyAttribute. Each attribute property below has the same
                ' requirement for its own attribute.
                Return assCompany.Company.ToString
            End Get
        End Property
        Public ReadOnly Property Copyright() As String Implements AssemblyInfo.IAssInfo.Copyright
            Get
                'System.Reflection.AssemblyCopyrightAttribute
                Dim assCopy As AssemblyCopyrightAttribute = _
                    CType(m_AssInfo.GetCustomAttributes(GetType(AssemblyCopyrightAttribute), False) _
                    (0), AssemblyCopyrightAttribute)
                ' Returns a new string instance with the same text.
                Return New String(assCopy.Copyright.ToCharArray)
            End Get
        End Property
        Public ReadOnly Property Description() As String Implements AssemblyInfo.IAssInfo.Description
            Get
                'System.Reflection.AssemblyDescriptionAttribute
                Dim assDescription As AssemblyDescriptionAttribute = _
                    CType(m_AssInfo.GetCustomAttributes(GetType(AssemblyDescriptionAttribute), False) _
                    (0), AssemblyDescriptionAttribute)
                Return assDescription.Description.ToString
            End Get
        End Property
        Public ReadOnly Property Product() As String Implements AssemblyInfo.IAssInfo.Product
            Get
                'System.Reflection.AssemblyProductAttribute
                Dim assProduct As AssemblyProductAttribute = _
                    CType(m_AssInfo.GetCustomAttributes(GetType(AssemblyProductAttribute), False) _
                    (0), AssemblyProductAttribute)
                Return assProduct.Product.ToString
            End Get
        End Property
        Public ReadOnly Property Title() As String Implements AssemblyInfo.IAssInfo.Title
            Get
                'System.Reflection.AssemblyTitleAttribute
                Dim assTitle As AssemblyTitleAttribute = _
                    CType(m_AssInfo.GetCustomAttributes(GetType(AssemblyTitleAttribute), False) _
                    (0), AssemblyTitleAttribute)
                Return assTitle.Title.ToString
            End Get
        End Property
        Public ReadOnly Property Trademark() As String Implements AssemblyInfo.IAssInfo.Trademark
            Get
                'System.Reflection.AssemblyTrademarkAttribute
                Dim assTrade As AssemblyTrademarkAttribute = _
                    CType(m_AssInfo.GetCustomAttributes(GetType(AssemblyTrademarkAttribute), False) _
                    (0), AssemblyTrademarkAttribute)
                Return assTrade.Trademark.ToString
            End Get
        End Property
        Public ReadOnly Property Version() As String Implements AssemblyInfo.IAssInfo.Version
            Get
                'Assembly.GetName().Version | Major | Minor | Build | Revision
                Dim tmpVer As System.Version = m_AssInfo.GetName().Version
                Return tmpVer.Major & "." & tmpVer.Minor & "." & tmpVer.Build & "." & tmpVer.Revision
            End Get
        End Property
        Public ReadOnly Property ShortVersion() As String
            Get
                'Assembly.GetName().Version | Major | Minor | Build
                Dim tmpVer As System.Version = m_AssInfo.GetName().Version
                Return tmpVer.Major & "." & tmpVer.Minor & "." & tmpVer.Build
            End Get
        End Property
        ''' <summary>
        ''' 	Implements AssemblyInfo.ImageRuntimeVersion
        ''' </summary>
        '''=======================================================
        ''' Service      : ImageRuntimeVersion
        ''' Service Item : AssemblyInfo
        '''========================================================
        Public ReadOnly Property ImageRuntimeVersion() As String Implements AssemblyInfo.IAssInfo.ImageRuntimeVersion
            Get
                Return m_AssInfo.ImageRuntimeVersion.ToString
            End Get
        End Property
        ''' <summary>
        ''' 	Implements AssemblyInfo.ExcelVersion
        ''' </summary>
        '''=======================================================
        ''' Service      : ExcelVersion
        ''' Service Item : AssemblyInfo
        '''========================================================
        Public ReadOnly Property ExcelVersion() As String Implements AssemblyInfo.IAssInfo.ExcelVersion
            Get
                Dim ClassRoot As RegistryKey = Registry.ClassesRoot
                ' OpenSubKey runs outside the Try, so a failure there reaches the caller.
                ' Errors inside the Try are swallowed and the empty string is returned.
                Dim ExcelKey As RegistryKey = ClassRoot.OpenSubKey("Excel.Application\CurVer", False)
                Dim strExcelVersion As String = ""

                Try
                    If Not ExcelKey Is Nothing Then

                        ' The empty name reads the key's default value. The fallback text
                        ' appears only when the key exists without a value; a missing key
                        ' leaves "".
                        strExcelVersion = ExcelKey.GetValue("", "Excel Not Installed").ToString

                        ExcelKey.Close()

                    End If

                    ClassRoot.Close()

                Catch ex As Exception

                Finally

                    ExcelKey = Nothing
                    ClassRoot = Nothing

                End Try

                Return strExcelVersion

            End Get
        End Property
        ''' <summary>
        ''' Only clears the assembly reference, so reading any property afterwards throws
        ''' NullReferenceException.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            m_AssInfo = Nothing
        End Sub
    End Class
End Class

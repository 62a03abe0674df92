''' <summary>
''' Reads the running assembly's descriptive metadata through reflection and returns each value as a
''' string, and separately prints a wider set of application details to the console through the
''' Visual Basic My.Application.Info object. Each getter works on its own, looking up one attribute
''' type on Assembly.GetExecutingAssembly, which is the assembly holding this code, and casting the
''' result. No state is shared, so the methods can be called in any order.
''' </summary>
Public Class clsAssemblyAttribute

#Region "載入組件屬性"

    '組件名稱
    Friend Function GetTitle() As String
        ' The assembly must declare this attribute; otherwise GetCustomAttribute yields Nothing
        ' and reading .Title raises a NullReferenceException. The same holds for each attribute
        ' getter below.
        Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyTitleAttribute)), Reflection.AssemblyTitleAttribute).Title
    End Function

    '描述
    Friend Function GetDescription() As String
        Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyDescriptionAttribute)), Reflection.AssemblyDescriptionAttribute).Description
    End Function

    '公司名稱
    Friend Function GetCompany() As String
        Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyCompanyAttribute)), Reflection.AssemblyCompanyAttribute).Company
    End Function

    '產品名稱
    Friend Function GetProduct() As String
        Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyProductAttribute)), Reflection.AssemblyProductAttribute).Product
    End Function

    '版權資訊
    Friend Function GetCopyright() As String
        Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyCopyrightAttribute)), Reflection.AssemblyCopyrightAttribute).Copyright
    End Function

    '商標資訊
    Friend Function GetTrademark() As String
        Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyTrademarkAttribute)), Reflection.AssemblyTrademarkAttribute).Trademark
    End Function

    '組件檔案版本
    Friend Function GetFileVersion() As String
        Return CType(Attribute.GetCustomAttribute(Reflection.Assembly.GetExecutingAssembly, GetType(Reflection.AssemblyFileVersionAttribute)), Reflection.AssemblyFileVersionAttribute).Version
    End Function

    '組件版本
    Friend Function GetVersion() As String
        ' Comes from the assembly name's Version, not from an attribute, so it can differ from the
        ' string GetFileVersion returns, which reads AssemblyFileVersionAttribute.
        Return Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Function
#End Region


    ''' <summary>
    ''' Writes twelve values, one per line, including the count of loaded assemblies, the current
    ''' call stack and the process working set.
    ''' </summary>
    Friend Sub Any()
        Console.WriteLine(My.Application.Info.AssemblyName)
        Console.WriteLine(My.Application.Info.CompanyName)
        Console.WriteLine(My.Application.Info.Copyright)
        Console.WriteLine(My.Application.Info.Description)
        Console.WriteLine(My.Application.Info.DirectoryPath)
        Console.WriteLine(My.Application.Info.LoadedAssemblies.Count)
        Console.WriteLine(My.Application.Info.ProductName)
        Console.WriteLine(My.Application.Info.StackTrace)
        Console.WriteLine(My.Application.Info.Title)
        Console.WriteLine(My.Application.Info.Trademark)
        Console.WriteLine(My.Application.Info.Version)
        Console.WriteLine(My.Application.Info.WorkingSet)
    End Sub
End Class

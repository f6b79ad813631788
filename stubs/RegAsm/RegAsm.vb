' Stand-in for regasm, which does not run here (Mono's RegistrationServices.RegisterAssembly is not
' implemented). It calls the ComRegisterFunction (or, with /u, ComUnregisterFunction) method of each
' public type of an assembly with that type, as regasm does.
Imports System.Reflection
Imports System.Runtime.InteropServices

Module RegAsm

    Function Main(ByVal args As String()) As Integer
        Dim unregister As Boolean = args.Contains("/u")
        Dim assemblyPath As String = args.FirstOrDefault(Function(a) a <> "/u")
        If assemblyPath Is Nothing Then
            Console.Error.WriteLine("usage: RegAsm.exe ASSEMBLY [/u]")
            Return 1
        End If

        Dim attribute As Type = If(unregister, GetType(ComUnregisterFunctionAttribute), GetType(ComRegisterFunctionAttribute))
        For Each t As Type In Assembly.LoadFrom(assemblyPath).GetExportedTypes()
            For Each method As MethodInfo In t.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                If method.IsDefined(attribute, False) Then
                    method.Invoke(Nothing, New Object() {t})
                    Console.WriteLine(If(unregister, "Unregistered ", "Registered ") & t.FullName)
                End If
            Next
        Next
        Return 0
    End Function

End Module

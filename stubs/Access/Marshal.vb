' Stand-in for COM activation by CLSID, which Mono refuses: as CreateObject finds a class by its
' ProgId, GetTypeFromCLSID finds the class of the program whose Guid attribute fits (DAO's DBEngine
' in Dao.vb). It lies in MinoLor's Data namespace, so that DataUtility finds it before the imported
' System.Runtime.InteropServices.Marshal. Compiled into MinoLor where the OS is not Windows.
Imports System.Runtime.InteropServices

Namespace Data

    Friend NotInheritable Class Marshal

        Public Shared Function GetTypeFromCLSID(clsid As Guid) As Type
            For Each assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As Type()
                Try
                    types = assembly.GetTypes()
                Catch ex As Reflection.ReflectionTypeLoadException
                    types = ex.Types
                End Try
                For Each type In types
                    If type IsNot Nothing AndAlso type.IsDefined(GetType(GuidAttribute), False) AndAlso type.GUID = clsid Then Return type
                Next
            Next
            Throw New COMException("Class not registered", &H80040154)
        End Function

    End Class

End Namespace

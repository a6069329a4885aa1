Imports System
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography

Module MyPrivate
    ''' <summary>
    ''' Never returns Nothing: a missing file or unreadable content yields defaults, and FName is
    ''' always set to Name. The password comes back plain.
    ''' </summary>
    Public Function Load(ByVal Name As String) As MySettings
        Dim formatter As BinaryFormatter
        Dim stream As FileStream


        ' Try to open file 
        Try
            ' open the reading file
            stream = New FileStream(Name, FileMode.Open)
            formatter = New BinaryFormatter
            ' only the settings types may be read from the file
            formatter.Binder = New SettingsBinder
            ' Binary Formatter object 
            Try
                ' A root of any type other than MySettings fails the cast here and lands in the
                ' catch below.
                Load = formatter.Deserialize(stream)
            Catch e As Exception
                Load = Nothing
            End Try
            ' deserialize 
            ' close a file  
            stream.Close()
        Catch
            Load = Nothing
        End Try

        If Load Is Nothing Then
            Load = New MySettings
            Load.g_Username = ""
            Load.g_Password = ""
            Load.g_Address = "LocalHost"
            ' g_Port is a String, so this becomes "9007", matching the designer default.
            Load.g_Port = 9007
            Load.g_AutoConnect = False
            Load.g_AudioIn = ""
            Load.g_AudioOut = ""

        Else
            ' save keeps the password protected for this user; a file saved before that holds it plain
            Try
                Load.g_Password = Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(Load.g_Password), Nothing, DataProtectionScope.CurrentUser))
            Catch
            End Try
        End If
        Load.FName = Name
    End Function

    Private Class SettingsBinder
        Inherits SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Matches on type name only and ignores assemblyName; any other type throws, which
            ' Load turns into defaults.
            If typeName = GetType(MySettings).FullName Then Return GetType(MySettings)
            If typeName = GetType(Rectangle).FullName Then Return GetType(Rectangle)
            If typeName = GetType(SortOrder).FullName Then Return GetType(SortOrder)
            Throw New SerializationException("Unexpected type in settings file: " & typeName)
        End Function
    End Class
End Module

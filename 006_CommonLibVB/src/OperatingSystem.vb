' Reads the AddressWidth property of each Win32_Processor instance through WMI and returns it as
' text. It returns "x64" if no instance exposes that property, and an empty string if the query
' throws.
Imports System.Management

Public Class OperatingSystem

  Public Shared Function GetArchitecture() As String

    Dim processorClass As ManagementClass = Nothing
    Dim result As String = "x64"

    Try
      processorClass = New ManagementClass("Win32_Processor")

      For Each processor As ManagementObject In processorClass.GetInstances()
        For Each propData As PropertyData In processor.Properties
          If propData.Name = "AddressWidth" Then
            result = propData.Value.ToString()
            ' Exit For leaves only the property loop, so with several processors the last one's
            ' width is kept.
            Exit For
          End If
        Next
      Next

    Catch ex As Exception
      result = String.Empty
    Finally
      If processorClass IsNot Nothing Then
        processorClass.Dispose()
      End If
    End Try

    Return result

  End Function

End Class

' Stand-in for System.Management (WMI), which Mono does not implement (its SelectQuery throws
' NotImplementedException): the members that AppHelper.GetHostValue calls. A query names a WMI
' class. CIM_DiskDrive has one instance for each disk of this machine (a block device of
' /sys/block that sits on a device), in name order; its PNPDeviceID is made, as on Windows, of
' the device's hardware id (its modalias) and its serial (or WWID). Other classes have no instances.
Namespace System.Management
    Public Class SelectQuery
        Friend ReadOnly ClassName As String

        Public Sub New(ByVal queryOrClassName As String)
            ClassName = queryOrClassName
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly query As SelectQuery

        Public Sub New(ByVal query As SelectQuery)
            Me.query = query
        End Sub

        Public Function [Get]() As Collections.Generic.List(Of ManagementObject)
            Dim found As New Collections.Generic.List(Of ManagementObject)
            If query.ClassName <> "CIM_DiskDrive" OrElse Not IO.Directory.Exists("/sys/block") Then Return found
            Dim disks As String() = IO.Directory.GetDirectories("/sys/block")
            Array.Sort(disks, StringComparer.Ordinal)
            For Each disk As String In disks
                If IO.File.Exists(IO.Path.Combine(disk, "device/modalias")) Then
                    Dim id As String = Read(disk, "device/modalias") & "\" & Read(disk, "serial") & Read(disk, "device/wwid")
                    found.Add(New ManagementObject(New PropertyData("PNPDeviceID", id)))
                End If
            Next
            Return found
        End Function

        Private Shared Function Read(ByVal disk As String, ByVal name As String) As String
            Dim file As String = IO.Path.Combine(disk, name)
            Return If(IO.File.Exists(file), IO.File.ReadAllText(file).Trim(), "")
        End Function
    End Class

    Public Class ManagementObject
        Public ReadOnly Properties As New Collections.Generic.List(Of PropertyData)

        Friend Sub New(ByVal ParamArray values As PropertyData())
            Properties.AddRange(values)
        End Sub
    End Class

    Public Class PropertyData
        Public ReadOnly Name As String
        Public ReadOnly Value As Object

        Friend Sub New(ByVal name As String, ByVal value As Object)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class
End Namespace

''' <summary>
''' Empty class, visible within this assembly, with no members or behavior.
''' </summary>
Friend Class ILLicenseModule
End Class

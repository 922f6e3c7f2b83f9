Imports Microsoft.Win32

''' <summary>
''' The company's registry settings. The supplier database lives on the server that the same
''' machine-wide registry value names for FabOperations.
''' </summary>
Public Class RegistryData

  Public ReadOnly Property DotNetSupplierConnectionString() As String
    Get
      Dim rk As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Fenvilor International, Inc.\General.NET", False)
      Dim sr As String = CStr(rk.GetValue("Server Name"))
      rk.Close()
      Return "data source=" & sr & ";initial catalog=FabSupplier;persist security info=False;user id=fabAdmin;password=<password>;workstation id=WORKSTATION.EXAMPLE;packet size=4096"
    End Get
  End Property

End Class

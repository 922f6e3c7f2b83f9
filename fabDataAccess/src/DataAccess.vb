Imports Microsoft.Win32
Imports System.Data.SqlClient

Public Class DataAccess

#Region "Const"
#End Region

#Region "Private Vars"

  ''' <summary>
  ''' Shared with derived classes; CreateDBConnection creates it once and later InitDB calls reuse
  ''' it.
  ''' </summary>
  Protected connFabOps As SqlConnection
  Private strConnectionStringSSPI As String = "data source=workstation.example;initial catalog=FabOperations;integrated security=SSPI;persist security info=False;workstation id=WORKSTATION.EXAMPLE;packet size=4096"
  Private strConnectionString As String = "data source=(local);initial catalog=FabOperations;persist security info=False;user id=fabAdmin;password=<password>;workstation id=WORKSTATION.EXAMPLE;packet size=4096"

#End Region

#Region "Public Properties"

  ''' <summary>
  ''' Only stores and returns the string; InitDB never reads it, because the connection is built
  ''' from GetConnectionString instead.
  ''' </summary>
  Public Property ConnectionString() As String
    Get
      Return strConnectionString
    End Get
    Set(ByVal Value As String)
      strConnectionString = Value
    End Set
  End Property

#End Region

  Private Function GetConnectionString() As String
    Dim rk As RegistryKey
    ' Opened read-only under the machine-wide hive, so every user on the machine gets the same
    ' server.
    rk = Registry.LocalMachine.OpenSubKey("Software\Fenvilor International, Inc.\General.NET", False)
    Dim sr As String = CStr(rk.GetValue("Server Name"))
    rk.Close()
    ' Only the data source varies; e.g. a registry value FAB01 yields "data source=FAB01;initial
    ' catalog=FabOperations;...".
    Return "data source=" & sr & ";initial catalog=FabOperations;persist security info=False;user id=fabAdmin;password=<password>;workstation id=WORKSTATION.EXAMPLE;packet size=4096"
  End Function

  Private Sub CreateDBConnection()
    ' The registry is read only when no connection exists yet.
    If connFabOps Is Nothing Then
      connFabOps = New SqlConnection(GetConnectionString())
    End If
  End Sub

  Private Sub OpenDBConnection()
    ' An already-open connection is left as is, so repeated InitDB calls don't reopen it.
    If connFabOps.State = ConnectionState.Closed Then
      connFabOps.Open()
    End If
  End Sub

  ''' <summary>
  ''' OpenDBConnection reads connFabOps.State, so it needs the object that CreateDBConnection makes
  ''' first.
  ''' </summary>
  Public Sub InitDB()
    CreateDBConnection()
    OpenDBConnection()
  End Sub
End Class

' Stand-in for Microsoft's DSOleFile COM component (Dsofile.dll, the OLE document property
' reader), which can't be had here. Only the members that RenroRel's TemplateListProvider calls.
' OpenMcdf opens the compound file; the SummaryInformation and DocumentSummaryInformation
' property sets (MS-OLEPS) are read here.
Imports System.IO
Imports System.Text
Imports OpenMcdf

Public Class PropertyReader

    ''' <summary>
    ''' Throws when the file is no compound document.
    ''' </summary>
    Public Function GetDocumentProperties(ByVal sFileName As String) As DocumentProperties
        Dim props As New DocumentProperties
        Using root As RootStorage = RootStorage.OpenRead(sFileName)
            Dim summary As PropertySet() = ReadSets(root, ChrW(5) & "SummaryInformation")
            If summary.Length > 0 Then
                props.Title = summary(0).Text(2)
                props.Subject = summary(0).Text(3)
                props.Author = summary(0).Text(4)
                props.Keywords = summary(0).Text(5)
                props.Comments = summary(0).Text(6)
            End If
            Dim docSummary As PropertySet() = ReadSets(root, ChrW(5) & "DocumentSummaryInformation")
            If docSummary.Length > 0 Then
                props.Category = docSummary(0).Text(2)
                props.Company = docSummary(0).Text(15)
            End If
            If docSummary.Length > 1 Then
                For Each id As Integer In docSummary(1).Names.Keys
                    props.CustomProperties.Add(New CustomProperty(docSummary(1).Names(id), docSummary(1).Value(id)))
                Next
            End If
        End Using
        Return props
    End Function

    Private Function ReadSets(ByVal root As RootStorage, ByVal sStream As String) As PropertySet()
        Dim data As Byte()
        Try
            Using s As CfbStream = root.OpenStream(sStream)
                Dim ms As New MemoryStream
                s.CopyTo(ms)
                data = ms.ToArray()
            End Using
        Catch ex As Exception
            Return New PropertySet() {}
        End Try
        ' Header: byte order, version, system id, CLSID, then the count of sets and for each its
        ' FMTID and offset.
        Dim count As Integer = BitConverter.ToInt32(data, 24)
        Dim sets(count - 1) As PropertySet
        For i As Integer = 0 To count - 1
            sets(i) = New PropertySet(data, BitConverter.ToInt32(data, 28 + i * 20 + 16))
        Next
        Return sets
    End Function

End Class

''' <summary>
''' One property set: its properties by identifier, read in its own code page.
''' </summary>
Friend Class PropertySet
    Private mData As Byte()
    Private mStart As Integer
    Private mOffsets As New Dictionary(Of Integer, Integer)
    Private mEncoding As Encoding = Encoding.Default
    Public Names As New Dictionary(Of Integer, String)

    Public Sub New(ByVal data As Byte(), ByVal start As Integer)
        mData = data
        mStart = start
        Dim count As Integer = BitConverter.ToInt32(data, start + 4)
        For i As Integer = 0 To count - 1
            mOffsets(BitConverter.ToInt32(data, start + 8 + i * 8)) = BitConverter.ToInt32(data, start + 12 + i * 8)
        Next
        If mOffsets.ContainsKey(1) Then
            Dim codePage As Integer = BitConverter.ToUInt16(data, start + mOffsets(1) + 4)
            mEncoding = If(codePage = 1200, Encoding.Unicode, Encoding.GetEncoding(codePage))
        End If
        If mOffsets.ContainsKey(0) Then ReadDictionary(start + mOffsets(0))
    End Sub

    Private Sub ReadDictionary(ByVal pos As Integer)
        Dim count As Integer = BitConverter.ToInt32(mData, pos)
        pos += 4
        For i As Integer = 0 To count - 1
            Dim id As Integer = BitConverter.ToInt32(mData, pos)
            Dim length As Integer = BitConverter.ToInt32(mData, pos + 4)
            If mEncoding Is Encoding.Unicode Then
                Names(id) = mEncoding.GetString(mData, pos + 8, length * 2).TrimEnd(ChrW(0))
                pos += 8 + ((length * 2 + 3) \ 4) * 4
            Else
                Names(id) = mEncoding.GetString(mData, pos + 8, length).TrimEnd(ChrW(0))
                pos += 8 + length
            End If
        Next
    End Sub

    Public Function Text(ByVal id As Integer) As String
        Dim v As Object = Value(id)
        If v Is Nothing Then Return ""
        Return CStr(v)
    End Function

    ''' <summary>
    ''' The typed value of a property, Nothing when the set doesn't hold it.
    ''' </summary>
    Public Function Value(ByVal id As Integer) As Object
        If Not mOffsets.ContainsKey(id) Then Return Nothing
        Dim pos As Integer = mStart + mOffsets(id)
        Select Case BitConverter.ToUInt16(mData, pos)
            Case 2      ' VT_I2
                Return BitConverter.ToInt16(mData, pos + 4)
            Case 3      ' VT_I4
                Return BitConverter.ToInt32(mData, pos + 4)
            Case 5      ' VT_R8
                Return BitConverter.ToDouble(mData, pos + 4)
            Case 11     ' VT_BOOL
                Return BitConverter.ToInt16(mData, pos + 4) <> 0
            Case 30     ' VT_LPSTR
                Return mEncoding.GetString(mData, pos + 8, BitConverter.ToInt32(mData, pos + 4)).TrimEnd(ChrW(0))
            Case 31     ' VT_LPWSTR
                Return Encoding.Unicode.GetString(mData, pos + 8, BitConverter.ToInt32(mData, pos + 4) * 2).TrimEnd(ChrW(0))
            Case 64     ' VT_FILETIME
                Return DateTime.FromFileTimeUtc(BitConverter.ToInt64(mData, pos + 4))
        End Select
        Return Nothing
    End Function
End Class

Public Class DocumentProperties
    Public Title As String = ""
    Public Subject As String = ""
    Public Category As String = ""
    Public Keywords As String = ""
    Public Comments As String = ""
    Public Author As String = ""
    Public Company As String = ""
    Public CustomProperties As New CustomProperties
End Class

''' <summary>
''' The user-defined properties, counted from 1 as the COM collection is.
''' </summary>
Public Class CustomProperties
    Private mItems As New List(Of CustomProperty)

    Public ReadOnly Property Count() As Integer
        Get
            Return mItems.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As CustomProperty
        Get
            Return mItems(index - 1)
        End Get
    End Property

    Friend Sub Add(ByVal prop As CustomProperty)
        mItems.Add(prop)
    End Sub
End Class

Public Class CustomProperty
    Public ReadOnly Name As String
    Public ReadOnly Value As Object

    Friend Sub New(ByVal sName As String, ByVal oValue As Object)
        Name = sName
        Value = oValue
    End Sub
End Class

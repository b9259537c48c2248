' Stand-in for the two COM objects the add-in makes with CreateObject, found here through their ProgId:
' Scripting.FileSystemObject over System.IO and MSXML2.ServerXMLHTTP over System.Net, doing the real work.
Imports System.Runtime.InteropServices

Namespace Scripting
    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        Public Function FileExists(FileSpec As String) As Boolean
            Return IO.File.Exists(FileSpec)
        End Function

        ''' <summary>IOMode 1 reads, 2 writes anew, 8 appends; Create makes a missing file.</summary>
        Public Function OpenTextFile(FileName As String, Optional IOMode As Integer = 1, Optional Create As Boolean = False) As TextStream
            If IOMode = 1 Then Return New TextStream(New IO.StreamReader(FileName))
            If Not Create AndAlso Not IO.File.Exists(FileName) Then Throw New IO.FileNotFoundException(FileName)
            Return New TextStream(New IO.StreamWriter(FileName, IOMode = 8))
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly oReader As IO.StreamReader
        Private ReadOnly oWriter As IO.StreamWriter

        Friend Sub New(oStream As IO.StreamReader)
            oReader = oStream
        End Sub

        Friend Sub New(oStream As IO.StreamWriter)
            oWriter = oStream
        End Sub

        Public ReadOnly Property AtEndOfStream As Boolean
            Get
                Return oReader.Peek() < 0
            End Get
        End Property

        Public Function ReadLine() As String
            Return oReader.ReadLine()
        End Function

        Public Sub WriteLine(Text As String)
            oWriter.Write(Text & vbCrLf)
        End Sub

        Public Sub Close()
            If oReader IsNot Nothing Then oReader.Close()
            If oWriter IsNot Nothing Then oWriter.Close()
        End Sub
    End Class
End Namespace

Namespace MSXML2
    <ProgId("MSXML2.ServerXMLHTTP")>
    Public Class ServerXMLHTTP
        Private ReadOnly oClient As New Net.WebClient
        Private sMethod, sUrl As String
        Public ReadOnly Property ResponseText As String

        ''' <summary>
        ''' Async is ignored, so Send always waits for the answer, unlike ServerXMLHTTP opened with
        ''' Async set to True.
        ''' </summary>
        Public Sub Open(Method As String, Url As String, Optional Async As Boolean = False)
            sMethod = Method
            sUrl = Url
        End Sub

        Public Sub setRequestHeader(Header As String, Value As String)
            oClient.Headers(Header) = Value
        End Sub

        Public Sub Send(Optional Body As String = "")
            ' WebClient throws on an error status, whereas ServerXMLHTTP returns normally and
            ' reports the error through its status.
            _ResponseText = oClient.UploadString(sUrl, sMethod, Body)
        End Sub
    End Class
End Namespace

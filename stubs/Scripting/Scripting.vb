' Stand-in for the Microsoft Scripting Runtime (COM scrrun.dll): Dictionary, FileSystemObject and
' TextStream, with only the members the project calls, over .NET collections and System.IO.
Namespace Scripting

    Public Enum IOMode
        ForReading = 1
        ForWriting = 2
        ForAppending = 8
    End Enum

    Public Enum Tristate
        TristateTrue = -1
        TristateFalse = 0
        TristateUseDefault = -2
    End Enum

    ''' <summary>Keyed collection that keeps its keys in insertion order.</summary>
    Public Class Dictionary
        Private ReadOnly oKeys As New List(Of Object)
        Private ReadOnly oItems As New List(Of Object)

        Public Sub Add(ByVal Key As Object, ByVal Item As Object)
            If Exists(Key) Then Throw New ArgumentException("This key is already associated with an element of this collection")
            oKeys.Add(Key)
            oItems.Add(Item)
        End Sub

        Public Function Exists(ByVal Key As Object) As Boolean
            Return oKeys.IndexOf(Key) >= 0
        End Function

        ''' <summary>Reading a missing key adds it with an empty item, as the runtime does.</summary>
        Default Public Property Item(ByVal Key As Object) As Object
            Get
                If Not Exists(Key) Then Add(Key, Nothing)
                Return oItems(oKeys.IndexOf(Key))
            End Get
            Set(ByVal value As Object)
                If Exists(Key) Then oItems(oKeys.IndexOf(Key)) = value Else Add(Key, value)
            End Set
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return oKeys.Count
            End Get
        End Property

        Public Function Keys() As Object()
            Return oKeys.ToArray()
        End Function

        Public Function Items() As Object()
            Return oItems.ToArray()
        End Function
    End Class

    Public Interface ITextStream
        ReadOnly Property AtEndOfStream As Boolean
        Function ReadLine() As String
        Sub WriteLine(Optional ByVal Text As String = "")
        Sub Close()
    End Interface

    ''' <summary>A text file opened for reading or for writing.</summary>
    Public Class TextStream
        Implements ITextStream
        ''' <summary>
        ''' Only one of these is set, chosen by the mode, so a reading member on a writing stream or
        ''' the reverse fails here with a null reference, where the runtime raises its bad-file-mode
        ''' error.
        ''' </summary>
        Private ReadOnly oReader As IO.StreamReader
        Private ReadOnly oWriter As IO.StreamWriter

        Friend Sub New(ByVal FileName As String, ByVal IOMode As IOMode, ByVal Format As Tristate)
            Dim oEncoding As Text.Encoding = If(Format = Tristate.TristateTrue, Text.Encoding.Unicode, Text.Encoding.Default)
            If IOMode = IOMode.ForReading Then
                oReader = New IO.StreamReader(FileName, oEncoding)
            Else
                oWriter = New IO.StreamWriter(FileName, IOMode = IOMode.ForAppending, oEncoding)
            End If
        End Sub

        Public ReadOnly Property AtEndOfStream As Boolean Implements ITextStream.AtEndOfStream
            Get
                Return oReader.EndOfStream
            End Get
        End Property

        Public Function ReadLine() As String Implements ITextStream.ReadLine
            Return oReader.ReadLine()
        End Function

        Public Sub WriteLine(Optional ByVal Text As String = "") Implements ITextStream.WriteLine
            oWriter.Write(Text & vbCrLf)
        End Sub

        Public Sub Close() Implements ITextStream.Close
            If oReader IsNot Nothing Then oReader.Close()
            If oWriter IsNot Nothing Then oWriter.Close()
        End Sub
    End Class

    Public Interface IFileSystem3
        Function FileExists(ByVal FileSpec As String) As Boolean
        Function FolderExists(ByVal FolderSpec As String) As Boolean
        Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As IOMode = IOMode.ForReading, Optional ByVal Create As Boolean = False, Optional ByVal Format As Tristate = Tristate.TristateFalse) As TextStream
    End Interface

    Public Class FileSystemObject
        Implements IFileSystem3

        Public Function FileExists(ByVal FileSpec As String) As Boolean Implements IFileSystem3.FileExists
            Return IO.File.Exists(FileSpec)
        End Function

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean Implements IFileSystem3.FolderExists
            Return IO.Directory.Exists(FolderSpec)
        End Function

        ''' <summary>Fails when the file is missing and Create is False, or when it is opened for reading.</summary>
        Public Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As IOMode = IOMode.ForReading, Optional ByVal Create As Boolean = False, Optional ByVal Format As Tristate = Tristate.TristateFalse) As TextStream Implements IFileSystem3.OpenTextFile
            If Not IO.File.Exists(FileName) AndAlso (Not Create OrElse IOMode = IOMode.ForReading) Then Throw New IO.FileNotFoundException("File not found", FileName)
            Return New TextStream(FileName, IOMode, Format)
        End Function
    End Class
End Namespace

' Stores and returns per-face settings of a Manifold, and loads the manifold's data from XML text
' or an XML file. Each face has three distance strings and three Boolean flags. The face is chosen
' by an index that must be one of the powers of two 1, 2, 4, 8, 16 or 32, and each accessor maps
' that index onto one of six backing fields. Any other index leaves every field untouched and
' appends a message to StrErrorMessage, with a line break before it when a message is already
' there. Both XML loaders parse into an XmlDocument with its resolver cleared and then pass it to
' ReadFromXmlDoc, which reads the fields.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO


Partial Public Class Manifold

#Region "Methods & Properties"

#Region "Method and properties for Face 1"

    'local variable(s) to hold property value(s)

    Public Function GetFaceDistance2(ByVal FaceIndex As Short) As String

        ' The index is an exact value, not a position or a combination. For example, 3 (1 + 2)
        ' matches no case and falls through to the error branch.
        Select Case FaceIndex
            Case 1
                GetFaceDistance2 = mvarFace1Distance2
            Case 2
                GetFaceDistance2 = mvarFace2Distance2
            Case 4
                GetFaceDistance2 = mvarFace4Distance2
            Case 8
                GetFaceDistance2 = mvarFace8Distance2
            Case 16
                GetFaceDistance2 = mvarFace16Distance2
            Case 32
                GetFaceDistance2 = mvarFace32Distance2
            Case Else
                ' For an invalid index, the function name is never assigned, so the caller gets
                ' Nothing rather than an empty distance. The message is appended, so errors from
                ' several calls build up until something clears StrErrorMessage.
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                End If

        End Select

    End Function

    ''' <summary>
    ''' There is no As clause, so with Option Strict Off the function returns Object. Nothing is
    ''' assigned to it, so callers use it only for its effect on the chosen field.
    ''' </summary>
    Public Function SetFaceDistance2(ByVal FaceIndex As Short, ByVal faceData As String)

        ' The index values match those in GetFaceDistance2. A value stored under face 8 is read
        ' back only by passing 8 to the getter.
        Select Case FaceIndex
            Case 1
                mvarFace1Distance2 = faceData
            Case 2
                mvarFace2Distance2 = faceData
            Case 4
                mvarFace4Distance2 = faceData
            Case 8
                mvarFace8Distance2 = faceData
            Case 16
                mvarFace16Distance2 = faceData
            Case 32
                mvarFace32Distance2 = faceData
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function


    ''' <summary>
    ''' This has the same index mapping and error handling as GetFaceDistance2, but reads the third
    ''' distance field of each face.
    ''' </summary>
    Public Function GetFaceDistance3(ByVal FaceIndex As Short) As String

        Select Case FaceIndex
            Case 1
                GetFaceDistance3 = mvarFace1Distance3
            Case 2
                GetFaceDistance3 = mvarFace2Distance3
            Case 4
                GetFaceDistance3 = mvarFace4Distance3
            Case 8
                GetFaceDistance3 = mvarFace8Distance3
            Case 16
                GetFaceDistance3 = mvarFace16Distance3
            Case 32
                GetFaceDistance3 = mvarFace32Distance3
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function

    ''' <summary>
    ''' This writes the third distance field for the chosen face. An invalid index stores nothing
    ''' and only records a message.
    ''' </summary>
    Public Function SetFaceDistance3(ByVal FaceIndex As Short, ByVal faceData As String)

        Select Case FaceIndex
            Case 1
                mvarFace1Distance3 = faceData
            Case 2
                mvarFace2Distance3 = faceData
            Case 4
                mvarFace4Distance3 = faceData
            Case 8
                mvarFace8Distance3 = faceData
            Case 16
                mvarFace16Distance3 = faceData
            Case 32
                mvarFace32Distance3 = faceData
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function

    ''' <summary>
    ''' This has the same index mapping and error handling as GetFaceDistance2, but reads the fourth
    ''' distance field of each face.
    ''' </summary>
    Public Function GetFaceDistance4(ByVal FaceIndex As Short) As String

        Select Case FaceIndex
            Case 1
                GetFaceDistance4 = mvarFace1Distance4
            Case 2
                GetFaceDistance4 = mvarFace2Distance4
            Case 4
                GetFaceDistance4 = mvarFace4Distance4
            Case 8
                GetFaceDistance4 = mvarFace8Distance4
            Case 16
                GetFaceDistance4 = mvarFace16Distance4
            Case 32
                GetFaceDistance4 = mvarFace32Distance4
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function

    ''' <summary>
    ''' This writes the fourth distance field for the chosen face. An invalid index stores nothing
    ''' and only records a message.
    ''' </summary>
    Public Function SetFaceDistance4(ByVal FaceIndex As Short, ByVal faceData As String)

        Select Case FaceIndex
            Case 1
                mvarFace1Distance4 = faceData
            Case 2
                mvarFace2Distance4 = faceData
            Case 4
                mvarFace4Distance4 = faceData
            Case 8
                mvarFace8Distance4 = faceData
            Case 16
                mvarFace16Distance4 = faceData
            Case 32
                mvarFace32Distance4 = faceData
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , " & "Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function


    ''' <summary>
    ''' For an invalid index, the Boolean result is never assigned and comes back False. A caller
    ''' cannot tell this from a stored False without checking StrErrorMessage. For example,
    ''' GetIsFaceFreeOfValves(3) returns False and adds "Invalid FaceIndex : 3".
    ''' </summary>
    Public Function GetIsFaceFreeOfValves(ByVal FaceIndex As Short) As Boolean

        Select Case FaceIndex
            Case 1
                GetIsFaceFreeOfValves = mvarIsFreeValves1
            Case 2
                GetIsFaceFreeOfValves = mvarIsFreeValves2
            Case 4
                GetIsFaceFreeOfValves = mvarIsFreeValves4
            Case 8
                GetIsFaceFreeOfValves = mvarIsFreeValves8
            Case 16
                GetIsFaceFreeOfValves = mvarIsFreeValves16
            Case 32
                GetIsFaceFreeOfValves = mvarIsFreeValves32
            Case Else
                ' Unlike the distance accessors, the Boolean accessors record only the bad index,
                ' without the list of allowed values.
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function

    ''' <summary>
    ''' This sets the valve flag for one face. Other faces keep their values, and an invalid index
    ''' changes no flag.
    ''' </summary>
    Public Function SetIsFaceFreeOfValves(ByVal FaceIndex As Short, ByVal vData As Boolean)

        Select Case FaceIndex
            Case 1
                mvarIsFreeValves1 = vData
            Case 2
                mvarIsFreeValves2 = vData
            Case 4
                mvarIsFreeValves4 = vData
            Case 8
                mvarIsFreeValves8 = vData
            Case 16
                mvarIsFreeValves16 = vData
            Case 32
                mvarIsFreeValves32 = vData
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function

    ''' <summary>
    ''' The port flag follows the same rule as the valve flag: an invalid index yields False plus a
    ''' logged message.
    ''' </summary>
    Public Function GetIsFaceFreeOfPorts(ByVal FaceIndex As Short) As Boolean

        Select Case FaceIndex
            Case 1
                GetIsFaceFreeOfPorts = mvarIsFreePorts1
            Case 2
                GetIsFaceFreeOfPorts = mvarIsFreePorts2
            Case 4
                GetIsFaceFreeOfPorts = mvarIsFreePorts4
            Case 8
                GetIsFaceFreeOfPorts = mvarIsFreePorts8
            Case 16
                GetIsFaceFreeOfPorts = mvarIsFreePorts16
            Case 32
                GetIsFaceFreeOfPorts = mvarIsFreePorts32
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function

    ''' <summary>
    ''' This sets the port flag for one face. An invalid index changes no flag and only records a
    ''' message.
    ''' </summary>
    Public Function SetIsFaceFreeOfPorts(ByVal FaceIndex As Short, ByVal vData As Boolean)

        Select Case FaceIndex
            Case 1
                mvarIsFreePorts1 = vData
            Case 2
                mvarIsFreePorts2 = vData
            Case 4
                mvarIsFreePorts4 = vData
            Case 8
                mvarIsFreePorts8 = vData
            Case 16
                mvarIsFreePorts16 = vData
            Case 32
                mvarIsFreePorts32 = vData
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function

    ''' <summary>
    ''' The flush flag follows the same mapping. A bad index gives False, and the error is visible
    ''' only through StrErrorMessage.
    ''' </summary>
    Public Function GetIsFlush(ByVal FaceIndex As Short) As Boolean

        Select Case FaceIndex
            Case 1
                GetIsFlush = mvarIsFlush1
            Case 2
                GetIsFlush = mvarIsFlush2
            Case 4
                GetIsFlush = mvarIsFlush4
            Case 8
                GetIsFlush = mvarIsFlush8
            Case 16
                GetIsFlush = mvarIsFlush16
            Case 32
                GetIsFlush = mvarIsFlush32
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function

    ''' <summary>
    ''' This sets the flush flag for one face. An invalid index changes no flag and only records a
    ''' message.
    ''' </summary>
    Public Function SetIsFlush(ByVal FaceIndex As Short, ByVal vData As Boolean)

        Select Case FaceIndex
            Case 1
                mvarIsFlush1 = vData
            Case 2
                mvarIsFlush2 = vData
            Case 4
                mvarIsFlush4 = vData
            Case 8
                mvarIsFlush8 = vData
            Case 16
                mvarIsFlush16 = vData
            Case 32
                mvarIsFlush32 = vData
            Case Else
                If StrErrorMessage <> "" Then
                    StrErrorMessage = StrErrorMessage & vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function

#End Region

    ''' <summary>
    ''' This loads from an XML string rather than a file. The result is True only if ReadFromXmlDoc
    ''' reports success.
    ''' </summary>
    Public Function ReadFromXMLString(ByVal Manifoldxml As String) As Boolean

        ' Whitespace-only input returns False at once and leaves StrErrorMessage unchanged.
        If Manifoldxml.Trim = "" Then Return False

        Dim XmlDoc As New System.Xml.XmlDocument
        ' Clearing the resolver stops the parser from fetching external resources, such as DTDs or
        ' external entities, that the text refers to.
        XmlDoc.XmlResolver = Nothing

        Try
            XmlDoc.LoadXml(Manifoldxml)
        Catch ex As Exception
            ' Malformed XML gives False with no text added to StrErrorMessage, unlike the
            ' file-based ReadFromXML.
            Return False
        End Try

        ' Parsing only checks that the XML is well-formed. Whether it holds usable manifold data
        ' is decided by ReadFromXmlDoc.
        Return ReadFromXmlDoc(XmlDoc)

    End Function


    ''' <summary>
    ''' This loads from a file path. An empty path returns False without a message.
    ''' </summary>
    Public Function ReadFromXML(ByVal fileName As String) As Boolean

        If fileName = "" Then Return False

        ' Setting the result first means each Exit Function below returns False.
        ReadFromXML = False

        Dim XmlDoc As New System.Xml.XmlDocument
        ' As with the string loader, clearing the resolver stops the parser from loading external
        ' resources referenced by the file.
        XmlDoc.XmlResolver = Nothing

        ' The legacy Err object is reset so the Err.Number test after the load sees only what
        ' happened during this call.
        Err.Clear()
        Try
            XmlDoc.Load(fileName)
        Catch ex As Exception
            ' A missing, unreadable or malformed file all give the same message, and the exception
            ' detail is dropped.
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Error while reading Manifold's data. Please Check the Input file."
            Else
                StrErrorMessage = "Error while reading Manifold's data. Please Check the Input file."
            End If
            Exit Function
        End Try
        ' This repeats the failure handling for the case where the legacy Err object holds an
        ' error number after the load.
        If Err.Number <> 0 Then
            If StrErrorMessage <> "" Then
                StrErrorMessage = StrErrorMessage & vbCrLf & "Error while reading Manifold's data. Please Check the Input file."
            Else
                StrErrorMessage = "Error while reading Manifold's data. Please Check the Input file."
            End If
            Exit Function
        End If

        ' Once the file has parsed, success or failure comes from ReadFromXmlDoc.
        Return ReadFromXmlDoc(XmlDoc)

    End Function

#End Region

End Class

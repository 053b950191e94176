' Stores per-face settings for the manifold and loads the manifold from XML. Each face is
' addressed by a FaceIndex that must be one of the single-bit values 1, 2, 4, 8, 16 or 32, and
' each setting has one backing field per face. Every Get/Set pair uses the same Select Case to
' route to that field. An unknown index never throws: it adds a line to the shared
' StrErrorMessage, and a getter then returns its type's default. Both XML loaders build an
' XmlDocument with no resolver and pass it to ReadFromXmlDoc, returning its Boolean result.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class Manifold

    ''' <summary>
    ''' Returns the Distance2 string stored for one face. For an index outside the six bit values,
    ''' nothing is assigned, so the result is Nothing and the error text is recorded instead.
    ''' </summary>
    Public Function GetFaceDistance2(ByVal FaceIndex As Short) As String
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
                ' Errors accumulate rather than overwrite. The first message is assigned as is,
                ' and later ones are joined with vbCrLf, so the text never starts with a blank
                ' line. For example, FaceIndex 3 (faces 1 and 2 combined) falls here and adds
                ' "Invalid FaceIndex : 3 , Choose a index between 1,2,4,8,16 or 32".
                If StrErrorMessage <> "" Then
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Writes faceData into the Distance2 field of the chosen face and leaves the other five faces
    ''' untouched. It has no declared return type and assigns none, so under Option Strict Off it
    ''' yields Nothing and is called for its side effect. A rejected index changes no field and only
    ''' extends StrErrorMessage.
    ''' </summary>
    Public Function SetFaceDistance2(ByVal FaceIndex As Short, ByVal faceData As String)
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Same routing as GetFaceDistance2, reading the Distance3 fields. It returns Nothing for an
    ''' unknown index.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Distance3 counterpart of SetFaceDistance2. It stores the string as given, with no parsing or
    ''' range check on its content.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Reads the Distance4 field for the face. The index rules and error text match the other
    ''' distance getters.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Distance4 counterpart of the other distance setters. An invalid index leaves every Distance4
    ''' field as it was.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex & " , Choose a index between 1,2,4,8,16 or 32"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Reports whether the face is marked free of valves. An unknown index returns False, which is
    ''' indistinguishable from a real False, so callers must check StrErrorMessage to tell them
    ''' apart.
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
                ' The Boolean accessors record a shorter message that omits the list of valid
                ' indexes used by the distance accessors.
                If StrErrorMessage <> "" Then
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function
    ''' <summary>
    ''' Sets the valves flag for one face. A rejected index changes no flag.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function
    ''' <summary>
    ''' Reads the ports flag for a face. As with the valves getter, an invalid index gives False
    ''' plus an error line.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function
    ''' <summary>
    ''' Sets the ports flag for one face. Only the field for that bit value is written.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function
    ''' <summary>
    ''' Reads the flush flag for a face. An unknown index returns False and appends to
    ''' StrErrorMessage.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function

    ''' <summary>
    ''' Writes the flush flag for the chosen face and otherwise behaves like the other Boolean
    ''' setters.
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
                    StrErrorMessage &= vbCrLf & "Invalid FaceIndex : " & FaceIndex
                Else
                    StrErrorMessage = "Invalid FaceIndex : " & FaceIndex
                End If
        End Select

    End Function
    ''' <summary>
    ''' Loads the manifold from XML text already in memory. Parse failures and empty input give
    ''' False, and the real work is delegated to ReadFromXmlDoc.
    ''' </summary>
    Public Function ReadFromXMLString(ByVal Manifoldxml As String) As Boolean

        ' Empty or whitespace-only text returns False at once, without adding anything to
        ' StrErrorMessage.
        If Manifoldxml.Trim = "" Then Return False

        Dim doc As New XmlDocument
        ' With no resolver, external DTDs and entities referenced by the XML are not fetched while
        ' loading.
        doc.XmlResolver = Nothing

        ' A malformed document is caught and turned into a False result. Unlike ReadFromXML, this
        ' path records no error message.
        Try
            doc.LoadXml(Manifoldxml)
        Catch ex As Exception
            Return False
        End Try

        ' Only a document that parsed successfully reaches ReadFromXmlDoc, whose result becomes
        ' this method's result.
        Return ReadFromXmlDoc(doc)

    End Function
    ''' <summary>
    ''' Loads the manifold from an XML file path. It follows the same flow as ReadFromXMLString but
    ''' records an error message when loading fails.
    ''' </summary>
    Public Function ReadFromXML(ByVal fileName As String) As Boolean

        ' An empty path returns False with no message, before any document is created.
        If fileName = "" Then Return False
        Dim doc As XmlDocument
        Dim loadFailed As Boolean = False

        ' Sets the function's default result to False so that any path that exits early reports
        ' failure.
        ReadFromXML = False
        doc = New XmlDocument
        doc.XmlResolver = Nothing
        ' Resets the VB Err object before the load is attempted.
        Err.Clear()


        ' Any exception from the load (missing file, access problem or bad XML) sets loadFailed
        ' rather than leaving the method from inside the Catch.
        Try
            doc.Load(fileName)
        Catch ex As Exception
            loadFailed = True
        End Try
        If loadFailed Then

            ' Uses the same append-or-assign rule as the accessors, so a load error is added after
            ' any earlier face-index errors.
            If StrErrorMessage <> "" Then
                StrErrorMessage &= vbCrLf & "Error while reading Manifold's data. Please Check the Input file."
            Else
                StrErrorMessage = "Error while reading Manifold's data. Please Check the Input file."
            End If
            Return False

        End If

        ' The file parsed, so mapping its contents onto the object is left to ReadFromXmlDoc.
        Return ReadFromXmlDoc(doc)

    End Function


End Class

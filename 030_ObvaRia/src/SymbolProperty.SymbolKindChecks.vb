Imports System.Data
Imports System.Text
Imports HyDrawCAD.NETAPI
Imports HyDrawCAD.Symbols
Imports HyDrawCAD2024_Utility

Imports HyDrawCAD_CommonFunctions
Imports HyDrawSystem
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Partial Public Class SymbolProperty

#Region "Save Model / Desgin Data in Envelope"

    ''' <summary>
    ''' Rewrites one named section (model or design data) of an envelope's stored property string in
    ''' its own transaction. It reads the existing record, strips the old section, appends the new
    ''' text and writes the record back. Any exception aborts the transaction, so the record stays
    ''' as it was and the caller sees no error.
    ''' </summary>
    Public Sub SaveEnvelopeProperties(ByVal oEntity As Entity, ByVal oCompData As Properties, ByVal oNodeName As String)
        Dim strProperty As String
        Dim DisplayTextSizeIN = 0.15
        Dim DisplayTextSizeWithUnitString As String
        ' Settings are read from acDocument only once and kept in the field, so later saves reuse
        ' the same object.
        If Me.ObjSettingsutility Is Nothing Then
            Me.ObjSettingsutility = CUtility.ReadData(acDocument)
        End If
        With Me.ObjSettingsutility
            DisplayTextSizeWithUnitString = .DisplayTextSizeWithUnitString
            DisplayTextSizeIN = .DisplayTextSizeIN * 1.4
            ' The section text is built from the component data, the node name and the current
            ' settings before the transaction starts. An exception here is not caught by the Try
            ' below and reaches the caller.
            strProperty = Me.GetPropertyString(oCompData, oNodeName, Me.ObjSettingsutility)
            Using acTrans As Transaction = oTransactionManager.StartTransaction()
                Try
                    Dim resBuf As ResultBuffer = Me.GetXRecordData(acTrans, oEntity)
                    Dim str As String = MInsertSymbol.GetStrFromBuffer(resBuf)
                    ' Stripping the old section before appending means repeated saves replace it.
                    ' For example, saving ModelData twice still leaves a single ModelData section.
                    str = Me.RemovePropertiesSection(str, oNodeName)
                    str = AppendProperty(str, strProperty, oNodeName)
                    ' The new buffer is tagged with the envelope application name, the same name
                    ' IsEnvelope looks for in XData. Symbols use the other name in SavelinkedData.
                    Dim resBufNew As ResultBuffer = GetBufferFromString(str, "VESTHyDrawEnv")
                    AddXRecordToEnvelope(acTrans, oEntity, resBufNew)
                    acTrans.Commit()
                Catch
                    acTrans.Abort()
                End Try
            End Using
        End With
    End Sub

    ''' <summary>
    ''' The Envelope variants route through SaveEnvelopeProperties. The plain variants hand the same
    ''' section names to SaveSymbolProperties.
    ''' </summary>
    Public Sub SaveEnvelopeModelProperties(ByVal Symbol As Entity, ByVal oCompData As Properties)
        SaveEnvelopeProperties(Symbol, oCompData, strModelData)
    End Sub
    Public Sub SaveModelProperties(ByVal Symbol As Entity, ByVal oCompData As Properties)
        SaveSymbolProperties(Symbol, oCompData, strModelData)
    End Sub
    Public Sub SaveDesignProperties(ByVal Symbol As Entity, ByVal oCompData As Properties)
        SaveSymbolProperties(Symbol, oCompData, strDesignData)
    End Sub
    Public Sub SaveEnvelopeDesignProperties(ByVal Symbol As Entity, ByVal oCompData As Properties)
        SaveEnvelopeProperties(Symbol, oCompData, strDesignData)
    End Sub
#End Region


    ''' <summary>
    ''' Opens the entity by ID in a short transaction and defers to the Entity overload. Any
    ''' failure, including an ID whose object is not an Entity, yields False. Abort is guarded
    ''' because the failure may occur before the transaction exists.
    ''' </summary>
    Public Function IsValidSymbol(ByVal SymbolId As ObjectId) As Boolean
        Dim blReturn As Boolean = False
        Dim acTrans As Transaction = Nothing
        Using acTrans
            Try
                acTrans = Me.oTransactionManager.StartTransaction()
                Dim oEntity As Entity = CType(acTrans.GetObject(SymbolId, OpenMode.ForRead), Entity)
                blReturn = IsValidSymbol(oEntity)
                acTrans.Commit()
            Catch ex As Exception
                If acTrans IsNot Nothing Then
                    acTrans.Abort()
                End If
                blReturn = False
            End Try
        End Using
        Return blReturn
    End Function
    ''' <summary>
    ''' A symbol counts as valid only when its ComponentType value is non-blank after trimming. The
    ''' True argument is passed straight to GetPropertyStoredInXData. Most getters below call this
    ''' first, so an entity without a ComponentType reads as empty or False for all of them.
    ''' </summary>
    Public Function IsValidSymbol(ByVal oEntity As Entity) As Boolean

        Try
            ' A failed read counts as invalid rather than propagating, because the Catch below
            ' returns False.
            If Not GetPropertyStoredInXData(oEntity, "ComponentType", True).Trim() = String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the ObjectId overload of IsValidSymbol: open the entity for read, defer to the
    ''' Entity overload, and treat any exception as False.
    ''' </summary>
    Public Function IsValidSubSystem(ByVal SymbolId As ObjectId) As Boolean
        Dim blReturn As Boolean = False

        Dim acTrans As Transaction = Nothing
        Using acTrans
            Try

                acTrans = Me.oTransactionManager.StartTransaction()
                Dim oEntity As Entity = CType(acTrans.GetObject(SymbolId, OpenMode.ForRead), Entity)
                blReturn = IsValidSubSystem(oEntity)
                acTrans.Commit()
            Catch ex As Exception
                If acTrans IsNot Nothing Then
                    acTrans.Abort()
                End If
                blReturn = False
            End Try
        End Using
        Return blReturn
    End Function

    ''' <summary>
    ''' Returns the IsSubSystem flag exactly as GetSubSysPropertyStoredInXData reports it. Unlike
    ''' most checks here, it does not require IsValidSymbol first. An exception counts as not a
    ''' subsystem.
    ''' </summary>
    Public Function IsValidSubSystem(ByVal oEntity As Entity) As Boolean


        Try
            Return GetSubSysPropertyStoredInXData(oEntity, "IsSubSystem")
        Catch

            Return False
        End Try
    End Function

    ''' <summary>
    ''' An entity is a child when its owning block is anything other than model space. The
    ''' comparison is case-insensitive: "*MODEL_SPACE" gives False, and a block definition's name
    ''' gives True. If opening fails, blReturn keeps its default False.
    ''' </summary>
    Public Function IsChildEntity(ByVal SymbolId As ObjectId) As Boolean
        Dim blReturn As Boolean

        Using acTrans As Transaction = Me.oTransactionManager.StartTransaction()
            Try
                Dim oEntity As Entity = CType(acTrans.GetObject(SymbolId, OpenMode.ForRead), Entity)
                If oEntity.BlockName.ToLowerInvariant().Equals("*Model_Space".ToLowerInvariant()) Then
                    blReturn = False
                Else
                    blReturn = True
                End If
                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
        Return blReturn
    End Function

    ''' <summary>
    ''' An envelope is a polyline that carries any XData under the envelope application name. Only
    ''' the presence of the XData is tested, not its content.
    ''' </summary>
    Public Function IsEnvelope(ByVal oEntity As Entity) As Boolean
        Dim blreturn As Boolean
        Try
            If TypeOf oEntity Is Polyline Then
                If oEntity.GetXDataForApplication("VESTHyDrawEnv") Is Nothing Then
                    blreturn = False
                Else
                    blreturn = True
                End If
            Else
                blreturn = False
            End If

        Catch ex As Exception
            blreturn = False
        End Try
        Return blreturn
    End Function

    ''' <summary>
    ''' Opens the entity through acDocument's transaction manager. On success it returns from inside
    ''' Try. An exception aborts the transaction and falls through to the final Return False.
    ''' Finally disposes the transaction in both cases.
    ''' </summary>
    Public Function IsEnvelope(ByVal objID As ObjectId) As Boolean
        Dim tr As Transaction
        tr = Me.acDocument.TransactionManager.StartTransaction
        Try
            Dim blReturn As Boolean = False
            Dim oEntity As Entity
            oEntity = tr.GetObject(objID, OpenMode.ForRead)
            If TypeOf oEntity Is Polyline Then

                If oEntity.GetXDataForApplication("VESTHyDrawEnv") Is Nothing Then
                    blReturn = False
                Else
                    blReturn = True
                End If
            Else
                blReturn = False
            End If
            tr.Commit()
            Return blReturn
        Catch ex As Exception
            tr.Abort()
        Finally
            tr.Dispose()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Maps SymbolType to a numeric ID: Hydraulic gives 1, Pneumatic 2, Electrical 3. The match is
    ''' exact and case-sensitive. "hydraulic", unknown types and invalid symbols (which leave the
    ''' string empty) all fall to the default of 1.
    ''' </summary>
    Public Function GetApplicationTypeID(ByVal oEntity As Entity) As Integer
        Dim strApplicationType As String = ""
        If Me.IsValidSymbol(oEntity) Then
            strApplicationType = GetPropertyStoredInXData(oEntity, "SymbolType", False)
        End If

        Select Case strApplicationType
            Case "Hydraulic"
                Return 1
            Case "Pneumatic"
                Return 2
            Case "Electrical"
                Return 3
            Case Else
                Return 1
        End Select

    End Function
    ''' <summary>
    ''' Works inside the caller's transaction and never commits or aborts it, so the caller owns its
    ''' lifetime. It can therefore run within a larger operation. Invalid symbols and failures both
    ''' return an empty string.
    ''' </summary>
    Public Function GetApplicationType(ByVal acTrans As Transaction, ByVal ObjId As ObjectId) As String
        Try
            Dim CurrentSymbol As Entity = CType(acTrans.GetObject(ObjId, OpenMode.ForRead), Entity)
            If Me.IsValidSymbol(CurrentSymbol) Then
                Return GetPropertyStoredInXData(CurrentSymbol, "SymbolType", False)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Starts its own transaction on the given document's database, so ObjId must belong to that
    ''' document. It returns an empty string when the symbol is invalid or opening fails.
    ''' </summary>
    Public Function GetApplicationType(ByVal odoc As Document, ByVal ObjId As ObjectId) As String
        Dim tr As Transaction = odoc.Database.TransactionManager.StartTransaction()
        Dim strType As String = ""
        Try
            Dim oEntity As Entity = Nothing
            oEntity = CType(tr.GetObject(ObjId, OpenMode.ForRead), Entity)
            If Me.IsValidSymbol(oEntity) Then
                strType = GetPropertyStoredInXData(oEntity, "SymbolType", False)
            End If

            tr.Commit()
        Catch
            tr.Abort()
        Finally
            tr.Dispose()
        End Try
        Return strType
    End Function

    ''' <summary>
    ''' Same contract as GetApplicationType with a caller transaction, but reads the
    ''' ComponentTypeGroup value.
    ''' </summary>
    Public Function GetComponentTypeGroup(ByVal acTrans As Transaction, ByVal ObjId As ObjectId) As String
        Try
            Dim CurrentSymbol As Entity = CType(acTrans.GetObject(ObjId, OpenMode.ForRead), Entity)
            If Me.IsValidSymbol(CurrentSymbol) Then
                Return GetPropertyStoredInXData(CurrentSymbol, "ComponentTypeGroup", False)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Expects an entity the caller has already opened. It returns an empty string for invalid
    ''' symbols and on any exception.
    ''' </summary>
    Public Function GetComponentTypeGroup(ByVal oEntity As Entity) As String
        Try
            If Me.IsValidSymbol(oEntity) Then
                Return GetPropertyStoredInXData(oEntity, "ComponentTypeGroup", False)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Uses the active MDI document rather than the acDocument field, so ObjId must belong to
    ''' whichever drawing is currently active.
    ''' </summary>
    Public Function GetComponentType(ByVal ObjId As ObjectId) As String
        Dim tr As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.TransactionManager.StartTransaction()
        Dim strCompType As String = String.Empty
        Try
            Dim oEntity As Entity = Nothing
            oEntity = CType(tr.GetObject(ObjId, OpenMode.ForRead), Entity)
            If Me.IsValidSymbol(oEntity) Then
                strCompType = GetPropertyStoredInXData(oEntity, "ComponentType", False)
            End If

            tr.Commit()
        Catch ex As Exception
            tr.Abort()
        Finally
            tr.Dispose()
        End Try
        Return strCompType
    End Function

    ''' <summary>
    ''' Reads ComponentType inside the caller's transaction and leaves that transaction open.
    ''' </summary>
    Public Function GetComponentType(ByVal acTrans As Transaction, ByVal ObjId As ObjectId) As String
        Try
            Dim CurrentSymbol As Entity = CType(acTrans.GetObject(ObjId, OpenMode.ForRead), Entity)
            If Me.IsValidSymbol(CurrentSymbol) Then
                Return GetPropertyStoredInXData(CurrentSymbol, "ComponentType", False)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' For an invalid symbol, the validity check fails and the result is an empty string.
    ''' IsNoneComponentSymbol relies on this to treat such entities as not None.
    ''' </summary>
    Public Function GetComponentType(ByVal oEntity As Entity) As String
        Try
            If Me.IsValidSymbol(oEntity) Then
                Return GetPropertyStoredInXData(oEntity, "ComponentType", False)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The assembly ID comes from the AssemblyID entry of the InternalProperties section, not from
    ''' a top-level XData value. Invalid symbols give an empty string.
    ''' </summary>
    Public Function GetAssemblyID(ByVal oEntity As Entity) As String
        Try
            If Me.IsValidSymbol(oEntity) Then
                Return GetPropertyValueFromInternalName(oEntity, strAssyIDIntName, strInternalProperties)
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Opens the entity in a transaction on acDocument and reads the same internal property as the
    ''' Entity overload. Invalid symbols leave the result empty.
    ''' </summary>
    Public Function GetAssemblyID(ByVal ObjId As ObjectId) As String
        Dim strAssyID As String = String.Empty
        Using tr As Transaction = Me.acDocument.TransactionManager.StartTransaction()
            Try
                Dim oEntity As Entity = Nothing
                oEntity = CType(tr.GetObject(ObjId, OpenMode.ForRead), Entity)
                If Me.IsValidSymbol(oEntity) Then strAssyID = GetPropertyValueFromInternalName(oEntity, strAssyIDIntName, strInternalProperties)
                tr.Commit()
            Catch ex As Exception
                tr.Abort()
                Return String.Empty
            End Try
        End Using
        Return strAssyID
    End Function

    ''' <summary>
    ''' A port is a valid symbol whose ComponentType equals PORT ignoring case, so "Port" and "port"
    ''' both qualify. IsIncludedinPartList counts every port as included.
    ''' </summary>
    Public Function IsPortSymbol(ByVal oEntity As Entity) As Boolean
        Try
            If Me.IsValidSymbol(oEntity) Then
                Dim CurrentCompType As String = GetPropertyStoredInXData(oEntity, "ComponentType", False)
                If CurrentCompType.ToUpperInvariant() = "PORT" Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Performs the same port test by ID. The result is returned from inside Try, and the Using
    ''' block disposes the transaction afterwards.
    ''' </summary>
    Public Function IsPortSymbol(ByVal ObjID As ObjectId) As Boolean
        Dim blReturn As Boolean = False
        Using tr As Transaction = Me.acDocument.TransactionManager.StartTransaction()
            Try
                Dim Symbol As Entity = CType(tr.GetObject(ObjID, OpenMode.ForRead), Entity)

                If Me.IsValidSymbol(Symbol) Then
                    Dim CurrentCompType As String = GetPropertyStoredInXData(Symbol, "ComponentType", False)
                    If CurrentCompType.ToUpperInvariant() = "PORT" Then blReturn = True Else blReturn = False
                Else
                    blReturn = False
                End If
                tr.Commit()
                Return blReturn
            Catch ex As Exception
                tr.Abort()
                Return False
            End Try
        End Using
    End Function
    ''' <summary>
    ''' A jumping reference is a block reference carrying XData under the JumpingReference
    ''' application. Only the presence of that XData is checked.
    ''' </summary>
    Public Function IsHyDrawJumpingReference(ByVal oEntity As Entity) As Boolean
        Try
            If TypeOf oEntity Is BlockReference Then
                Dim reqBuff As ResultBuffer
                reqBuff = oEntity.GetXDataForApplication("JumpingReference")
                If reqBuff Is Nothing Then
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A connector is a polyline carrying XData under the general application name, the same name
    ''' SavelinkedData writes with.
    ''' </summary>
    Public Function IsHyDrawConnector(ByVal oEntity As Entity) As Boolean
        If Not TypeOf oEntity Is Polyline Then Return False
        Try
            If TypeOf oEntity Is Polyline Then
                Dim reqBuff As ResultBuffer
                reqBuff = oEntity.GetXDataForApplication("VESTHyDraw")
                If reqBuff Is Nothing Then
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The transaction opens no objects: the test reads XData from the entity the caller already
    ''' holds. It still requires acDocument to be set, because the transaction is started on its
    ''' database.
    ''' </summary>
    Public Function IsHyDrawTerminator(ByVal oEntity As Entity) As Boolean
        Dim blReturn As Boolean = False
        Dim oDB As Database = Me.acDocument.Database
        Dim trtrans As Transaction = oDB.TransactionManager.StartTransaction()
        Try
            If TypeOf oEntity Is BlockReference Then
                Dim reqBuff As ResultBuffer = oEntity.GetXDataForApplication("HyDrawTerminator")
                If reqBuff Is Nothing Then blReturn = False Else blReturn = True
            Else
                blReturn = False
            End If
            trtrans.Commit()
            Return blReturn
        Catch
            trtrans.Abort()
            Return False
        Finally
            trtrans.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' True when ComponentType equals "None" either in English or as the localized "None" string
    ''' from the resource manager, compared in upper case. An invalid symbol yields an empty type
    ''' and so is never a None component.
    ''' </summary>
    Public Function IsNoneComponentSymbol(ByVal oEntity As Entity) As Boolean
        Dim CompType As String = GetComponentType(oEntity)
        If (CompType.ToUpper(Me.GetResmanagerObject.GetEnCurrentCulture) = "None".ToUpper) Or (CompType.ToUpper(Me.GetResmanagerObject.GetEnCurrentCulture) = Me.GetResmanagerObject.GetString("None").ToUpper) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' The order of tests matters. Ports are checked first and are always included, whatever flag
    ''' they store. Valid symbols and then envelopes read IncludedinPartsList from the XRecord, and
    ''' only the text TRUE (in any case) counts. An exception, for example a missing value, gives
    ''' False.
    ''' </summary>
    Public Function IsIncludedinPartList(ByVal oEntity As Entity) As Boolean
        Try

            If IsPortSymbol(oEntity) Then
                Return True
            ElseIf IsValidSymbol(oEntity) Then
                Dim IncludedinPartList As String = GetPropertyStoredInXRecord(oEntity, "IncludedinPartsList")
                If IncludedinPartList.ToUpperInvariant() = "TRUE" Then Return True Else Return False
            ElseIf IsEnvelope(oEntity) Then
                Dim IncludedinPartList As String = GetPropertyStoredInXRecord(oEntity, "IncludedinPartsList")
                If IncludedinPartList.ToUpperInvariant() = "TRUE" Then Return True Else Return False
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "Linked Data"
    ''' <summary>
    ''' Escapes the five predefined XML entities. The ampersand is replaced first so that ampersands
    ''' added by later replacements are not escaped twice: "&lt;" becomes "&amp;lt;", not
    ''' "&amp;amp;lt;".
    ''' </summary>
    Private Function ReplaceSpecialCharatersInXmlString(ByVal s As String) As String
        s = s.Replace("&", "&amp;")
        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")
        s = s.Replace("""", "&quot;")
        s = s.Replace("'", "&apos;")
        Return s
    End Function


    ''' <summary>
    ''' Thin alias that forwards to GetLinkedDataInfoasXMLtrings with the same model code.
    ''' </summary>
    Public Function GetLinkedDataXMLtring(ByVal ModelCode As String) As String
        Return GetLinkedDataInfoasXMLtrings(ModelCode)
    End Function

    ''' <summary>
    ''' A blank or whitespace-only model code returns an empty string without any lookup. Otherwise
    ''' the model's linked data is fetched and serialized by GetLinkedDataXML. ModelCode must not be
    ''' Nothing, since Trim is called on it.
    ''' </summary>
    Public Function GetLinkedDataInfoasXMLtrings(ByVal ModelCode As String) As String
        If ModelCode.Trim() = String.Empty Then Return String.Empty
        Dim strLinkedData As HyDrawSystem.LinkedData = GetDataLinkedToModel(ModelCode)

        Return GetLinkedDataXML(strLinkedData)
    End Function

    ''' <summary>
    ''' Runs the same read-strip-append-write cycle as SaveEnvelopeProperties, but for the
    ''' LinkedData section. The result is tagged with the general application name and written
    ''' through AddXRecordData. The XML is built before the Try, so serialization errors reach the
    ''' caller, while write errors only abort.
    ''' </summary>
    Public Sub SavelinkedData(ByVal oEntity As Entity, ByVal LinkedData As HyDrawSystem.LinkedData)
        Dim strXml As String = GetLinkedDataXML(LinkedData)
        Using acTrans As Transaction = Me.oTransactionManager.StartTransaction()
            Try
                Dim resBuf As ResultBuffer = Me.GetXRecordData(acTrans, oEntity)
                Dim str As String = MInsertSymbol.GetStrFromBuffer(resBuf)
                ' Removing the old LinkedData section first keeps exactly one such section in the
                ' record after each save.
                str = Me.RemovePropertiesSection(str, strLinkedData)
                str = AppendProperty(str, strXml, strLinkedData)
                Dim resBufNew As ResultBuffer = GetBufferFromString(str, "VESTHyDraw")
                AddXRecordData(acTrans, oEntity, resBufNew)

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Same write as the first overload, except the XML comes from GetSeparateLinkedDataXML. That
    ''' call is shaped by the IsDocument and IsCADFiles flags.
    ''' </summary>
    Public Sub SavelinkedData(ByVal oEntity As Entity, ByVal LinkedData As HyDrawSystem.LinkedData, ByVal IsDocument As Boolean, ByVal IsCADFiles As Boolean)
        Dim strXml As String = GetSeparateLinkedDataXML(LinkedData, IsDocument, IsCADFiles)
        Using acTrans As Transaction = Me.oTransactionManager.StartTransaction()
            Try
                Dim resBuf As ResultBuffer = Me.GetXRecordData(acTrans, oEntity)
                Dim str As String = MInsertSymbol.GetStrFromBuffer(resBuf)
                str = Me.RemovePropertiesSection(str, strLinkedData)
                str = AppendProperty(str, strXml, strLinkedData)
                Dim resBufNew As ResultBuffer = GetBufferFromString(str, "VESTHyDraw")
                AddXRecordData(acTrans, oEntity, resBufNew)

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Looks up the linked data for ModelCode and serializes it outside the transaction, then
    ''' performs the same LinkedData write. Lookup exceptions propagate, while failures inside the
    ''' transaction abort silently.
    ''' </summary>
    Public Sub SavelinkedData(ByVal oEntity As Entity, ByVal ModelCode As String)
        Dim oLinkedData As HyDrawSystem.LinkedData = GetDataLinkedToModel(ModelCode)
        Dim strXml As String = GetLinkedDataXML(oLinkedData)
        Using acTrans As Transaction = Me.oTransactionManager.StartTransaction()
            Try
                Dim resBuf As ResultBuffer = Me.GetXRecordData(acTrans, oEntity)
                Dim str As String = MInsertSymbol.GetStrFromBuffer(resBuf)
                str = Me.RemovePropertiesSection(str, strLinkedData)
                str = AppendProperty(str, strXml, strLinkedData)
                Dim resBufNew As ResultBuffer = GetBufferFromString(str, "VESTHyDraw")
                AddXRecordData(acTrans, oEntity, resBufNew)

                acTrans.Commit()
            Catch ex As Exception
                acTrans.Abort()
            End Try
        End Using
    End Sub


#End Region
End Class
